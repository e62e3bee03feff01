Imports ixledor.[global]

Partial Public Class cls_infragistics
    ''' <summary>
    ''' Holds the connection most recently handed to a gpf_ database method; each such method stores
    ''' its argument here first and reads it again in Finally to close it. Being Shared, it is a
    ''' single slot for the whole process, so overlapping calls would overwrite each other's
    ''' connection.
    ''' </summary>
    Private Shared conn As SqlClient.SqlConnection = Nothing
    Private Shared cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand

    ''' <summary>
    ''' Walks the direct children of Control and sets ReadOnly on those whose runtime type is
    ''' exactly one of the five Infragistics editor types listed; Select Case compares Type objects
    ''' for equality, so a class derived from one of them matches no case and is left alone. With
    ''' ChildControls True it recurses into every child, containers included, so editors inside
    ''' panels or group boxes are reached; without it only the first level is touched. On Error
    ''' Resume Next lets a failing assignment move on to the next statement instead of stopping the
    ''' walk.
    ''' </summary>
    Public Shared Sub SetControlReadOnly _
    ( _
        ByVal Control As Control, _
        ByVal [ReadOnly] As Boolean, _
        Optional ByVal ChildControls As Boolean = False _
    )
        'formular durchlaufen
        On Error Resume Next
        'controls durchlaufen
        For Each C As Control In Control.Controls
            'control-typ ermitteln
            Select Case C.GetType
                ' Each Case pairs a type test with a cast to the same type; adding an editor type
                ' needs both halves, and SetControlEnabled keeps the same list of five.
                Case GetType(Infragistics.Win.UltraWinGrid.UltraCombo)
                    CType(C, Infragistics.Win.UltraWinGrid.UltraCombo).ReadOnly = [ReadOnly]
                Case GetType(Infragistics.Win.UltraWinEditors.UltraTextEditor)
                    CType(C, Infragistics.Win.UltraWinEditors.UltraTextEditor).ReadOnly = [ReadOnly]
                Case GetType(Infragistics.Win.UltraWinEditors.UltraComboEditor)
                    CType(C, Infragistics.Win.UltraWinEditors.UltraComboEditor).ReadOnly = [ReadOnly]
                Case GetType(Infragistics.Win.UltraWinEditors.UltraNumericEditor)
                    CType(C, Infragistics.Win.UltraWinEditors.UltraNumericEditor).ReadOnly = [ReadOnly]
                Case GetType(Infragistics.Win.UltraWinEditors.UltraDateTimeEditor)
                    CType(C, Infragistics.Win.UltraWinEditors.UltraDateTimeEditor).ReadOnly = [ReadOnly]
            End Select
            'prüfen, ob child-controls überprüft werden sollen
            If ChildControls Then
                'rekursiver aufruf für child-controls
                Call SetControlReadOnly(C, [ReadOnly], ChildControls)
            End If
        Next C
    End Sub

    ''' <summary>
    ''' Same walk as SetControlReadOnly, but sets Enabled, which on a WinForms control blocks focus
    ''' and input rather than only editing. The recursion passes ChildControls on unchanged, so one
    ''' True at the top covers the whole nested tree; the value is applied only to the five matched
    ''' editor types, and panels and other controls keep their state.
    ''' </summary>
    Public Shared Sub SetControlEnabled _
    ( _
        ByVal Control As Control, _
        ByVal Enabled As Boolean, _
        Optional ByVal ChildControls As Boolean = False _
    )
        'formular durchlaufen
        On Error Resume Next
        'controls durchlaufen
        For Each C As Control In Control.Controls
            'control-typ ermitteln
            Select Case C.GetType
                Case GetType(Infragistics.Win.UltraWinGrid.UltraCombo)
                    CType(C, Infragistics.Win.UltraWinGrid.UltraCombo).Enabled = Enabled
                Case GetType(Infragistics.Win.UltraWinEditors.UltraTextEditor)
                    CType(C, Infragistics.Win.UltraWinEditors.UltraTextEditor).Enabled = Enabled
                Case GetType(Infragistics.Win.UltraWinEditors.UltraComboEditor)
                    CType(C, Infragistics.Win.UltraWinEditors.UltraComboEditor).Enabled = Enabled
                Case GetType(Infragistics.Win.UltraWinEditors.UltraNumericEditor)
                    CType(C, Infragistics.Win.UltraWinEditors.UltraNumericEditor).Enabled = Enabled
                Case GetType(Infragistics.Win.UltraWinEditors.UltraDateTimeEditor)
                    CType(C, Infragistics.Win.UltraWinEditors.UltraDateTimeEditor).Enabled = Enabled
            End Select
            'prüfen, ob child-controls überprüft werden sollen
            If ChildControls Then
                'rekursiver aufruf für child-controls
                Call SetControlEnabled(C, Enabled, ChildControls)
            End If
        Next C
    End Sub

    ''' <summary>
    ''' load window / control-position and width for database
    ''' </summary>
    ''' <param name="_ClsForm">form-class</param>
    ''' <param name="_Object">control, to be set</param>
    ''' <returns>class ObjectPosition</returns>
    Public Shared Function ObjectPosition(ByVal _ClsForm As system_config.cls_forms, ByVal _Object As Control) As system_config.ObjectPosition
        'rueckgabe-objekt
        Dim class_ As New system_config.ObjectPosition
        'datenbank verbdinung herstellen und position vom last laden
        Try
            ' Builds the lookup key as item/value pairs: the form name from _ClsForm, the
            ' control's Name, and id_user and id_client read from system_config.pcls_credentials.
            ' These pairs, the table name and class_ go to pus_fill_class, and whatever class_
            ' holds after that call is returned. Unlike gpf_Object_Position_Size_Load, no Art pair
            ' is added here.
            Dim lst_item_values As New List(Of database.cls_item_value)
            lst_item_values.Add(New database.cls_item_value With {.item = "Form", .value = _ClsForm.formname})
            lst_item_values.Add(New database.cls_item_value With {.item = "Object", .value = _Object.Name})
            lst_item_values.Add(New database.cls_item_value With {.item = "IDUser", .value = system_config.pcls_credentials.id_user})
            lst_item_values.Add(New database.cls_item_value With {.item = "IDMandant", .value = system_config.pcls_credentials.id_client})
            variables.cls_database_global.pus_fill_class(Of system_config.ObjectPosition)(class_, "tbl_sys_user_settings_objects", Nothing, lst_item_values, Nothing, Nothing)
            'rueckgabe
            Return class_
        Catch ex As Exception
            ' Any exception, for example when pcls_credentials is Nothing or the fill call fails,
            ' makes the function return Nothing instead of an empty ObjectPosition, so callers
            ' must test for Nothing before reading it.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Laden letzte position und breite eines objektes.
    ''' 
    ''' Rückgabe wird in einer struktur "Positions" zurückgegeben. Die Struktur enthält zwei felder: x und y.
    ''' </summary>
    ''' <param name="_Connection">datenbank connection</param>
    ''' <param name="_Form">unique namen des formulars</param>
    ''' <param name="_Object">name des objektes</param>
    ''' <param name="_Art">Position oder Size (Grösse)</param>
    ''' <param name="_ID_User">id des users als guid</param>
    ''' <param name="_ID_Mandant">id des mandanten als guid</param>
    ''' <returns>struktur als x und y-koordinaten</returns>
    Public Shared Function gpf_Object_Position_Size_Load _
    ( _
        ByVal _Connection As SqlClient.SqlConnection, _
        ByVal _Form As String, _
        ByVal _Object As String, _
        ByVal _Art As String, _
        ByVal _ID_User As Guid, _
        ByVal _ID_Mandant As Guid _
    ) _
    As Cls_infragistics.Position
        ' The result is the function-name variable of the Position structure, which starts as x =
        ' 0, y = 0 because structures are value types. The lookup needs exactly one matching row;
        ' a count of zero or of two or more yields defaults chosen by _Art: Position gives -1, -1,
        ' Size gives 300, 150, and any other Art string returns 0, 0. The filter includes Art, so
        ' position and size of the same object are separate rows.
        Try
            Dim Anzahl As Integer = 0
            ' Übergabeparameter
            conn = _Connection
            ' cmd is pointed at the caller's connection, which is opened only when not already
            ' open; the Finally block closes it whatever its state was on entry, so a caller that
            ' passed an open connection gets it back closed.
            cmd.Connection = conn
            ' Datenbank öffnen
            If conn.State <> Data.ConnectionState.Open Then conn.Open()
            ' Datensatz aus der Datenbank laden
            cmd.Parameters.Clear()
            ' The five parameters are added after the COUNT text but stay on cmd, so the X and Y
            ' queries below reuse them unchanged by only swapping CommandText.
            cmd.CommandText = "SELECT Count(*) AS Anzahl FROM tbl_sys_user_settings_objects WHERE Form = @Form AND Object = @Object AND Art = @Art AND IDUser = @IDUser AND IDMandant = @IDMandant"
            cmd.Parameters.Add("@Form", SqlDbType.NVarChar).Value = _Form
            cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = _Object
            cmd.Parameters.Add("@Art", SqlDbType.NVarChar).Value = _Art
            cmd.Parameters.Add("@IDUser", SqlDbType.UniqueIdentifier).Value = _ID_User
            cmd.Parameters.Add("@IDMandant", SqlDbType.UniqueIdentifier).Value = _ID_Mandant
            ' COUNT(*) comes back as an Int32, so CInt only unboxes it; the X and Y reads below
            ' run only when this equals 1.
            Anzahl = CInt(cmd.ExecuteScalar)
            ' Prüfen auf Gefunden
            If Anzahl = 1 Then
                ' Position ist vorhanden
                cmd.CommandText = "SELECT X FROM tbl_sys_user_settings_objects WHERE Form = @Form AND Object = @Object AND Art = @Art AND IDUser = @IDUser AND IDMandant = @IDMandant"
                ' X and Y are fetched by two separate round trips with identical filters. If a
                ' stored column is NULL, CInt on the DBNull throws, and the Catch below returns
                ' the same defaults as a missing row.
                gpf_Object_Position_Size_Load.x = CInt(cmd.ExecuteScalar)
                cmd.CommandText = "SELECT Y FROM tbl_sys_user_settings_objects WHERE Form = @Form AND Object = @Object AND Art = @Art AND IDUser = @IDUser AND IDMandant = @IDMandant"
                gpf_Object_Position_Size_Load.y = CInt(cmd.ExecuteScalar)
            Else
                ' Position ist noch nicht vorhanden
                If _Art = "Position" Then
                    ' A missing Position row gives -1, -1 and a missing Size row gives 300 wide by
                    ' 150 high; the Catch repeats exactly these numbers, so both places must
                    ' change together.
                    gpf_Object_Position_Size_Load.x = -1
                    gpf_Object_Position_Size_Load.y = -1
                Else
                    If _Art = "Size" Then
                        gpf_Object_Position_Size_Load.x = 300
                        gpf_Object_Position_Size_Load.y = 150
                    End If
                End If
            End If
            ' Clearing here leaves the shared cmd empty after a successful run; when an exception
            ' jumps to Catch this line is skipped, which the next method tolerates because it
            ' clears parameters again before adding its own.
            cmd.Parameters.Clear()
        Catch ex As Exception
            ' Any failure, from opening the connection to a cast, returns the same defaults as an
            ' absent row, so the caller cannot tell a database error from nothing saved.
            If _Art = "Position" Then
                gpf_Object_Position_Size_Load.x = -1
                gpf_Object_Position_Size_Load.y = -1
            Else
                If _Art = "Size" Then
                    gpf_Object_Position_Size_Load.x = 300
                    gpf_Object_Position_Size_Load.y = 150
                End If
            End If
        Finally
            ' Datenbank schliessen
            If conn.State <> 0 Then conn.Close()
        End Try
    End Function
    Public Shared Function gpf_Object_Position_Size_Load _
    ( _
        ByVal _Connection As SqlClient.SqlConnection, _
        ByVal _Form As String, _
        ByVal _Object As String, _
        ByVal _Art As String, _
        ByVal _ID_User As Integer, _
        ByVal _ID_Mandant As Integer _
    ) _
    As Cls_infragistics.Position
        Try
            Dim Anzahl As Integer = 0
            ' Übergabeparameter
            conn = _Connection
            cmd.Connection = conn
            ' Datenbank öffnen
            If conn.State <> Data.ConnectionState.Open Then conn.Open()
            ' Datensatz aus der Datenbank laden
            cmd.Parameters.Clear()
            cmd.CommandText = "SELECT Count(*) AS Anzahl FROM tbl_sys_user_settings_objects WHERE Form = @Form AND Object = @Object AND Art = @Art AND IDUser = @IDUser AND IDMandant = @IDMandant"
            cmd.Parameters.Add("@Form", SqlDbType.NVarChar).Value = _Form
            cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = _Object
            cmd.Parameters.Add("@Art", SqlDbType.NVarChar).Value = _Art
            cmd.Parameters.Add("@IDUser", SqlDbType.Int).Value = _ID_User
            cmd.Parameters.Add("@IDMandant", SqlDbType.Int).Value = _ID_Mandant
            Anzahl = CInt(cmd.ExecuteScalar)
            ' Prüfen auf Gefunden
            If Anzahl = 1 Then
                ' Position ist vorhanden
                cmd.CommandText = "SELECT X FROM tbl_sys_user_settings_objects WHERE Form = @Form AND Object = @Object AND Art = @Art AND IDUser = @IDUser AND IDMandant = @IDMandant"
                gpf_Object_Position_Size_Load.x = CInt(cmd.ExecuteScalar)
                cmd.CommandText = "SELECT Y FROM tbl_sys_user_settings_objects WHERE Form = @Form AND Object = @Object AND Art = @Art AND IDUser = @IDUser AND IDMandant = @IDMandant"
                gpf_Object_Position_Size_Load.y = CInt(cmd.ExecuteScalar)
            Else
                ' Position ist noch nicht vorhanden
                If _Art = "Position" Then
                    gpf_Object_Position_Size_Load.x = -1
                    gpf_Object_Position_Size_Load.y = -1
                Else
                    If _Art = "Size" Then
                        gpf_Object_Position_Size_Load.x = 300
                        gpf_Object_Position_Size_Load.y = 150
                    End If
                End If
            End If
            cmd.Parameters.Clear()
        Catch ex As Exception
            If _Art = "Position" Then
                gpf_Object_Position_Size_Load.x = -1
                gpf_Object_Position_Size_Load.y = -1
            Else
                If _Art = "Size" Then
                    gpf_Object_Position_Size_Load.x = 300
                    gpf_Object_Position_Size_Load.y = 150
                End If
            End If
        Finally
            ' Datenbank schliessen
            If conn.State <> 0 Then conn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Speichern Position und Breite eines Objektes in der Nutzertabelle.
    ''' </summary>
    ''' <param name="_Connection">datenbank connection</param>
    ''' <param name="_Form">namen der service-klasse - wird als unique-form-namen benötigt</param>
    ''' <param name="_Object">namen des objektes - einheitliche namen benutzen, damit positionen und höhen überein stimmen bei allen usern und allen form-layouts</param>
    ''' <param name="_Art">Position oder Größe</param>
    ''' <param name="_ValueX">aktuelle position oder breite</param>
    ''' <param name="_ValueY">leer bei breite, aktuelle position bei Position</param>
    ''' <param name="_ID_User">id des users als guid</param>
    ''' <param name="_ID_Mandant">id des mandanten als guid</param>
    ''' <returns>struktur-status, struktur-fehler, struktur-return</returns>
    Public Shared Function gpf_Object_Position_Size_Save _
    ( _
        ByVal _Connection As SqlClient.SqlConnection, _
        ByVal _Form As String, _
        ByVal _Object As String, _
        ByVal _Art As String, _
        ByVal _ValueX As Integer, _
        ByVal _ValueY As Integer, _
        ByVal _ID_User As Guid, _
        ByVal _ID_Mandant As Guid _
    ) _
    As Cls_infragistics.pst_IGT
        ' status True, fehler False and wert Nothing are the success result; only the Catch
        ' changes them. The save is a DELETE of the existing row for the full key followed by a
        ' separate INSERT, so if the INSERT fails after the DELETE succeeded no row remains, and
        ' the next load falls back to its defaults.
        gpf_Object_Position_Size_Save.status = True
        gpf_Object_Position_Size_Save.fehler = False
        gpf_Object_Position_Size_Save.wert = Nothing
        Try
            ' Übergabeparameter
            conn = _Connection
            cmd.Connection = conn
            ' Datenbank öffnen
            If conn.State <> Data.ConnectionState.Open Then conn.Open()
            ' Datensatz löschen / updaten
            cmd.Parameters.Clear()
            ' Deleting by the complete key, Art included, before inserting keeps at most one row
            ' per key from this method, which is what the loader's Count = 1 test relies on;
            ' position and size rows of one object do not disturb each other.
            cmd.CommandText = "DELETE FROM tbl_sys_user_settings_objects WHERE Form = @Form AND Object = @Object AND Art = @Art AND IDUser = @IDUser AND IDMandant = @IDMandant"
            cmd.Parameters.Add("@Form", SqlDbType.NVarChar).Value = _Form
            cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = _Object
            cmd.Parameters.Add("@Art", SqlDbType.NVarChar).Value = _Art
            cmd.Parameters.Add("@IDUser", SqlDbType.UniqueIdentifier).Value = _ID_User
            cmd.Parameters.Add("@IDMandant", SqlDbType.UniqueIdentifier).Value = _ID_Mandant
            cmd.ExecuteNonQuery()
            ' neuen Datensatz erzeugen
            cmd.CommandText = "INSERT INTO tbl_sys_user_settings_objects (Form, Object, Art, X, Y, IDUser, IDMandant) VALUES (@Form, @Object, @Art, @ValueX, @ValueY, @IDUser, @IDMandant)"
            ' The INSERT reuses the five key parameters of the DELETE and only adds the two
            ' values. For Size the X and Y pair carries width and height, matching the 300, 150
            ' default the loader uses.
            cmd.Parameters.Add("@ValueX", SqlDbType.Int).Value = _ValueX
            cmd.Parameters.Add("@ValueY", SqlDbType.Int).Value = _ValueY
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
        Catch ex As Exception
            ' wert carries the exception text as the only error detail; the connection is still
            ' closed in Finally.
            gpf_Object_Position_Size_Save.status = False
            gpf_Object_Position_Size_Save.fehler = True
            gpf_Object_Position_Size_Save.wert = ex.Message
        Finally
            ' Datenbank schliessen
            If conn.State <> 0 Then conn.Close()
        End Try
    End Function
    ''' <summary>
    ''' Integer overload: same DELETE then INSERT sequence, with the id parameters typed as
    ''' SqlDbType.Int.
    ''' </summary>
    Public Shared Function gpf_Object_Position_Size_Save _
    ( _
        ByVal _Connection As SqlClient.SqlConnection, _
        ByVal _Form As String, _
        ByVal _Object As String, _
        ByVal _Art As String, _
        ByVal _ValueX As Integer, _
        ByVal _ValueY As Integer, _
        ByVal _ID_User As Integer, _
        ByVal _ID_Mandant As Integer _
    ) _
    As Cls_infragistics.pst_IGT
        gpf_Object_Position_Size_Save.status = True
        gpf_Object_Position_Size_Save.fehler = False
        gpf_Object_Position_Size_Save.wert = Nothing
        Try
            ' Übergabeparameter
            conn = _Connection
            cmd.Connection = conn
            ' Datenbank öffnen
            If conn.State <> Data.ConnectionState.Open Then conn.Open()
            ' Datensatz löschen / updaten
            cmd.Parameters.Clear()
            cmd.CommandText = "DELETE FROM tbl_sys_user_settings_objects WHERE Form = @Form AND Object = @Object AND Art = @Art AND IDUser = @IDUser AND IDMandant = @IDMandant"
            cmd.Parameters.Add("@Form", SqlDbType.NVarChar).Value = _Form
            cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = _Object
            cmd.Parameters.Add("@Art", SqlDbType.NVarChar).Value = _Art
            cmd.Parameters.Add("@IDUser", SqlDbType.Int).Value = _ID_User
            cmd.Parameters.Add("@IDMandant", SqlDbType.Int).Value = _ID_Mandant
            cmd.ExecuteNonQuery()
            ' neuen Datensatz erzeugen
            cmd.CommandText = "INSERT INTO tbl_sys_user_settings_objects (Form, Object, Art, X, Y, IDUser, IDMandant) VALUES (@Form, @Object, @Art, @ValueX, @ValueY, @IDUser, @IDMandant)"
            cmd.Parameters.Add("@ValueX", SqlDbType.Int).Value = _ValueX
            cmd.Parameters.Add("@ValueY", SqlDbType.Int).Value = _ValueY
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
        Catch ex As Exception
            gpf_Object_Position_Size_Save.status = False
            gpf_Object_Position_Size_Save.fehler = True
            gpf_Object_Position_Size_Save.wert = ex.Message
        Finally
            ' Datenbank schliessen
            If conn.State <> 0 Then conn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Opens its own connection from the global connection string inside Using, so the Shared conn
    ''' and cmd fields are not used. It selects field/description pairs for the control key fixed
    ''' below and the requested language, default Deutsch, and writes each pair into the
    ''' ResourceCustomizer passed in; the ByRef parameter is only read, not reassigned. Any
    ''' exception is rethrown to the caller.
    ''' </summary>
    Public Shared Sub puss_ultraganttview_language(ByRef rc As Infragistics.Shared.ResourceCustomizer, Optional ByVal _language As String = "Deutsch")
        Try
            'using, da neue verbindung um recordset zu verarbeiten
            Using conn As New SqlClient.SqlConnection(variables.cls_database_global.conn_str)
                'öffnen conn
                conn.Open()
                'einlesen
                Using command As New SqlClient.SqlCommand("SELECT field, description FROM tbl_sys_controls_language WHERE control = @Param1 AND language = @Param2", conn)
                    ' The control key is the literal UltraWinTree whichever customizer the caller
                    ' passes, so rows must be stored under that key to reach it.
                    command.Parameters.AddWithValue("@Param1", "UltraWinTree")
                    command.Parameters.AddWithValue("@Param2", _language)
                    'using, um daten auszulesen
                    Using reader As SqlClient.SqlDataReader = command.ExecuteReader
                        'schreiben der werte
                        While reader.Read()
                            ' A NULL field or description makes the CType to String throw, which
                            ' ends the loop and is rethrown; strings already set before that row
                            ' stay in effect.
                            rc.SetCustomizedString(CType(reader("field"), String), CType(reader("description"), String))
                        End While
                    End Using
                End Using
            End Using
        Catch _ex As Exception
            Throw _ex
        End Try
    End Sub

    ''' <summary>
    ''' formatieren des grids mit den standard-einstellungen
    ''' </summary>
    Public Shared Sub SearchGrid(ByVal grid As Infragistics.Win.UltraWinGrid.UltraGrid)
        'format
        gpf_UltraGrid_Format(grid, False, , , , , , , , True, Nothing)
        ' SearchGrid formats the grid read-only with the preset XML applied, then hides technical
        ' columns of band 0, then replaces captions using only the default rows for the user's
        ' language. Hiding tests header captions, so it must run before the translation step;
        ' swapping the two would test translated captions. The pst_IGT returned by the format call
        ' is discarded, so a formatting error goes unnoticed here.
        puss_ultragrid_field_hide(grid)
        'sprache
        puss_ultragrid_label_language(variables.cls_database_global.conn_str, grid, system_config.pcls_credentials.language, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The colour is applied to ActiveRowAppearance, so only the text of the active row changes;
    ''' header text colour is set by gpf_UltraGrid_Colors. Like the other pst_IGT functions it
    ''' starts from a success result and rewrites it only in Catch.
    ''' </summary>
    Public Shared Function gsf_UltraGrid_ForeColor _
    ( _
        ByVal _Gridname As Infragistics.Win.UltraWinGrid.UltraGrid, _
        ByVal _Caption As System.Drawing.Color _
    ) As Cls_infragistics.pst_IGT
        gsf_UltraGrid_ForeColor.status = True
        gsf_UltraGrid_ForeColor.fehler = False
        gsf_UltraGrid_ForeColor.wert = Nothing
        Try
            _Gridname.DisplayLayout.Override.ActiveRowAppearance.ForeColor = _Caption
        Catch ex As Exception
            gsf_UltraGrid_ForeColor.status = False
            gsf_UltraGrid_ForeColor.fehler = True
            gsf_UltraGrid_ForeColor.wert = ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Sets a .NET format string on one column of one band and right-aligns its cells. The default
    ''' C is the standard currency format, which under a German culture shows 1234.5 as 1.234,50 €.
    ''' An unknown column key or band index throws inside Try and comes back as status False with
    ''' the message in wert.
    ''' </summary>
    Public Shared Function gpf_UltraGrid_Money _
    ( _
        ByVal _Gridname As Infragistics.Win.UltraWinGrid.UltraGrid, _
        ByVal _Feld As String, _
        Optional ByVal _Bandnummer As Integer = 0, _
        Optional ByVal _Format As String = "C" _
    ) _
    As Cls_infragistics.pst_IGT
        gpf_UltraGrid_Money.status = True
        gpf_UltraGrid_Money.fehler = False
        gpf_UltraGrid_Money.wert = Nothing
        Try
            _Gridname.DisplayLayout.Bands(_Bandnummer).Columns(_Feld).Format = _Format
            _Gridname.DisplayLayout.Bands(_Bandnummer).Columns(_Feld).CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right
        Catch ex As Exception
            gpf_UltraGrid_Money.status = False
            gpf_UltraGrid_Money.fehler = True
            gpf_UltraGrid_Money.wert = ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Formatieren einer Spalte als Zahl.
    ''' </summary>
    ''' <param name="_Gridname">Gridname</param>
    ''' <param name="_Feld">Name der Spalte</param>
    ''' <param name="_Bandnummer">optional</param>
    ''' <param name="_Stellen">optional - 0, 1, 2, 3 oder 4 - default = 2</param>
    ''' <param name="_Tausender">optional - default = true</param>
    Public Shared Function gpf_UltraGrid_Zahl _
    ( _
        ByVal _Gridname As Infragistics.Win.UltraWinGrid.UltraGrid, _
        ByVal _Feld As String, _
        Optional ByVal _Bandnummer As Integer = 0, _
        Optional ByVal _Stellen As Integer = 2, _
        Optional ByVal _Tausender As Boolean = True _
    ) _
    As Cls_infragistics.pst_IGT
        gpf_UltraGrid_Zahl.status = True
        gpf_UltraGrid_Zahl.fehler = False
        gpf_UltraGrid_Zahl.wert = Nothing
        Try
            ' Picks a fixed custom format from _Stellen and _Tausender: for example 2 and True
            ' give #,##0.00, showing 1234.567 as 1,234.57 with an invariant culture, while 0 and
            ' False give #0, showing it as 1235. _Stellen outside 0 to 4 matches no branch and
            ' leaves the column's existing Format untouched.
            If _Stellen = 0 Then
                If _Tausender Then _Gridname.DisplayLayout.Bands(_Bandnummer).Columns(_Feld).Format = "#,##0"
                If Not _Tausender Then _Gridname.DisplayLayout.Bands(_Bandnummer).Columns(_Feld).Format = "#0"
            ElseIf _Stellen = 1 Then
                If _Tausender Then _Gridname.DisplayLayout.Bands(_Bandnummer).Columns(_Feld).Format = "#,##0.0"
                If Not _Tausender Then _Gridname.DisplayLayout.Bands(_Bandnummer).Columns(_Feld).Format = "#0.0"
            ElseIf _Stellen = 2 Then
                If _Tausender Then _Gridname.DisplayLayout.Bands(_Bandnummer).Columns(_Feld).Format = "#,##0.00"
                If Not _Tausender Then _Gridname.DisplayLayout.Bands(_Bandnummer).Columns(_Feld).Format = "#0.00"
            ElseIf _Stellen = 3 Then
                If _Tausender Then _Gridname.DisplayLayout.Bands(_Bandnummer).Columns(_Feld).Format = "#,##0.000"
                If Not _Tausender Then _Gridname.DisplayLayout.Bands(_Bandnummer).Columns(_Feld).Format = "#0.000"
            ElseIf _Stellen = 4 Then
                If _Tausender Then _Gridname.DisplayLayout.Bands(_Bandnummer).Columns(_Feld).Format = "#,##0.0000"
                If Not _Tausender Then _Gridname.DisplayLayout.Bands(_Bandnummer).Columns(_Feld).Format = "#0.0000"
            End If
            ' Right alignment is applied in every case, including an out-of-range _Stellen that
            ' set no format.
            _Gridname.DisplayLayout.Bands(_Bandnummer).Columns(_Feld).CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right
        Catch ex As Exception
            gpf_UltraGrid_Zahl.status = False
            gpf_UltraGrid_Zahl.fehler = True
            gpf_UltraGrid_Zahl.wert = ex.Message
        End Try
    End Function
    Public Shared Function gpf_UltraGrid_Format _
    ( _
        ByVal _Gridname As Infragistics.Win.UltraWinGrid.UltraGrid, _
        Optional ByVal _Schreiben As Boolean = False, _
        Optional ByVal _RowSingleSelect As Boolean = True, _
        Optional ByVal _Group As Boolean = True, _
        Optional ByVal _Filter As Boolean = True, _
        Optional ByVal _Sum As Boolean = True, _
        Optional ByVal _FixedHeader As Boolean = True, _
        Optional ByVal _CellActivation As Infragistics.Win.UltraWinGrid.Activation = 0, _
        Optional ByVal _FilterOperator As Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue = 0, _
        Optional ByVal _ApplyPresetFromXml As Boolean = False, _
        Optional ByVal _ApplyPath As String = Nothing _
    ) _
    As Cls_infragistics.pst_IGT
        ' Applies one fixed house style driven by optional switches. The preset XML, if requested,
        ' is applied first so that the settings below override any value the preset holds for the
        ' same property. Column alignment, cell activation and filter operators are set for band 0
        ' only; child bands keep preset or default values. An exception partway through leaves the
        ' settings already made in place and reports status False.
        gpf_UltraGrid_Format.status = True
        gpf_UltraGrid_Format.fehler = False
        gpf_UltraGrid_Format.wert = Nothing
        Try
            If _ApplyPresetFromXml Then
                ' Preset source order: an explicit _ApplyPath wins; otherwise the client's
                ' style_path and style_name when pcls_client and both of them are set; otherwise
                ' the standard grid preset file in the application base directory. OrElse stops at
                ' the first Nothing, so no member of a missing pcls_client is read.
                If _ApplyPath = Nothing Then
                    If system_config.pcls_client Is Nothing OrElse system_config.pcls_client.style_path Is Nothing OrElse system_config.pcls_client.style_name Is Nothing Then
                        _Gridname.ApplyPresetFromXml(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ixledor GridStandard.xml"), True)
                    Else
                        _Gridname.ApplyPresetFromXml(System.IO.Path.Combine(system_config.pcls_client.style_path, system_config.pcls_client.style_name), True)
                    End If
                Else
                    _Gridname.ApplyPresetFromXml(_ApplyPath, True)
                End If
            End If

            ' _Schreiben False gives a browse grid where a click selects the whole row and no
            ' add-new row exists; True lets a click edit and select the cell text and shows an
            ' add-new row.
            If _Schreiben = False Then
                'edit 28.09.2022
                _Gridname.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
                _Gridname.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
            Else
                'edit 28.09.2022
                _Gridname.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
                _Gridname.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes
            End If

            ' Row deletion is disabled in both modes, and the filter row gets a light steel blue
            ' background whether or not filtering is on.
            _Gridname.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
            _Gridname.DisplayLayout.Override.FilterRowAppearance.BackColor = Color.LightSteelBlue
            _Gridname.DisplayLayout.Override.FilterRowPrompt = ""
            ' With filtering on, a filter row is shown with a spacing of 10 after it; otherwise
            ' the filter UI falls back to the control's default kind.
            If _Filter Then
                _Gridname.DisplayLayout.Override.FilterRowSpacingAfter = 10
                _Gridname.DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
            Else
                _Gridname.DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.Default
            End If
            ' OutlookGroupBy adds the group-by area where columns can be dragged to group rows;
            ' Horizontal lays out bands without that area.
            If _Group Then
                _Gridname.DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy
            Else
                _Gridname.DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Horizontal
            End If
            ' The row selector header gets a column chooser button, which is where columns hidden
            ' without ExcludeFromColumnChooser can be brought back by the user.
            _Gridname.DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.ColumnChooserButton
            _Gridname.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
            ' Summaries are allowed and pinned to the bottom of the grid; with _Sum False both the
            ' permission and the display area are removed.
            If _Sum Then
                _Gridname.DisplayLayout.Override.AllowRowSummaries = Infragistics.Win.UltraWinGrid.AllowRowSummaries.True
                _Gridname.DisplayLayout.Override.SummaryDisplayArea = Infragistics.Win.UltraWinGrid.SummaryDisplayAreas.BottomFixed
            Else
                _Gridname.DisplayLayout.Override.AllowRowSummaries = Infragistics.Win.UltraWinGrid.AllowRowSummaries.False
                _Gridname.DisplayLayout.Override.SummaryDisplayArea = Infragistics.Win.UltraWinGrid.SummaryDisplayAreas.None
            End If
            ' Header clicks sort, and several sort columns are allowed at once; UseFixedHeaders
            ' lets columns be pinned when _FixedHeader is True.
            _Gridname.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
            _Gridname.DisplayLayout.UseFixedHeaders = _FixedHeader
            ' _RowSingleSelect True restricts selection to one row; False allows extended
            ' multi-row selection.
            If _RowSingleSelect Then
                _Gridname.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.Single
            Else
                _Gridname.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.Extended
            End If
            ' Only band 0 is visited. Each column gets the caller's CellActivation, then alignment
            ' by data type: String goes left, Decimal, Int32 and Double go right, and other types
            ' such as Int64, Single or Date keep whatever the preset or grid default gave them.
            For Each column As Infragistics.Win.UltraWinGrid.UltraGridColumn In _Gridname.DisplayLayout.Bands(0).Columns
                'edit 28.09.2022
                column.CellActivation = _CellActivation
                ' Textfelder linksbündig setzen
                If column.DataType Is System.Type.GetType("System.String") Then
                    column.CellAppearance.TextHAlign = Infragistics.Win.HAlign.Left
                Else
                    ' Zahlenfelder rechtsbündig setzen
                    If column.DataType Is System.Type.GetType("System.Decimal") Or column.DataType Is System.Type.GetType("System.Int32") Or column.DataType Is System.Type.GetType("System.Double") Then
                        column.CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right
                    End If
                End If
            Next column
            ' When a specific operator is requested, string columns of band 0 get it and every
            ' other column of band 0 is reset to Default; otherwise only the Override-level
            ' default is reset, and column-level operators set earlier, for example by a preset,
            ' remain.
            If Not _FilterOperator = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Default Then
                For Each column As Infragistics.Win.UltraWinGrid.UltraGridColumn In _Gridname.DisplayLayout.Bands(0).Columns
                    ' Textfelder auf den übergebenen Filteroperator einstellen
                    If column.DataType Is System.Type.GetType("System.String") Then
                        column.FilterOperatorDefaultValue = _FilterOperator
                    Else
                        column.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Default
                    End If
                Next column
            Else
                _Gridname.DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Default
            End If
        Catch ex As Exception
            ' Partial progress stays applied: a failing preset path aborts before any other
            ' setting, while a failure in the column loop keeps all Override settings already
            ' made.
            gpf_UltraGrid_Format.status = False
            gpf_UltraGrid_Format.fehler = True
            gpf_UltraGrid_Format.wert = ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Alle "Text-Spalten" auf "Enthält" stellen.
    ''' </summary>
    ''' <param name="_Gridname">Gridname</param>
    Public Shared Sub GridFilterEnhaelt(ByVal _Gridname As Infragistics.Win.UltraWinGrid.UltraGrid)
        ' Sets Contains as default filter operator on every string column of band 0 and leaves
        ' other columns alone; any exception is swallowed silently. gpf_UltraGrid_Laden calls it
        ' after loading, so a stored layout's operator for text columns is replaced by Contains
        ' each time it is loaded.
        Try
            For Each column As Infragistics.Win.UltraWinGrid.UltraGridColumn In _Gridname.DisplayLayout.Bands(0).Columns
                ' Textfelder auf "Enthält" einstellen
                If column.DataType Is System.Type.GetType("System.String") Then
                    column.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains
                End If
            Next column
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The column is hidden in every case; _Versteckt only decides whether it is also removed from
    ''' the column chooser. With False the user can show it again through the chooser button. The
    ''' defaults hide ID in band 0.
    ''' </summary>
    Public Shared Function gpf_UltraGrid_Versteckt _
    ( _
        ByVal _Gridname As Infragistics.Win.UltraWinGrid.UltraGrid, _
        Optional ByVal _Bandnummer As Integer = 0, _
        Optional ByVal _Feld As String = "ID", _
        Optional ByVal _Versteckt As Boolean = True _
    ) _
    As Cls_infragistics.pst_IGT
        gpf_UltraGrid_Versteckt.status = True
        gpf_UltraGrid_Versteckt.fehler = False
        gpf_UltraGrid_Versteckt.wert = Nothing
        Try
            _Gridname.DisplayLayout.Bands(_Bandnummer).Columns(_Feld).Hidden = True
            If _Versteckt Then _Gridname.DisplayLayout.Bands(_Bandnummer).Columns(_Feld).ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True
        Catch ex As Exception
            gpf_UltraGrid_Versteckt.status = False
            gpf_UltraGrid_Versteckt.fehler = True
            gpf_UltraGrid_Versteckt.wert = ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Only Header.Caption changes; the column Key used by Columns(_Feld) lookups stays the same.
    ''' The caption-based hiding helpers test captions, so renaming a column to ID_Kunde before
    ''' calling them gets it hidden.
    ''' </summary>
    Public Shared Function gpf_UltraGrid_Feld_umbenennen _
    ( _
        ByVal _Gridname As Infragistics.Win.UltraWinGrid.UltraGrid, _
        ByVal _Feld As String, _
        ByVal _Name As String, _
        Optional ByVal _Bandnummer As Integer = 0 _
    ) _
    As Cls_infragistics.pst_IGT
        gpf_UltraGrid_Feld_umbenennen.status = True
        gpf_UltraGrid_Feld_umbenennen.fehler = False
        gpf_UltraGrid_Feld_umbenennen.wert = Nothing
        Try
            _Gridname.DisplayLayout.Bands(_Bandnummer).Columns(_Feld).Header.Caption = _Name
        Catch ex As Exception
            gpf_UltraGrid_Feld_umbenennen.status = False
            gpf_UltraGrid_Feld_umbenennen.fehler = True
            gpf_UltraGrid_Feld_umbenennen.wert = ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Sets the header text colour layout-wide through DisplayLayout.Override;
    ''' gsf_UltraGrid_ForeColor colours the active row instead.
    ''' </summary>
    Public Shared Function gpf_UltraGrid_Colors _
    ( _
        ByVal _Gridname As Infragistics.Win.UltraWinGrid.UltraGrid, _
        ByVal _Caption As System.Drawing.Color _
    ) As Cls_infragistics.pst_IGT
        gpf_UltraGrid_Colors.status = True
        gpf_UltraGrid_Colors.fehler = False
        gpf_UltraGrid_Colors.wert = Nothing
        Try
            _Gridname.DisplayLayout.Override.HeaderAppearance.ForeColor = _Caption
        Catch ex As Exception
            gpf_UltraGrid_Colors.status = False
            gpf_UltraGrid_Colors.fehler = True
            gpf_UltraGrid_Colors.wert = ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Laden letztes Layout eines Grids.
    ''' </summary>
    ''' <param name="_Connection">Connection</param>
    ''' <param name="_Form">Formname</param>
    ''' <param name="_Gridname">Gridname</param>
    ''' <param name="_Value">Views-Nummer</param>
    ''' <param name="_ID_User">Nutzer-Unique (ID)</param>
    ''' <param name="_ID_Mandant">Mandanten-Unique (ID)</param>
    ''' <param name="_AbweichenderGridname">bei mehreren grids auf dem edit mit unterschiedlichen namen</param>
    ''' <returns>structure - status, fehler wert</returns>
    Public Shared Function gpf_UltraGrid_Laden _
    ( _
        ByVal _Connection As SqlClient.SqlConnection, _
        ByVal _Form As String, _
        ByVal _Gridname As Infragistics.Win.UltraWinGrid.UltraGrid, _
        ByVal _Value As Integer, _
        ByVal _ID_User As Guid, _
        ByVal _ID_Mandant As Guid, _
        Optional _AbweichenderGridname As String = Nothing _
    ) _
    As Cls_infragistics.pst_IGT
        ' Loads a stored layout for grid, form, view number _Value, user and IDMandant. Exactly
        ' one user row loads it; zero user rows trigger a lookup of a fallback row whose IDUser
        ' condition is written into the SQL text, loaded only if exactly one exists; two or more
        ' rows at either step load nothing and leave the grid as it is. Afterwards text columns
        ' are set to Contains, failures come back in pst_IGT, and the connection is closed in
        ' Finally.
        gpf_UltraGrid_Laden.status = True
        gpf_UltraGrid_Laden.fehler = False
        gpf_UltraGrid_Laden.wert = Nothing
        Try
            Dim i As Integer = 0
            ' Übergabeparameter
            conn = _Connection
            cmd.Connection = conn
            ' Datenbank öffnen
            If conn.State <> Data.ConnectionState.Open Then conn.Open()
            ' Layout aus der Datenbank laden
            cmd.Parameters.Clear()
            cmd.CommandText = "SELECT Count(*) AS Number FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser = @IDUser AND IDMandant = @IDMandant"
            cmd.Parameters.Add("@Form", SqlDbType.NVarChar).Value = _Form
            'informationen zur id des controls wird übergeben, auf die positionierung des controls selbst kommt es hier nicht an
            If _AbweichenderGridname = Nothing Then
                cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = _Gridname.Name.ToString
            Else
                cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = _AbweichenderGridname
            End If
            cmd.Parameters.Add("@Value", SqlDbType.Int).Value = _Value
            cmd.Parameters.Add("@IDUser", SqlDbType.UniqueIdentifier).Value = _ID_User
            cmd.Parameters.Add("@IDMandant", SqlDbType.UniqueIdentifier).Value = _ID_Mandant
            i = CInt(cmd.ExecuteScalar)
            ' Prüfen auf Gefunden
            If i = 1 Then
                ' Layout ist vorhanden
                cmd.CommandText = "SELECT Description FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser = @IDUser AND IDMandant = @IDMandant"
                ' Description is read back as text, encoded as UTF-8 bytes and wrapped in a
                ' MemoryStream over the whole array for LoadFromXml; this mirrors the save side,
                ' which decoded the SaveAsXml bytes as UTF-8. A NULL Description makes the cast
                ' throw and ends in the Catch with status False.
                Dim ByteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(CType(cmd.ExecuteScalar, String))
                Dim MemStream As New System.IO.MemoryStream(ByteArray, 0, ByteArray.Length)
                _Gridname.DisplayLayout.LoadFromXml(MemStream, Infragistics.Win.UltraWinGrid.PropertyCategories.All)
            Else
                If i = 0 Then
                    'Datensatz aus der Datenbank laden, wenn keine User-einstellung vorhanden ist
                    cmd.CommandText = "SELECT Count(*) AS Number FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser = '00000000-0000-0000-0000-000000000000' AND IDMandant = @IDMandant"
                    i = 0
                    i = CInt(cmd.ExecuteScalar)
                    If i = 1 Then
                        cmd.CommandText = "SELECT Description FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser = '00000000-0000-0000-0000-000000000000' AND IDMandant = @IDMandant"
                        Dim ByteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(CType(cmd.ExecuteScalar, String))
                        Dim MemStream As New System.IO.MemoryStream(ByteArray, 0, ByteArray.Length)
                        _Gridname.DisplayLayout.LoadFromXml(MemStream, Infragistics.Win.UltraWinGrid.PropertyCategories.All)
                    End If
                End If
            End If
            ' Reached whether or not a layout was found, so after a successful call text columns
            ' of band 0 end up with Contains.
            cmd.Parameters.Clear()
            ' Alle "Text-Spalten" auf "Enthält" setzen
            GridFilterEnhaelt(_Gridname)
        Catch ex As Exception
            gpf_UltraGrid_Laden.status = False
            gpf_UltraGrid_Laden.fehler = True
            gpf_UltraGrid_Laden.wert = ex.Message
        Finally
            ' Datenbank schliessen
            If conn.State <> 0 Then conn.Close()
        End Try
    End Function
    ''' <summary>
    ''' Integer overload. It declares a local conn and cmd that hide the Shared fields, so it does
    ''' not touch the shared command. Its fallback looks for rows with IDUser IS NULL instead of the
    ''' fixed value used by the Guid overload.
    ''' </summary>
    Public Shared Function gpf_UltraGrid_Laden _
    ( _
        ByVal _Connection As SqlClient.SqlConnection, _
        ByVal _Form As String, _
        ByVal _Gridname As Infragistics.Win.UltraWinGrid.UltraGrid, _
        ByVal _Value As Integer, _
        ByVal _ID_User As Integer, _
        ByVal _ID_Mandant As Integer, _
        Optional _AbweichenderGridname As String = Nothing _
    ) _
    As Cls_infragistics.pst_IGT
        gpf_UltraGrid_Laden.status = True
        gpf_UltraGrid_Laden.fehler = False
        gpf_UltraGrid_Laden.wert = Nothing
        ' The new connection created here is replaced by _Connection at once; Finally therefore
        ' closes the caller's connection, guarded against Nothing.
        Dim conn As New SqlClient.SqlConnection
        Dim i As Integer = 0
        Dim cmd As New SqlClient.SqlCommand
        Try
            ' Übergabeparameter
            conn = _Connection
            cmd.Connection = conn
            ' Datenbank öffnen
            If conn.State <> Data.ConnectionState.Open Then conn.Open()
            ' Layout aus der Datenbank laden
            cmd.Parameters.Clear()
            cmd.CommandText = "SELECT Count(*) AS Number FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser = @IDUser AND IDMandant = @IDMandant"
            cmd.Parameters.Add("@Form", SqlDbType.NVarChar).Value = _Form
            'informationen zur id des controls wird übergeben, auf die positionierung des controls selbst kommt es hier nicht an
            If _AbweichenderGridname = Nothing Then
                cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = _Gridname.Name.ToString
            Else
                cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = _AbweichenderGridname
            End If
            cmd.Parameters.Add("@Value", SqlDbType.Int).Value = _Value
            cmd.Parameters.Add("@IDUser", SqlDbType.Int).Value = _ID_User
            cmd.Parameters.Add("@IDMandant", SqlDbType.Int).Value = _ID_Mandant
            i = CInt(cmd.ExecuteScalar)
            ' Prüfen auf Gefunden
            If i = 1 Then
                ' Layout ist vorhanden
                cmd.CommandText = "SELECT Description FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser = @IDUser AND IDMandant = @IDMandant"
                Dim ByteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(CType(cmd.ExecuteScalar, String))
                Dim MemStream As New System.IO.MemoryStream(ByteArray, 0, ByteArray.Length)
                _Gridname.DisplayLayout.LoadFromXml(MemStream, Infragistics.Win.UltraWinGrid.PropertyCategories.All)
            Else
                If i = 0 Then
                    'Datensatz aus der Datenbank laden, wenn keine User-einstellung vorhanden ist
                    cmd.CommandText = "SELECT Count(*) AS Number FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser IS NULL AND IDMandant = @IDMandant"
                    i = 0
                    i = CInt(cmd.ExecuteScalar)
                    If i = 1 Then
                        cmd.CommandText = "SELECT Description FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser IS NULL AND IDMandant = @IDMandant"
                        Dim ByteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(CType(cmd.ExecuteScalar, String))
                        Dim MemStream As New System.IO.MemoryStream(ByteArray, 0, ByteArray.Length)
                        _Gridname.DisplayLayout.LoadFromXml(MemStream, Infragistics.Win.UltraWinGrid.PropertyCategories.All)
                    End If
                End If
            End If
            cmd.Parameters.Clear()
            ' Alle "Text-Spalten" auf "Enthält" setzen
            GridFilterEnhaelt(_Gridname)
        Catch ex As Exception
            gpf_UltraGrid_Laden.status = False
            gpf_UltraGrid_Laden.fehler = True
            gpf_UltraGrid_Laden.wert = ex.Message
        Finally
            ' Datenbank schliessen
            If conn IsNot Nothing AndAlso conn.State <> 0 Then conn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Saves a grid layout for form, object key, view number _Value, user and IDMandant. The
    ''' existing row is deleted first; with _SaveGrid False nothing is inserted, so the call works
    ''' as a reset and the next gpf_UltraGrid_Laden turns to the fallback row or leaves the grid
    ''' unchanged.
    ''' </summary>
    Public Shared Function gpf_UltraGrid_Speichern _
    ( _
        ByVal _Connection As SqlClient.SqlConnection, _
        ByVal _Form As String, _
        ByVal _Gridname As Infragistics.Win.UltraWinGrid.UltraGrid, _
        ByVal _Value As Integer, _
        ByVal _Filter As Boolean, _
        ByVal _SaveGrid As Boolean, _
        ByVal _ID_User As Guid, _
        ByVal _ID_Mandant As Guid, _
        Optional _AbweichenderGridname As String = Nothing _
    ) _
    As Cls_infragistics.pst_IGT
        gpf_UltraGrid_Speichern.status = True
        gpf_UltraGrid_Speichern.fehler = False
        gpf_UltraGrid_Speichern.wert = Nothing
        Try
            ' Übergabeparameter
            conn = _Connection
            cmd.Connection = conn
            ' Datenbank öffnen
            If conn.State <> Data.ConnectionState.Open Then conn.Open()
            ' Datensatz löschen / updaten
            cmd.Parameters.Clear()
            cmd.CommandText = "DELETE FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND IDUser = @IDUser AND IDMandant = @IDMandant AND Value = @Value"
            ' Object key selection matches gpf_UltraGrid_Laden: the grid's Name unless an
            ' alternate name is passed.
            If _AbweichenderGridname = Nothing Then
                cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = _Gridname.Name.ToString
            Else
                cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = _AbweichenderGridname
            End If
            cmd.Parameters.Add("@Form", SqlDbType.NVarChar).Value = _Form
            cmd.Parameters.Add("@Value", SqlDbType.Int).Value = _Value
            cmd.Parameters.Add("@IDUser", SqlDbType.UniqueIdentifier).Value = _ID_User
            cmd.Parameters.Add("@IDMandant", SqlDbType.UniqueIdentifier).Value = _ID_Mandant
            cmd.ExecuteNonQuery()
            ' With _Filter False, ClearAllFilters runs on the live grid before serializing, so the
            ' user's on-screen filters on band 0 disappear as well, not only in the stored copy.
            If _SaveGrid Then
                ' Wenn nicht gefiltert werden soll, dann Filter löschen
                If _Filter = False Then _Gridname.DisplayLayout.Bands(0).ColumnFilters.ClearAllFilters()
                ' Layout in XML umwandeln
                Dim MemStream As New System.IO.MemoryStream
                'alles als xml wegspeichern
                _Gridname.DisplayLayout.SaveAsXml(MemStream, Infragistics.Win.UltraWinGrid.PropertyCategories.All)
                ' SaveAsXml wrote bytes into the stream; they are decoded as UTF-8 into a string
                ' for the Description column, the inverse of the load step's GetBytes.
                Dim Description As String = System.Text.Encoding.UTF8.GetString(MemStream.ToArray)
                MemStream.Close()
                ' Layout speichern
                cmd.CommandText = "INSERT INTO tbl_sys_user_settings_masks (IDUser, IDMandant, Form, Object, Value, Description) VALUES (@IDUser, @IDMandant, @Form, @Object, @Value, @Layout)"
                ' The layout is sent as an Xml-typed parameter alongside the five key parameters
                ' reused from the DELETE.
                cmd.Parameters.Add("@Layout", SqlDbType.Xml).Value = Description
                cmd.ExecuteNonQuery()
            End If
            cmd.Parameters.Clear()
            gpf_UltraGrid_Speichern.status = True
        Catch ex As Exception
            gpf_UltraGrid_Speichern.status = False
            gpf_UltraGrid_Speichern.fehler = True
            gpf_UltraGrid_Speichern.wert = ex.Message
        Finally
            ' Datenbank schliessen
            If conn.State <> 0 Then conn.Close()
        End Try
    End Function
    ''' <summary>
    ''' Integer overload: the same delete, optional filter clearing and insert, with ids typed as
    ''' SqlDbType.Int.
    ''' </summary>
    Public Shared Function gpf_UltraGrid_Speichern _
    ( _
        ByVal _Connection As SqlClient.SqlConnection, _
        ByVal _Form As String, _
        ByVal _Gridname As Infragistics.Win.UltraWinGrid.UltraGrid, _
        ByVal _Value As Integer, _
        ByVal _Filter As Boolean, _
        ByVal _SaveGrid As Boolean, _
        ByVal _ID_User As Integer, _
        ByVal _ID_Mandant As Integer, _
        Optional _AbweichenderGridname As String = Nothing _
    ) _
    As Cls_infragistics.pst_IGT
        gpf_UltraGrid_Speichern.status = True
        gpf_UltraGrid_Speichern.fehler = False
        gpf_UltraGrid_Speichern.wert = Nothing
        Try
            ' Übergabeparameter
            conn = _Connection
            cmd.Connection = conn
            ' Datenbank öffnen
            If conn.State <> Data.ConnectionState.Open Then conn.Open()
            ' Datensatz löschen / updaten
            cmd.Parameters.Clear()
            cmd.CommandText = "DELETE FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND IDUser = @IDUser AND IDMandant = @IDMandant AND Value = @Value"
            If _AbweichenderGridname = Nothing Then
                cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = _Gridname.Name.ToString
            Else
                cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = _AbweichenderGridname
            End If
            cmd.Parameters.Add("@Form", SqlDbType.NVarChar).Value = _Form
            cmd.Parameters.Add("@Value", SqlDbType.Int).Value = _Value
            cmd.Parameters.Add("@IDUser", SqlDbType.Int).Value = _ID_User
            cmd.Parameters.Add("@IDMandant", SqlDbType.Int).Value = _ID_Mandant
            cmd.ExecuteNonQuery()
            If _SaveGrid Then
                ' Wenn nicht gefiltert werden soll, dann Filter löschen
                If _Filter = False Then _Gridname.DisplayLayout.Bands(0).ColumnFilters.ClearAllFilters()
                ' Layout in XML umwandeln
                Dim MemStream As New System.IO.MemoryStream
                'alles als xml wegspeichern
                _Gridname.DisplayLayout.SaveAsXml(MemStream, Infragistics.Win.UltraWinGrid.PropertyCategories.All)
                Dim Description As String = System.Text.Encoding.UTF8.GetString(MemStream.ToArray)
                MemStream.Close()
                ' Layout speichern
                cmd.CommandText = "INSERT INTO tbl_sys_user_settings_masks (IDUser, IDMandant, Form, Object, Value, Description) VALUES (@IDUser, @IDMandant, @Form, @Object, @Value, @Layout)"
                cmd.Parameters.Add("@Layout", SqlDbType.Xml).Value = Description
                cmd.ExecuteNonQuery()
            End If
            cmd.Parameters.Clear()
            gpf_UltraGrid_Speichern.status = True
        Catch ex As Exception
            gpf_UltraGrid_Speichern.status = False
            gpf_UltraGrid_Speichern.fehler = True
            gpf_UltraGrid_Speichern.wert = ex.Message
        Finally
            ' Datenbank schliessen
            If conn.State <> 0 Then conn.Close()
        End Try
    End Function
    ''' <summary>
    ''' Loads all Field/Description pairs for one language from tbl_sys_user_settings_language into
    ''' a DataSet and writes each into the grid resource customizer. That customizer is the static
    ''' one of the UltraWinGrid assembly, so the texts apply to every grid in the process, not to
    ''' one instance. cmd is pointed at conn, but the query runs through its own SqlDataAdapter.
    ''' </summary>
    Public Shared Function gpf_UltraGrid_Meldungen _
    ( _
        ByVal _Connection As SqlClient.SqlConnection, _
        Optional ByVal _Language As String = "Deutsch" _
    ) _
    As Cls_infragistics.pst_IGT
        gpf_UltraGrid_Meldungen.status = True
        gpf_UltraGrid_Meldungen.fehler = False
        gpf_UltraGrid_Meldungen.wert = Nothing
        Dim rc As Infragistics.Shared.ResourceCustomizer = Infragistics.Win.UltraWinGrid.Resources.Customizer
        Try
            ' Übergabeparameter
            conn = _Connection
            cmd.Connection = conn
            ' Datenbank öffnen
            If conn.State <> Data.ConnectionState.Open Then conn.Open()
            ' Quelle und Datenset laden
            Dim DatenSet As New DataSet
            Dim DA As New SqlClient.SqlDataAdapter("SELECT Field, Description FROM tbl_sys_user_settings_language WHERE Language = @Language", conn)
            DA.SelectCommand.Parameters.Add("@Language", SqlDbType.NVarChar).Value = _Language
            DA.Fill(DatenSet, "Quelle")
            Dim DT As DataTable = DatenSet.Tables("Quelle")
            Dim Row As DataRow = Nothing
            For Each Row In DT.Rows
                Try
                    ' Each row has its own Try, so a row whose Field or Description is NULL,
                    ' making the cast throw, is skipped and the remaining rows are still applied.
                    rc.SetCustomizedString(CType(Row("Field"), String), CType(Row("Description"), String))
                Catch ex As Exception
                    'wenn gleiche message schon vorhanden ist geht die sache schief
                End Try
            Next
        Catch ex As Exception
            gpf_UltraGrid_Meldungen.status = False
            gpf_UltraGrid_Meldungen.fehler = True
            gpf_UltraGrid_Meldungen.wert = ex.Message
        Finally
            ' Datenbank schliessen
            If conn.State <> 0 Then conn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Hides and removes from the column chooser every band 0 column whose upper-cased caption
    ''' equals ID, XID, GUID or XGUID, or starts with ID_, XID_, GUID_, XGUID_, CLS_ or PASSWORD.
    ''' Left returns the whole caption when it is shorter than the count, so short captions simply
    ''' fail the prefix tests instead of throwing.
    ''' </summary>
    Public Shared Sub puss_UltraGrid_ID_ausblenden(ByVal Grid As Infragistics.Win.UltraWinGrid.UltraGrid)
        'formular durchlaufen
        On Error Resume Next
        Dim g As Infragistics.Win.UltraWinGrid.UltraGrid = Grid
        'controls durchlaufen
        For Each C As Infragistics.Win.UltraWinGrid.UltraGridColumn In Grid.DisplayLayout.Bands(0).Columns
            ' Matching is case-insensitive through ToUpper: id_kunde and PasswordHash are hidden,
            ' while Identity is kept because only ID followed by an underscore counts here, unlike
            ' puss_ultragrid_field_hide.
            If C.Header.Caption.ToUpper = "ID" Or C.Header.Caption.ToUpper = "XID" Or C.Header.Caption.ToUpper = "ID".ToUpper Or Left(C.Header.Caption, 3).ToUpper = "ID_" Or Left(C.Header.Caption, 4).ToUpper = "XID_" Or C.Header.Caption.ToUpper = "GUID" Or C.Header.Caption.ToUpper = "XGUID" Or Left(C.Header.Caption, 5).ToUpper = "GUID_" Or Left(C.Header.Caption, 6).ToUpper = "XGUID_" Or Left(C.Header.Caption, 4).ToUpper = "CLS_" Or Left(C.Header.Caption, 8).ToUpper = "PASSWORD" Then
                C.Hidden = True
                C.ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True
            End If
        Next C
        g = Nothing
    End Sub

    Public Enum Selected_value
        Jetzt = 0
    End Enum

    ''' <summary>
    ''' Returns quietly when either argument is Nothing. Rows for the given control and language are
    ''' read, but they are written into the grid resource customizer only when _control equals the
    ''' literal ultrawingrid; for any other control the rows are read and discarded. Errors are
    ''' rethrown.
    ''' </summary>
    Public Shared Sub puss_controls_language(ByVal _conn_str As String, ByVal _control As String, ByVal _language As String)
        Try
            If _control Is Nothing OrElse _language Is Nothing Then Exit Sub
            'sprache für infragistics-grids laden
            Dim sp As Infragistics.Shared.ResourceCustomizer = Infragistics.Win.UltraWinGrid.Resources.Customizer
            'öffnen der verbindung
            Using conn As New SqlClient.SqlConnection(_conn_str)
                'öffnen der database
                conn.Open()
                'erstellen command für select der daten
                Using cmd As New SqlClient.SqlCommand("SELECT field, description FROM tbl_sys_controls_language WHERE control = @Param1 AND language = @Param2", conn)
                    'parameter belegen
                    cmd.Parameters.AddWithValue("@Param1", _control)
                    cmd.Parameters.AddWithValue("@Param2", _language)
                    'öffnen des datareaders
                    Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader
                        'einlesen der daten des datareaders
                        While reader.Read
                            If _control = "ultrawingrid" Then
                                sp.SetCustomizedString(CType(reader("field"), String), CType(reader("description"), String))
                            End If

                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' For each row of tbl_sys_inscriptions with the given form and language whose control column
    ''' is ultrawingrid, finds the grid on the open form and sets one column caption. The form is
    ''' looked up by name in Application.OpenForms, so it must be open and its Name must equal
    ''' _form.
    ''' </summary>
    Public Shared Sub puss_control_label_language(ByVal _conn_str As String, ByVal _form As String, ByVal _language As String)
        Try
            'öffnen der verbindung
            Using conn As New SqlClient.SqlConnection(_conn_str)
                'öffnen der database
                conn.Open()
                'erstellen command für select der daten
                Using cmd As New SqlClient.SqlCommand("SELECT control, name, band2, name2, text2 FROM tbl_sys_inscriptions WHERE form = @Param1 AND language = @Param2", conn)
                    'parameter belegen
                    cmd.Parameters.AddWithValue("@Param1", _form)
                    cmd.Parameters.AddWithValue("@Param2", _language)
                    'öffnen des datareaders
                    Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader
                        'einlesen der daten des datareaders
                        While reader.Read
                            'je nach art des controls unterschidliche reaktion
                            If reader("control").ToString = "ultrawingrid" Then
                                ' Controls.Find with True searches nested containers and the first
                                ' match is cast to UltraGrid; band2 selects the band, name2 the
                                ' column key, and text2 becomes the caption. A missing form,
                                ' control, band or column throws, which stops the remaining rows
                                ' and is rethrown.
                                CType(Application.OpenForms(_form).Controls.Find(reader("name").ToString, True)(0), Infragistics.Win.UltraWinGrid.UltraGrid).DisplayLayout.Bands.Item(CType(reader("band2"), Integer)).Columns.Item(reader("name2").ToString).Header.Caption = reader("text2").ToString
                            End If
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Public Shared Sub puss_ultragrid_label_language(ByVal _conn_str As String, ByVal _grid As Infragistics.Win.UltraWinGrid.UltraGrid, Optional _language As String = "Deutsch", Optional _form As String = Nothing, Optional _name As String = Nothing)
        Try
            ' The Optional default only applies when the argument is omitted; this line also maps
            ' an explicit Nothing, such as a Nothing language from the credentials, to Deutsch.
            If _language Is Nothing Then _language = "Deutsch"
            'öffnen der verbindung
            Using conn As New SqlClient.SqlConnection(_conn_str)
                'öffnen der database
                conn.Open()
                'sql aufbauen
                Dim sql As String = Nothing
                sql = "SELECT control, name, band2, name2, text2 FROM tbl_sys_inscriptions WHERE (language = @language)"
                If Not _form Is Nothing Then
                    ' Each optional clause and its parameter are added under the same Nothing
                    ' test, so the SQL text never references a parameter that was not supplied.
                    sql &= " AND (form = 'default' OR form = @form)"
                Else
                    sql &= " AND (form = 'default')"
                End If
                If Not _name Is Nothing Then
                    sql &= " AND (name = 'default' OR name = @name)"
                Else
                    sql &= " AND (name = 'default')"
                End If
                ' Rows are applied in sorting order and a later row overwrites an earlier caption
                ' for the same band and column, so the row sorted last decides when a default and
                ' a form-specific row both match.
                sql &= " ORDER BY sorting"
                'erstellen command für select der daten
                Using cmd As New SqlClient.SqlCommand(sql, conn)
                    'parameter belegen
                    cmd.Parameters.AddWithValue("@language", _language)
                    If Not _form Is Nothing Then
                        cmd.Parameters.AddWithValue("@form", _form)
                    End If
                    If Not _name Is Nothing Then
                        cmd.Parameters.AddWithValue("@name", _name)
                    End If
                    'öffnen des datareaders
                    Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader
                        'einlesen der daten des datareaders
                        While reader.Read
                            'einlesen der daten des datareaders mit try, falls label namen aktualisiert wurden aber weiter alte behandelt werden
                            Try
                                ' band2 is converted to an Integer band index and name2 is the
                                ' column key; text2 becomes the caption.
                                _grid.DisplayLayout.Bands.Item(CType(reader("band2"), Integer)).Columns.Item(reader("name2").ToString).Header.Caption = reader("text2").ToString
                            Catch ex As Exception

                            End Try
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Optionally renames one column, then hides columns of band _band by caption. _band is an
    ''' Optional Integer with default Nothing, which for Integer is 0, so band 0 is used unless told
    ''' otherwise. On Error Resume Next turns any failing statement, such as a missing column key,
    ''' into a skip to the next statement.
    ''' </summary>
    Public Shared Sub puss_ultragrid_field_hide(ByVal _grid As Infragistics.Win.UltraWinGrid.UltraGrid, Optional _default_hide As Boolean = True, Optional _default_exclude As Boolean = True, Optional _field As String = Nothing, Optional _field_caption As String = Nothing, Optional _field_exclude As Boolean = True, Optional _band As Integer = Nothing, Optional _hide_x_field As Boolean = True)
        'formular durchlaufen
        On Error Resume Next
        Dim g As Infragistics.Win.UltraWinGrid.UltraGrid = _grid
        'feld label setzen
        If Not _field Is Nothing Then
            ' The caption is set before the hiding loop, so the new caption is what the loop
            ' tests; a field renamed to GUID_x is hidden in the same call. IIf picks the
            ' ExcludeFromColumnChooser value from _field_exclude.
            _grid.DisplayLayout.Bands.Item(_band).Columns(_field).Header.Caption = _field_caption
            _grid.DisplayLayout.Bands.Item(_band).Columns(_field).ExcludeFromColumnChooser = IIf(_field_exclude = True, Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True, Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.False)
        End If
        'controls durchlaufen
        If _default_hide Then
            For Each C As Infragistics.Win.UltraWinGrid.UltraGridColumn In _grid.DisplayLayout.Bands.Item(_band).Columns
                ' The two-letter ID test already covers ID and ID_, and the three-letter XID test
                ' covers XID and XID_, so in effect every caption starting with ID or XID in any
                ' letter case is hidden, for example Idee or IDNummer as well as ID_Kunde. GUID,
                ' XGUID, CLS_, RTF_ and PASSWORD follow as listed.
                If C.Header.Caption.ToUpper = "ID" Or _
                    Left(C.Header.Caption, 2).ToUpper = "ID" Or _
                    Left(C.Header.Caption, 3).ToUpper = "ID_" Or _
                    C.Header.Caption.ToUpper = "GUID" Or _
                    Left(C.Header.Caption, 5).ToUpper = "GUID_" Or _
                    C.Header.Caption.ToUpper = "XID" Or _
                    Left(C.Header.Caption, 3).ToUpper = "XID" Or _
                    Left(C.Header.Caption, 4).ToUpper = "XID_" Or _
                    C.Header.Caption.ToUpper = "XGUID" Or _
                    Left(C.Header.Caption, 6).ToUpper = "XGUID_" Or _
                    Left(C.Header.Caption, 4).ToUpper = "CLS_" Or _
                    Left(C.Header.Caption, 4).ToUpper = "RTF_" Or _
                    Left(C.Header.Caption, 8).ToUpper = "PASSWORD" Then
                    C.Hidden = True
                    C.ExcludeFromColumnChooser = IIf(_default_exclude = True, Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True, Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.False)
                Else
                    ' Captions starting with X_ are handled separately so _hide_x_field can keep
                    ' them visible; with the default True they are hidden like the others.
                    If Left(C.Header.Caption, 2).ToUpper = "X_" AndAlso _hide_x_field Then
                        C.Hidden = True
                        C.ExcludeFromColumnChooser = IIf(_default_exclude = True, Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True, Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.False)
                    End If
                End If
            Next C
        End If
        g = Nothing
    End Sub
    ''' <summary>
    ''' Same lookup as gpf_UltraGrid_Laden with Guid ids, including the fallback row with the IDUser
    ''' condition in the SQL text, but it opens its own connection from _conn_str inside Using,
    ''' rethrows errors instead of returning pst_IGT, and does not apply the Contains filter
    ''' afterwards. It uses the Shared cmd, which keeps pointing at the disposed connection until
    ''' the next method reassigns it.
    ''' </summary>
    Public Shared Sub puss_ultragrid_load(ByVal _conn_str As String, ByVal _form As String, ByVal _grid As Infragistics.Win.UltraWinGrid.UltraGrid, ByVal _value As Integer, ByVal _user As Guid, ByVal _client As Guid, Optional ByVal _alternate_gridname As String = Nothing)
        Try
            'database und command öffnen
            Using conn As New SqlClient.SqlConnection(_conn_str)
                'öffnen der database
                conn.Open()
                'record integer
                Dim i As Integer = 0
                ' Übergabeparameter
                cmd.Connection = conn
                ' Layout aus der Datenbank laden
                cmd.Parameters.Clear()
                cmd.CommandText = "SELECT Count(*) AS Number FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser = @IDUser AND IDMandant = @IDMandant"
                cmd.Parameters.Add("@Form", SqlDbType.NVarChar).Value = _form
                'informationen zur id des controls wird übergeben, auf die positionierung des controls selbst kommt es hier nicht an
                If _alternate_gridname = Nothing Then
                    cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = _grid.Name.ToString
                Else
                    cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = _alternate_gridname
                End If
                cmd.Parameters.Add("@Value", SqlDbType.Int).Value = _value
                cmd.Parameters.Add("@IDUser", SqlDbType.UniqueIdentifier).Value = _user
                cmd.Parameters.Add("@IDMandant", SqlDbType.UniqueIdentifier).Value = _client
                i = CInt(cmd.ExecuteScalar)
                ' Prüfen auf Gefunden
                If i = 1 Then
                    ' Layout ist vorhanden
                    cmd.CommandText = "SELECT Description FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser = @IDUser AND IDMandant = @IDMandant"
                    Dim ByteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(CType(cmd.ExecuteScalar, String))
                    Dim MemStream As New System.IO.MemoryStream(ByteArray, 0, ByteArray.Length)
                    _grid.DisplayLayout.LoadFromXml(MemStream, Infragistics.Win.UltraWinGrid.PropertyCategories.All)
                Else
                    If i = 0 Then
                        'Datensatz aus der Datenbank laden, wenn keine User-einstellung vorhanden ist
                        cmd.CommandText = "SELECT Count(*) AS Number FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser = '00000000-0000-0000-0000-000000000000' AND IDMandant = @IDMandant"
                        i = 0
                        i = CInt(cmd.ExecuteScalar)
                        If i = 1 Then
                            cmd.CommandText = "SELECT Description FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser = '00000000-0000-0000-0000-000000000000' AND IDMandant = @IDMandant"
                            Dim ByteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(CType(cmd.ExecuteScalar, String))
                            Dim MemStream As New System.IO.MemoryStream(ByteArray, 0, ByteArray.Length)
                            _grid.DisplayLayout.LoadFromXml(MemStream, Infragistics.Win.UltraWinGrid.PropertyCategories.All)
                        End If
                    End If
                End If
                cmd.Parameters.Clear()
            End Using
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Same delete and optional insert as gpf_UltraGrid_Speichern with Guid ids, over a connection
    ''' opened from _conn_str inside Using; the Shared cmd is assigned to it before Open. Errors are
    ''' rethrown, and with _save_grid False only the DELETE runs.
    ''' </summary>
    Public Shared Sub puss_ultragrid_save(ByVal _conn_str As String, ByVal _form As String, ByVal _grid As Infragistics.Win.UltraWinGrid.UltraGrid, ByVal _value As Integer, ByVal _filter As Boolean, ByVal _save_grid As Boolean, ByVal _user As Guid, ByVal _client As Guid, Optional ByVal _alternate_gridname As String = Nothing)
        Try
            'database und command öffnen
            Using conn As New SqlClient.SqlConnection(_conn_str)
                cmd.Connection = conn
                'öffnen der database
                conn.Open()
                ' Datensatz löschen / updaten
                cmd.Parameters.Clear()
                cmd.CommandText = "DELETE FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND IDUser = @IDUser AND IDMandant = @IDMandant AND Value = @Value"
                If _alternate_gridname = Nothing Then
                    cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = _grid.Name.ToString
                Else
                    cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = _alternate_gridname
                End If
                cmd.Parameters.Add("@Form", SqlDbType.NVarChar).Value = _form
                cmd.Parameters.Add("@Value", SqlDbType.Int).Value = _value
                cmd.Parameters.Add("@IDUser", SqlDbType.UniqueIdentifier).Value = _user
                cmd.Parameters.Add("@IDMandant", SqlDbType.UniqueIdentifier).Value = _client
                cmd.ExecuteNonQuery()
                If _save_grid Then
                    ' Wenn nicht gefiltert werden soll, dann Filter löschen
                    If _filter = False Then _grid.DisplayLayout.Bands(0).ColumnFilters.ClearAllFilters()
                    'dim memory als umwandlung layout in xml
                    Dim MemStream As New System.IO.MemoryStream
                    'alles als xml wegspeichern
                    _grid.DisplayLayout.SaveAsXml(MemStream, Infragistics.Win.UltraWinGrid.PropertyCategories.All)
                    'umwandlung in txt
                    Dim Description As String = System.Text.Encoding.UTF8.GetString(MemStream.ToArray)
                    MemStream.Close()
                    ' Layout speichern
                    cmd.CommandText = "INSERT INTO tbl_sys_user_settings_masks (IDUser, IDMandant, Form, Object, Value, Description) VALUES (@IDUser, @IDMandant, @Form, @Object, @Value, @Layout)"
                    cmd.Parameters.Add("@Layout", SqlDbType.Xml).Value = Description
                    cmd.ExecuteNonQuery()
                End If
                ' Parameters are cleared inside the Using so the shared cmd carries nothing into
                ' the next call; on an exception this is skipped and the next method's own Clear
                ' takes care of it.
                cmd.Parameters.Clear()
            End Using
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Load letztes Layout eines ComboGrids.
    ''' </summary>
    ''' <param name="_Connection">Connection</param>
    ''' <param name="_Form">Formname</param>
    ''' <param name="_Comboname">Comboname</param>
    ''' <param name="_Value">Views-Nummer</param>
    ''' <param name="_ID_User">Nutzer-Unique (ID)</param>
    ''' <param name="_ID_Mandant">Mandanten-Unique (ID)</param>
    ''' <returns>structure - status, fehler wert</returns>
    Public Shared Function gpf_UltraCombo_Laden _
    ( _
        ByVal _Connection As SqlClient.SqlConnection, _
        ByVal _Form As String, _
        ByVal _Comboname As Infragistics.Win.UltraWinGrid.UltraCombo, _
        ByVal _Value As Integer, _
        ByVal _ID_User As Guid, _
        ByVal _ID_Mandant As Guid _
    ) _
    As Cls_infragistics.pst_IGT
        ' Loads a stored layout into an UltraCombo's DisplayLayout with the same count-then-read
        ' rules as the grid loader. The Object key is always the combo's Name, and the fallback
        ' looks for rows with IDUser IS NULL, unlike the grid loader's Guid overload; no Contains
        ' filter is applied afterwards.
        gpf_UltraCombo_Laden.status = True
        gpf_UltraCombo_Laden.fehler = False
        gpf_UltraCombo_Laden.wert = Nothing
        Try
            Dim i As Integer = 0
            ' Übergabeparameter
            conn = _Connection
            cmd.Connection = conn
            ' Datenbank öffnen
            If conn.State <> Data.ConnectionState.Open Then conn.Open()
            ' Layout aus der Datenbank laden
            cmd.Parameters.Clear()
            cmd.CommandText = "SELECT Count(*) AS Number FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser = @IDUser AND IDMandant = @IDMandant"
            cmd.Parameters.Add("@Form", SqlDbType.NVarChar).Value = _Form
            'informationen zur id des controls wird übergeben, auf die positionierung des controls selbst kommt es hier nicht an
            cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = _Comboname.Name.ToString
            cmd.Parameters.Add("@Value", SqlDbType.Int).Value = _Value
            cmd.Parameters.Add("@IDUser", SqlDbType.UniqueIdentifier).Value = _ID_User
            cmd.Parameters.Add("@IDMandant", SqlDbType.UniqueIdentifier).Value = _ID_Mandant
            i = CInt(cmd.ExecuteScalar)
            ' Prüfen auf Gefunden
            If i = 1 Then
                ' Layout ist vorhanden
                cmd.CommandText = "SELECT Description FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser = @IDUser AND IDMandant = @IDMandant"
                ' Text is turned back into UTF-8 bytes and loaded as XML into the combo's
                ' DisplayLayout, the reverse of gpf_UltraCombo_Speichern.
                Dim ByteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(CType(cmd.ExecuteScalar, String))
                Dim MemStream As New System.IO.MemoryStream(ByteArray, 0, ByteArray.Length)
                _Comboname.DisplayLayout.LoadFromXml(MemStream, Infragistics.Win.UltraWinGrid.PropertyCategories.All)
            Else
                If i = 0 Then
                    'Datensatz aus der Datenbank laden, wenn keine User-einstellung vorhanden ist
                    cmd.CommandText = "SELECT Count(*) AS Number FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser IS NULL AND IDMandant = @IDMandant"
                    i = 0
                    i = CInt(cmd.ExecuteScalar)
                    If i = 1 Then
                        cmd.CommandText = "SELECT Description FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser IS NULL AND IDMandant = @IDMandant"
                        Dim ByteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(CType(cmd.ExecuteScalar, String))
                        Dim MemStream As New System.IO.MemoryStream(ByteArray, 0, ByteArray.Length)
                        _Comboname.DisplayLayout.LoadFromXml(MemStream, Infragistics.Win.UltraWinGrid.PropertyCategories.All)
                    End If
                End If
            End If
            cmd.Parameters.Clear()
            gpf_UltraCombo_Laden.status = True
        Catch ex As Exception
            gpf_UltraCombo_Laden.status = False
            gpf_UltraCombo_Laden.fehler = True
            gpf_UltraCombo_Laden.wert = ex.Message
        Finally
            ' Datenbank schliessen
            If conn.State <> 0 Then conn.Close()
        End Try
    End Function
    ''' <summary>
    ''' Integer overload: identical, with ids typed as SqlDbType.Int.
    ''' </summary>
    Public Shared Function gpf_UltraCombo_Laden _
    ( _
        ByVal _Connection As SqlClient.SqlConnection, _
        ByVal _Form As String, _
        ByVal _Comboname As Infragistics.Win.UltraWinGrid.UltraCombo, _
        ByVal _Value As Integer, _
        ByVal _ID_User As Integer, _
        ByVal _ID_Mandant As Integer _
    ) _
    As Cls_infragistics.pst_IGT
        gpf_UltraCombo_Laden.status = True
        gpf_UltraCombo_Laden.fehler = False
        gpf_UltraCombo_Laden.wert = Nothing
        Try
            Dim i As Integer = 0
            ' Übergabeparameter
            conn = _Connection
            cmd.Connection = conn
            ' Datenbank öffnen
            If conn.State <> Data.ConnectionState.Open Then conn.Open()
            ' Layout aus der Datenbank laden
            cmd.Parameters.Clear()
            cmd.CommandText = "SELECT Count(*) AS Number FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser = @IDUser AND IDMandant = @IDMandant"
            cmd.Parameters.Add("@Form", SqlDbType.NVarChar).Value = _Form
            'informationen zur id des controls wird übergeben, auf die positionierung des controls selbst kommt es hier nicht an
            cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = _Comboname.Name.ToString
            cmd.Parameters.Add("@Value", SqlDbType.Int).Value = _Value
            cmd.Parameters.Add("@IDUser", SqlDbType.Int).Value = _ID_User
            cmd.Parameters.Add("@IDMandant", SqlDbType.Int).Value = _ID_Mandant
            i = CInt(cmd.ExecuteScalar)
            ' Prüfen auf Gefunden
            If i = 1 Then
                ' Layout ist vorhanden
                cmd.CommandText = "SELECT Description FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser = @IDUser AND IDMandant = @IDMandant"
                Dim ByteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(CType(cmd.ExecuteScalar, String))
                Dim MemStream As New System.IO.MemoryStream(ByteArray, 0, ByteArray.Length)
                _Comboname.DisplayLayout.LoadFromXml(MemStream, Infragistics.Win.UltraWinGrid.PropertyCategories.All)
            Else
                If i = 0 Then
                    'Datensatz aus der Datenbank laden, wenn keine User-einstellung vorhanden ist
                    cmd.CommandText = "SELECT Count(*) AS Number FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser IS NULL AND IDMandant = @IDMandant"
                    i = 0
                    i = CInt(cmd.ExecuteScalar)
                    If i = 1 Then
                        cmd.CommandText = "SELECT Description FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND Value = @Value AND IDUser IS NULL AND IDMandant = @IDMandant"
                        Dim ByteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(CType(cmd.ExecuteScalar, String))
                        Dim MemStream As New System.IO.MemoryStream(ByteArray, 0, ByteArray.Length)
                        _Comboname.DisplayLayout.LoadFromXml(MemStream, Infragistics.Win.UltraWinGrid.PropertyCategories.All)
                    End If
                End If
            End If
            cmd.Parameters.Clear()
            gpf_UltraCombo_Laden.status = True
        Catch ex As Exception
            gpf_UltraCombo_Laden.status = False
            gpf_UltraCombo_Laden.fehler = True
            gpf_UltraCombo_Laden.wert = ex.Message
        Finally
            ' Datenbank schliessen
            If conn.State <> 0 Then conn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Deletes the combo's row for the key and, when _SaveGrid is True, inserts its serialized
    ''' layout; with _Filter False the combo's band 0 filters are cleared on the live control first.
    ''' </summary>
    Public Shared Function gpf_UltraCombo_Speichern _
    ( _
        ByVal _Connection As SqlClient.SqlConnection, _
        ByVal _Form As String, _
        ByVal _Comboname As Infragistics.Win.UltraWinGrid.UltraCombo, _
        ByVal _Value As Integer, _
        ByVal _Filter As Boolean, _
        ByVal _SaveGrid As Boolean, _
        ByVal _ID_User As Guid, _
        ByVal _ID_Mandant As Guid _
    ) _
    As Cls_infragistics.pst_IGT
        gpf_UltraCombo_Speichern.status = True
        gpf_UltraCombo_Speichern.fehler = False
        gpf_UltraCombo_Speichern.wert = Nothing
        Try
            ' Übergabeparameter
            conn = _Connection
            cmd.Connection = conn
            ' Datenbank öffnen
            If conn.State <> Data.ConnectionState.Open Then conn.Open()
            ' Datensatz löschen / updaten
            cmd.Parameters.Clear()
            cmd.CommandText = "DELETE FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND IDUser = @IDUser AND IDMandant = @IDMandant AND Value = @Value"
            cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = _Comboname.Name.ToString
            cmd.Parameters.Add("@Form", SqlDbType.NVarChar).Value = _Form
            cmd.Parameters.Add("@Value", SqlDbType.Int).Value = _Value
            cmd.Parameters.Add("@IDUser", SqlDbType.UniqueIdentifier).Value = _ID_User
            cmd.Parameters.Add("@IDMandant", SqlDbType.UniqueIdentifier).Value = _ID_Mandant
            cmd.ExecuteNonQuery()
            If _SaveGrid Then
                ' Wenn nicht gefiltert werden soll, dann Filter löschen
                If _Filter = False Then _Comboname.DisplayLayout.Bands(0).ColumnFilters.ClearAllFilters()
                ' Layout in XML umwandeln
                Dim MemStream As New System.IO.MemoryStream
                'alles als xml wegspeichern
                _Comboname.DisplayLayout.SaveAsXml(MemStream, Infragistics.Win.UltraWinGrid.PropertyCategories.All)
                Dim Description As String = System.Text.Encoding.UTF8.GetString(MemStream.ToArray)
                MemStream.Close()
                ' Layout speichern
                cmd.CommandText = "INSERT INTO tbl_sys_user_settings_masks (IDUser, IDMandant, Form, Object, Value, Description) VALUES (@IDUser, @IDMandant, @Form, @Object, @Value, @Layout)"
                cmd.Parameters.Add("@Layout", SqlDbType.Xml).Value = Description
                cmd.ExecuteNonQuery()
            End If
            cmd.Parameters.Clear()
        Catch ex As Exception
            gpf_UltraCombo_Speichern.status = False
            gpf_UltraCombo_Speichern.fehler = True
            gpf_UltraCombo_Speichern.wert = ex.Message
        Finally
            ' Datenbank schliessen
            If conn.State <> 0 Then conn.Close()
        End Try
    End Function
    ''' <summary>
    ''' Integer overload of the combo save, with ids typed as SqlDbType.Int.
    ''' </summary>
    Public Shared Function gpf_UltraCombo_Speichern _
    ( _
        ByVal _Connection As SqlClient.SqlConnection, _
        ByVal _Form As String, _
        ByVal _Comboname As Infragistics.Win.UltraWinGrid.UltraCombo, _
        ByVal _Value As Integer, _
        ByVal _Filter As Boolean, _
        ByVal _SaveGrid As Boolean, _
        ByVal _ID_User As Integer, _
        ByVal _ID_Mandant As Integer _
    ) _
    As Cls_infragistics.pst_IGT
        gpf_UltraCombo_Speichern.status = True
        gpf_UltraCombo_Speichern.fehler = False
        gpf_UltraCombo_Speichern.wert = Nothing
        Try
            ' Übergabeparameter
            conn = _Connection
            cmd.Connection = conn
            ' Datenbank öffnen
            If conn.State <> Data.ConnectionState.Open Then conn.Open()
            ' Datensatz löschen / updaten
            cmd.Parameters.Clear()
            cmd.CommandText = "DELETE FROM tbl_sys_user_settings_masks WHERE Form = @Form AND Object = @Object AND IDUser = @IDUser AND IDMandant = @IDMandant AND Value = @Value"
            cmd.Parameters.Add("@Object", SqlDbType.NVarChar).Value = _Comboname.Name.ToString
            cmd.Parameters.Add("@Form", SqlDbType.NVarChar).Value = _Form
            cmd.Parameters.Add("@Value", SqlDbType.Int).Value = _Value
            cmd.Parameters.Add("@IDUser", SqlDbType.Int).Value = _ID_User
            cmd.Parameters.Add("@IDMandant", SqlDbType.Int).Value = _ID_Mandant
            cmd.ExecuteNonQuery()
            If _SaveGrid Then
                ' Wenn nicht gefiltert werden soll, dann Filter löschen
                If _Filter = False Then _Comboname.DisplayLayout.Bands(0).ColumnFilters.ClearAllFilters()
                ' Layout in XML umwandeln
                Dim MemStream As New System.IO.MemoryStream
                'alles als xml wegspeichern
                _Comboname.DisplayLayout.SaveAsXml(MemStream, Infragistics.Win.UltraWinGrid.PropertyCategories.All)
                Dim Description As String = System.Text.Encoding.UTF8.GetString(MemStream.ToArray)
                MemStream.Close()
                ' Layout speichern
                cmd.CommandText = "INSERT INTO tbl_sys_user_settings_masks (IDUser, IDMandant, Form, Object, Value, Description) VALUES (@IDUser, @IDMandant, @Form, @Object, @Value, @Layout)"
                cmd.Parameters.Add("@Layout", SqlDbType.Xml).Value = Description
                cmd.ExecuteNonQuery()
            End If
            cmd.Parameters.Clear()
        Catch ex As Exception
            gpf_UltraCombo_Speichern.status = False
            gpf_UltraCombo_Speichern.fehler = True
            gpf_UltraCombo_Speichern.wert = ex.Message
        Finally
            ' Datenbank schliessen
            If conn.State <> 0 Then conn.Close()
        End Try
    End Function
    ''' <summary>
    ''' Alle "ID-Spalten" ausblenden.
    ''' </summary>
    ''' <param name="Combo">Combogrid</param>
    ''' <returns>structure - status, fehler wert</returns>
    Public Shared Function gpf_UltraCombo_ID_ausblenden(ByVal Combo As Infragistics.Win.UltraWinGrid.UltraCombo) As Cls_infragistics.pst_IGT
        ' Returns status True whatever happens, because On Error Resume Next follows the success
        ' initialisation and no path sets a failure. Captions are compared as written, without
        ' ToUpper: ID, XID, ID_ and XID_ hide a column, while id or Guid do not.
        gpf_UltraCombo_ID_ausblenden.status = True
        gpf_UltraCombo_ID_ausblenden.fehler = False
        gpf_UltraCombo_ID_ausblenden.wert = Nothing
        On Error Resume Next
        Dim g As Infragistics.Win.UltraWinGrid.UltraCombo = Combo
        For Each C As Infragistics.Win.UltraWinGrid.UltraGridColumn In Combo.DisplayLayout.Bands(0).Columns
            If C.Header.Caption = "ID" Or C.Header.Caption = "XID" Or Left(C.Header.Caption, 3) = "ID_" Or Left(C.Header.Caption, 4) = "XID_" Then
                C.Hidden = True
                C.ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True
            End If
        Next C
        g = Nothing
    End Function
    ''' <summary>
    ''' Adds twelve items whose data values are 1 to 12 with German month names as display text, and
    ''' sets MaxDropDownItems to 12 so all months fit in the open list. Items are appended without
    ''' clearing, so a second call lists every month twice. Errors are swallowed.
    ''' </summary>
    Public Shared Sub puss_uce_fill_month(ByRef _uce As Infragistics.Win.UltraWinEditors.UltraComboEditor)
        Try
            'werte lesen
            With _uce.Items
                .Add(1, "Januar")
                .Add(2, "Februar")
                .Add(3, "März")
                .Add(4, "April")
                .Add(5, "Mai")
                .Add(6, "Juni")
                .Add(7, "Juli")
                .Add(8, "August")
                .Add(9, "September")
                .Add(10, "Oktober")
                .Add(11, "November")
                .Add(12, "Dezember")
            End With
            'max dropdown einträge erweitern
            _uce.MaxDropDownItems = 12
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' _selected_month is an Integer, and Nothing for Integer is 0, so 0 means no selection; 3
    ''' selects the item with value 3, März.
    ''' </summary>
    Public Shared Sub puss_uce_fill_month(ByRef _uce As Infragistics.Win.UltraWinEditors.UltraComboEditor, ByVal _selected_month As Integer)
        Try
            'werte lesen
            With _uce.Items
                .Add(1, "Januar")
                .Add(2, "Februar")
                .Add(3, "März")
                .Add(4, "April")
                .Add(5, "Mai")
                .Add(6, "Juni")
                .Add(7, "Juli")
                .Add(8, "August")
                .Add(9, "September")
                .Add(10, "Oktober")
                .Add(11, "November")
                .Add(12, "Dezember")
            End With
            'max dropdown einträge erweitern
            _uce.MaxDropDownItems = 12
            'wert selektieren
            If Not _selected_month = Nothing Then
                _uce.Value = _selected_month
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' A Date argument equal to Nothing, the minimum Date value, selects nothing; otherwise Month
    ''' extracts the month, so any date in March gives 3.
    ''' </summary>
    Public Shared Sub puss_uce_fill_month(ByRef _uce As Infragistics.Win.UltraWinEditors.UltraComboEditor, ByVal _selected_month As Date)
        Try
            'werte lesen
            With _uce.Items
                .Add(1, "Januar")
                .Add(2, "Februar")
                .Add(3, "März")
                .Add(4, "April")
                .Add(5, "Mai")
                .Add(6, "Juni")
                .Add(7, "Juli")
                .Add(8, "August")
                .Add(9, "September")
                .Add(10, "Oktober")
                .Add(11, "November")
                .Add(12, "Dezember")
            End With
            'max dropdown einträge erweitern
            _uce.MaxDropDownItems = 12
            'wert selektieren
            If Not _selected_month = Nothing Then
                _uce.Value = Month(_selected_month)
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Fills each editor in the list through the Integer overload; the Optional default Nothing is
    ''' 0, so without a month nothing is selected.
    ''' </summary>
    Public Shared Sub puss_uce_fill_month(ByRef _lst_uce As List(Of Infragistics.Win.UltraWinEditors.UltraComboEditor), Optional ByVal _selected_month As Integer = Nothing)
        Try
            'werte lesen
            For Each _uce As Infragistics.Win.UltraWinEditors.UltraComboEditor In _lst_uce
                puss_uce_fill_month(_uce, _selected_month)
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Calls the four-argument overload for each editor; with an Integer _selected_year it binds to
    ''' the Integer overload, where Nothing, that is 0, again means no selection. The ByRef list is
    ''' only enumerated.
    ''' </summary>
    Public Shared Sub puss_uce_fill_year(ByRef _lst_uce As List(Of Infragistics.Win.UltraWinEditors.UltraComboEditor), Optional ByVal _years_before As Integer = 5, Optional ByVal _years_after As Integer = 5, Optional ByVal _selected_year As Integer = Nothing)
        Try
            'werte lesen
            For Each _uce As Infragistics.Win.UltraWinEditors.UltraComboEditor In _lst_uce
                puss_uce_fill_year(_uce, _selected_year, _years_before, _years_after)
            Next
        Catch ex As Exception

        End Try
    End Sub
    Public Shared Sub puss_uce_fill_year(ByRef _uce As Infragistics.Win.UltraWinEditors.UltraComboEditor, Optional ByVal _years_before As Integer = 5, Optional ByVal _years_after As Integer = 5)
        Try
            ' The range is inclusive around the current year: with the defaults 5 and 5 there are
            ' 11 entries, from five years back to five years ahead. If _start exceeds _ende, for
            ' example with large negative counts, the loop adds nothing.
            Dim _start As Integer = DateAndTime.Year(Now) - _years_before
            Dim _ende As Integer = DateAndTime.Year(Now) + _years_after
            'werte lesen
            For i As Integer = _start To _ende
                ' Each item's value is the year number; items are appended without clearing
                ' existing ones.
                _uce.Items.Add(i)
            Next

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Integer overload with selection: same range, then the year is selected when _selected_year
    ''' is not 0, which is what Integer Nothing equals.
    ''' </summary>
    Public Shared Sub puss_uce_fill_year(ByRef _uce As Infragistics.Win.UltraWinEditors.UltraComboEditor, Optional ByVal _selected_year As Integer = Nothing, Optional ByVal _years_before As Integer = 5, Optional ByVal _years_after As Integer = 5)
        Try
            Dim _start As Integer = DateAndTime.Year(Now) - _years_before
            Dim _ende As Integer = DateAndTime.Year(Now) + _years_after
            'werte lesen
            For i As Integer = _start To _ende
                _uce.Items.Add(i)
            Next
            'wert selektieren
            If Not _selected_year = Nothing Then
                _uce.Value = _selected_year
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Date overload: Nothing for a Date is its minimum value and means no selection; otherwise
    ''' Year extracts the year to select.
    ''' </summary>
    Public Shared Sub puss_uce_fill_year(ByRef _uce As Infragistics.Win.UltraWinEditors.UltraComboEditor, Optional ByVal _selected_year As Date = Nothing, Optional ByVal _years_before As Integer = 5, Optional ByVal _years_after As Integer = 5)
        Try
            Dim _start As Integer = DateAndTime.Year(Now) - _years_before
            Dim _ende As Integer = DateAndTime.Year(Now) + _years_after
            'werte lesen
            For i As Integer = _start To _ende
                _uce.Items.Add(i)
            Next
            'wert selektieren
            If Not _selected_year = Nothing Then
                _uce.Value = Year(_selected_year)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Holds a single grid reference through a plain property, with no other behaviour.
    ''' </summary>
    Public Class cls_loaded_ultragrids
        Private _loaded_ultragrid As Infragistics.Win.UltraWinGrid.UltraGrid
        Public Property loaded_ultragrid() As Infragistics.Win.UltraWinGrid.UltraGrid
            Get
                Return _loaded_ultragrid
            End Get
            Set(ByVal value As Infragistics.Win.UltraWinGrid.UltraGrid)
                _loaded_ultragrid = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Wraps one UltraGrid with a view number and a loaded flag. pus_format is the entry point: it
    ''' applies the client's preset, the house style with options, caption-based hiding on band 0
    ''' and the grid message texts, in that order.
    ''' </summary>
    Public Class cls_ultrawingrid
        'private variables
        Private _grid As Infragistics.Win.UltraWinGrid.UltraGrid
        Private _view As Integer
        Private _loaded As Boolean

        'properties
        Public Property grid() As Infragistics.Win.UltraWinGrid.UltraGrid
            Get
                Return _grid
            End Get
            Set(ByVal value As Infragistics.Win.UltraWinGrid.UltraGrid)
                _grid = value
            End Set
        End Property
        Public Property view() As Integer
            Get
                Return _view
            End Get
            Set(ByVal value As Integer)
                _view = value
            End Set
        End Property
        Public Property loaded() As Boolean
            Get
                Return _loaded
            End Get
            Set(ByVal value As Boolean)
                _loaded = value
            End Set
        End Property

        'procedures
        Public Sub pus_format(Optional ByVal _lst_format_options As Dictionary(Of String, Object) = Nothing)
            Try
                Dim i As Integer
                If Not Me.loaded Then
                    i = 1
                End If
                With Me
                    ' grid and system_config.pcls_client with style_path and style_name must be
                    ' set; unlike gpf_UltraGrid_Format there is no fallback preset file, so a
                    ' missing value raises an exception that is rethrown below. The preset goes
                    ' first so prs_Format's settings override it.
                    .grid.ApplyPresetFromXml(IO.Path.Combine(system_config.pcls_client.style_path, system_config.pcls_client.style_name), True)
                    .prs_Format(_lst_format_options)
                    For Each C As Infragistics.Win.UltraWinGrid.UltraGridColumn In .grid.DisplayLayout.Bands(0).Columns
                        ' Same caption rule as puss_ultragrid_field_hide with its defaults, but X_
                        ' columns are hidden unconditionally here and exclusion from the column
                        ' chooser is not optional.
                        If C.Header.Caption.ToUpper = "ID" Or
                        Left(C.Header.Caption, 2).ToUpper = "ID" Or
                        Left(C.Header.Caption, 3).ToUpper = "ID_" Or
                        C.Header.Caption.ToUpper = "GUID" Or
                        Left(C.Header.Caption, 5).ToUpper = "GUID_" Or
                        C.Header.Caption.ToUpper = "XID" Or
                        Left(C.Header.Caption, 3).ToUpper = "XID" Or
                        Left(C.Header.Caption, 4).ToUpper = "XID_" Or
                        C.Header.Caption.ToUpper = "XGUID" Or
                        Left(C.Header.Caption, 6).ToUpper = "XGUID_" Or
                        Left(C.Header.Caption, 4).ToUpper = "CLS_" Or
                        Left(C.Header.Caption, 4).ToUpper = "RTF_" Or
                        Left(C.Header.Caption, 8).ToUpper = "PASSWORD" Or
                        Left(C.Header.Caption, 2).ToUpper = "X_" Then
                            C.Hidden = True
                            C.ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True
                        End If
                    Next
                    ' Message texts are written last; prs_messages catches all of its own errors,
                    ' so a language problem cannot make pus_format fail.
                    .prs_messages()
                End With
            Catch ex As Exception
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Starts from the same Override values that gpf_UltraGrid_Format sets with _Schreiben
        ''' False and its other defaults, then applies deviations from the dictionary. Only four
        ''' keys act: edit True enables editing and add-new, and filter, group or sum False switch
        ''' those features off; any other key, or a value that is not a deviation, is ignored.
        ''' Example: edit True with sum False gives an editable grid without summaries.
        ''' </summary>
        Private Sub prs_Format(ByVal _lst_format_options As Dictionary(Of String, Object))
            Try
                With grid.DisplayLayout
                    With .Override
                        .CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
                        .AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                        .AllowDelete = Infragistics.Win.DefaultableBoolean.False
                        .FilterRowAppearance.BackColor = Color.LightSteelBlue
                        .FilterRowPrompt = ""
                        .FilterRowSpacingAfter = 10
                        .FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
                        .AllowRowSummaries = Infragistics.Win.UltraWinGrid.AllowRowSummaries.True
                        .SummaryDisplayArea = Infragistics.Win.UltraWinGrid.SummaryDisplayAreas.BottomFixed
                        .RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.ColumnChooserButton
                        .RowSelectors = Infragistics.Win.DefaultableBoolean.True
                        .HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
                    End With
                    .ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy
                End With
                'options
                If Not _lst_format_options Is Nothing Then
                    For Each opt As KeyValuePair(Of String, Object) In _lst_format_options
                        ' CType to Boolean throws for a value that cannot convert; the Catch below
                        ' then swallows it and the remaining options are skipped.
                        If opt.Key = "edit" AndAlso CType(opt.Value, Boolean) = True Then
                            With grid.DisplayLayout.Override
                                .CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
                                .AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes
                            End With
                        ElseIf opt.Key = "filter" AndAlso CType(opt.Value, Boolean) = False Then
                            With grid.DisplayLayout.Override
                                .FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.Default
                            End With
                        ElseIf opt.Key = "group" AndAlso CType(opt.Value, Boolean) = False Then
                            With grid.DisplayLayout
                                .ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Horizontal
                            End With
                        ElseIf opt.Key = "sum" AndAlso CType(opt.Value, Boolean) = False Then
                            With grid.DisplayLayout.Override
                                .AllowRowSummaries = Infragistics.Win.UltraWinGrid.AllowRowSummaries.False
                                .SummaryDisplayArea = Infragistics.Win.UltraWinGrid.SummaryDisplayAreas.None
                            End With
                        End If
                    Next
                End If
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Loads language rows for the client's language through pus_fill_list into cls_language
        ''' objects and writes each into the global grid resource customizer; this uses
        ''' pcls_client.language, while SearchGrid's caption step uses pcls_credentials.language.
        ''' All errors are swallowed, with a per-row Try so one bad row does not stop the rest.
        ''' </summary>
        Private Sub prs_messages()
            Try
                Dim rc As Infragistics.Shared.ResourceCustomizer = Infragistics.Win.UltraWinGrid.Resources.Customizer
                Dim lst_languages As New List(Of cls_language)
                Dim lst_item_value As New List(Of database.cls_item_value)
                lst_item_value.Add(New database.cls_item_value With {.item = "Language", .value = system_config.pcls_client.language})
                ' The table name and a single Language filter pair are handed to pus_fill_list,
                ' which fills lst_languages; entries are then applied in list order.
                variables.cls_database_global.pus_fill_list(Of cls_language)(lst_languages, "tbl_sys_user_settings_language", Nothing, lst_item_value, Nothing, Nothing, True)
                For Each lang As cls_language In lst_languages
                    Try
                        rc.SetCustomizedString(lang.Field, lang.Description)
                    Catch ex As Exception
                        'wenn gleiche message schon vorhanden ist geht die sache schief
                    End Try
                Next
            Catch ex As Exception

            End Try
        End Sub
    End Class
    ''' <summary>
    ''' Its Field and Description properties carry the same names as the columns
    ''' gpf_UltraGrid_Meldungen reads from tbl_sys_user_settings_language; prs_messages fills a list
    ''' of these from that table.
    ''' </summary>
    Public Class cls_language
        Private _field As String
        Private _description As String

        Public Property Field() As String
            Get
                Return _field
            End Get
            Set(ByVal value As String)
                _field = value
            End Set
        End Property
        Public Property Description() As String
            Get
                Return _description
            End Get
            Set(ByVal value As String)
                _description = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Returned by gpf_Object_Position_Size_Load for both kinds of Art: with Position it holds
    ''' coordinates, with Size the width in x and the height in y. As a structure it defaults to 0,
    ''' 0.
    ''' </summary>
    Public Structure Position
        Dim x As Integer
        Dim y As Integer
    End Structure
    ''' <summary>
    ''' Rückgabe status, fehler, wert.
    ''' </summary>
    Public Structure pst_IGT
        ''' <summary>
        ''' status True with fehler False means success; on failure the pst_IGT functions set status
        ''' False, fehler True and put the exception message in wert, which otherwise stays Nothing.
        ''' </summary>
        Dim status As Boolean
        Dim fehler As Boolean
        Dim wert As Object
    End Structure
End Class
