' Stand-in for the Independentsoft spreadsheet library (Independentsoft.Office.Spreadsheet), outside
' code that can't be had. It hands the file on to ExcelDataReader (NuGet), which reads .xlsx and .xls,
' and gives its sheets as rows and cells; row and cell lists are indexed from 0 and hold Nothing where
' the sheet has no row or cell. Only the members the tray program calls are here.
Imports System.Globalization
Imports System.IO

Namespace Independentsoft.Office.Spreadsheet
    Public Class Cell
        Public Property Value As String
    End Class

    Public Class Row
        Public ReadOnly Property Cells As New List(Of Cell)
    End Class

    Public Class Worksheet
        Public ReadOnly Property Rows As New List(Of Row)
    End Class

    Public Class Workbook
        Public ReadOnly Property Sheets As New List(Of Worksheet)

        Public Sub Open(ByVal path As String)
            Sheets.Clear()
            Using stream = File.Open(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite),
                  reader = Global.ExcelDataReader.ExcelReaderFactory.CreateReader(stream)
                Do
                    Dim ws As New Worksheet
                    While reader.Read()
                        Dim row As New Row
                        For c = 0 To reader.FieldCount - 1
                            Dim v = reader.GetValue(c)
                            row.Cells.Add(If(v Is Nothing, Nothing, New Cell With {.Value = Convert.ToString(v, CultureInfo.InvariantCulture)}))
                        Next
                        ws.Rows.Add(If(row.Cells.All(Function(x) x Is Nothing), Nothing, row))
                    End While
                    Sheets.Add(ws)
                Loop While reader.NextResult()
            End Using
        End Sub
    End Class
End Namespace
