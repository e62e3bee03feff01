' Part of the stand-in for System.Data.SqlClient (Microsoft SQL Server): turns the T-SQL that the
' callers emit into SQLite's dialect before Mono.Data.Sqlite runs it. Brackets, !=, LIKE, IS and
' @parameters are SQLite too. SQL Server's case-insensitive comparison comes from COLLATE NOCASE,
' which CREATE/ALTER TABLE gives every text column.
Namespace Global.System.Data.SqlClient
    Friend NotInheritable Class TSql
        Private Const I As Text.RegularExpressions.RegexOptions = Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.Singleline

        Private Shared Function R(ByVal s As String, ByVal pattern As String, ByVal replacement As String) As String
            Return Text.RegularExpressions.Regex.Replace(s, pattern, replacement, I)
        End Function

        Public Shared Function puf_translate(ByVal sql As String) As String
            If String.IsNullOrEmpty(sql) Then Return sql
            Dim s As String = R(sql, "\[?\bdbo\]?\.", "")
            ' SQLite takes explicit values in any column, so IDENTITY_INSERT has nothing to switch.
            s = R(s, "\bSet\s+IDENTITY_INSERT\s+\S+\s+(On|Off)\s*;?", "")
            ' IF OBJECT_ID(x, 'U') IS NOT NULL SELECT 1: a row only when the table exists.
            s = R(s, "\bIF\s+OBJECT_ID\s*\(\s*([^,\)]+?)\s*(,\s*'U'\s*)?\)\s+IS\s+NOT\s+NULL\s+SELECT\s+1\b",
                  "SELECT 1 FROM sqlite_master WHERE type = 'table' AND (name = $1 COLLATE NOCASE OR 'dbo.' || name = $1 COLLATE NOCASE)")
            ' IF EXISTS (q) SELECT a ELSE SELECT b
            s = R(s, "^\s*IF\s+EXISTS\s*(\(.*\))\s*SELECT\s+(\S+)\s+ELSE\s+SELECT\s+(\S+?)\s*;?\s*$", "SELECT CASE WHEN EXISTS $1 THEN $2 ELSE $3 END")
            s = R(s, "\bInformation_Schema\.Columns\b",
                  "(SELECT m.name COLLATE NOCASE AS Table_Name, c.name COLLATE NOCASE AS Column_Name, c.type AS Data_Type FROM sqlite_master m, pragma_table_info(m.name) c WHERE m.type = 'table')")
            s = R(s, "\bInformation_Schema\.Tables\b", "(SELECT name COLLATE NOCASE AS Table_Name FROM sqlite_master WHERE type = 'table')")
            ' SELECT TOP(n) ... -> SELECT ... LIMIT n
            Dim top As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(s, "^\s*SELECT\s+TOP\s*(?:\(\s*(\d+)\s*\)|(\d+))\s*", I)
            If top.Success Then s = "SELECT " + s.Substring(top.Length).TrimEnd(" "c, ";"c) + " LIMIT " + top.Groups(1).Value + top.Groups(2).Value
            ' SQL Server's current_timestamp is the server's local time, to the millisecond.
            s = R(s, "\bcurrent_timestamp\b|\bGETDATE\s*\(\s*\)", "(strftime('%Y-%m-%d %H:%M:%f', 'now', 'localtime'))")
            If Text.RegularExpressions.Regex.IsMatch(s, "^\s*(CREATE|ALTER)\s+TABLE\b", I) Then s = prf_translate_ddl(s)
            Return s
        End Function

        ''' <summary>
        ''' Column types: (MAX) is dropped, text types compare without case. An IDENTITY(seed, step)
        ''' column gets a trigger that numbers rows inserted without a value.
        ''' </summary>
        Private Shared Function prf_translate_ddl(ByVal s As String) As String
            s = R(s, "\(\s*MAX\s*\)", "")
            If s.IndexOf("COLLATE", StringComparison.OrdinalIgnoreCase) < 0 Then
                s = R(s, "(?<=[\w\]]\s+)(N?VARCHAR|N?CHAR|N?TEXT)\b(\s*\(\s*\d+\s*\))?", "$0 COLLATE NOCASE")
            End If
            Dim ident As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(s, "(\[?\w+\]?)\s+(\w+)(\s+NOT\s+NULL)?\s+IDENTITY\b\s*(?:\(\s*(-?\d+)\s*,\s*(-?\d+)\s*\))?(\s+NOT\s+NULL)?", I)
            Dim table As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(s, "^\s*CREATE\s+TABLE\s+(\[[^\]]+\]|\w+)", I)
            If ident.Success AndAlso table.Success Then
                Dim t As String = table.Groups(1).Value
                Dim col As String = ident.Groups(1).Value
                Dim seed As String = If(ident.Groups(4).Success, ident.Groups(4).Value, "1")
                Dim stp As String = If(ident.Groups(5).Success, ident.Groups(5).Value, "1")
                s = s.Remove(ident.Index, ident.Length).Insert(ident.Index, col + " " + ident.Groups(2).Value).TrimEnd(" "c, ";"c)
                s += "; CREATE TRIGGER [" + t.Trim("["c, "]"c) + "_identity] AFTER INSERT ON " + t + " WHEN NEW." + col + " IS NULL BEGIN UPDATE " + t +
                     " SET " + col + " = COALESCE((SELECT MAX(" + col + ") FROM " + t + "), " + seed + " - " + stp + ") + " + stp + " WHERE rowid = NEW.rowid; END"
            End If
            Return s
        End Function
    End Class
End Namespace
