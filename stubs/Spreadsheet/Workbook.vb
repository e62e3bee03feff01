' Stand-in for the Independentsoft spreadsheet library (Independentsoft.Office.Spreadsheet), outside
' code that can't be had. It reads the sheets of an .xlsx file (Office Open XML: a zip of XML parts)
' into rows and cells; row and cell lists are indexed from 0 and hold Nothing where the sheet has
' no row or cell. Only the members the tray program calls are here.
Imports System.IO.Compression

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
        Private Shared ReadOnly ns As XNamespace = "http://schemas.openxmlformats.org/spreadsheetml/2006/main"
        Private Shared ReadOnly nsr As XNamespace = "http://schemas.openxmlformats.org/officeDocument/2006/relationships"
        Public ReadOnly Property Sheets As New List(Of Worksheet)

        Public Sub Open(ByVal path As String)
            Sheets.Clear()
            Using zip As ZipArchive = ZipFile.OpenRead(path)
                Dim part = Function(name As String) If(zip.GetEntry(name) Is Nothing, Nothing, XDocument.Load(zip.GetEntry(name).Open()))
                Dim strings As New List(Of String)
                Dim sst = part("xl/sharedStrings.xml")
                If sst IsNot Nothing Then strings = sst.Root.Elements(ns + "si").Select(Function(si) String.Concat(si.Descendants(ns + "t").Select(Function(t) t.Value))).ToList()
                Dim rels = part("xl/_rels/workbook.xml.rels").Root.Elements().ToDictionary(Function(r) r.Attribute("Id").Value, Function(r) r.Attribute("Target").Value.TrimStart("/"c).Replace("xl/", ""))
                For Each sheet In part("xl/workbook.xml").Root.Element(ns + "sheets").Elements(ns + "sheet")
                    Dim ws As New Worksheet
                    For Each r In part("xl/" & rels(sheet.Attribute(nsr + "id").Value)).Descendants(ns + "row")
                        Dim row As New Row
                        For Each c In r.Elements(ns + "c")
                            Dim col As Integer = 0
                            For Each ch As Char In c.Attribute("r").Value.TakeWhile(Function(x) Char.IsLetter(x))
                                col = col * 26 + (AscW(Char.ToUpper(ch)) - 64)
                            Next
                            Dim v As String = If(c.Element(ns + "v")?.Value, String.Concat(c.Descendants(ns + "t").Select(Function(t) t.Value)))
                            If c.Attribute("t")?.Value = "s" Then v = strings(CInt(v))
                            While row.Cells.Count < col : row.Cells.Add(Nothing) : End While
                            row.Cells(col - 1) = New Cell With {.Value = v}
                        Next
                        Dim index As Integer = CInt(r.Attribute("r").Value) - 1
                        While ws.Rows.Count <= index : ws.Rows.Add(Nothing) : End While
                        ws.Rows(index) = row
                    Next
                    Sheets.Add(ws)
                Next
            End Using
        End Sub
    End Class
End Namespace
