' Plain stand-in for the Infragistics WinForms controls (a commercial suite that can't be had),
' written from the program's calls: the Excel exporter. Export writes the grid's visible columns
' (captions) and its lines as shown (rows, group-by rows, summaries) to the named file as an
' Excel 2003 XML spreadsheet (SpreadsheetML), which Excel and LibreOffice open.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Xml

Namespace Infragistics.Win.UltraWinGrid.ExcelExport

    Public Class UltraGridExcelExporter
        Inherits Component
        Private Const ss As String = "urn:schemas-microsoft-com:office:spreadsheet"

        Public Sub New(ByVal container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        ''' <summary>Writes one worksheet: a bold caption row, then a row per line; numbers in numeric columns as numbers.</summary>
        Public Sub Export(ByVal grid As UltraGrid, ByVal fileName As String)
            Dim sheet As New GridSheet(grid, grid.DisplayLayout)
            Using w As XmlWriter = XmlWriter.Create(fileName, New XmlWriterSettings With {.Indent = True})
                w.WriteProcessingInstruction("mso-application", "progid=""Excel.Sheet""")
                w.WriteStartElement("", "Workbook", ss)
                w.WriteAttributeString("xmlns", "ss", Nothing, ss)
                w.WriteStartElement("", "Styles", ss)
                w.WriteStartElement("", "Style", ss)
                w.WriteAttributeString("ss", "ID", ss, "b")
                w.WriteStartElement("", "Font", ss)
                w.WriteAttributeString("ss", "Bold", ss, "1")
                w.WriteEndElement()
                w.WriteEndElement()
                w.WriteEndElement()
                w.WriteStartElement("", "Worksheet", ss)
                w.WriteAttributeString("ss", "Name", ss, "Sheet1")
                w.WriteStartElement("", "Table", ss)
                WriteRow(w, sheet, sheet.Captions, True, False)
                For i As Integer = 0 To sheet.Texts.Count - 1
                    WriteRow(w, sheet, sheet.Texts(i), sheet.Kinds(i) <> GridLineKind.Data, sheet.Kinds(i) = GridLineKind.Data)
                Next
                w.WriteEndDocument()
            End Using
        End Sub

        Private Sub WriteRow(ByVal w As XmlWriter, ByVal sheet As GridSheet, ByVal texts As String(), ByVal bold As Boolean, ByVal numbers As Boolean)
            w.WriteStartElement("", "Row", ss)
            For c As Integer = 0 To texts.Length - 1
                w.WriteStartElement("", "Cell", ss)
                If bold Then w.WriteAttributeString("ss", "StyleID", ss, "b")
                w.WriteStartElement("", "Data", ss)
                Dim d As Double
                If numbers AndAlso sheet.Numeric(c) AndAlso Double.TryParse(texts(c), NumberStyles.Any, CultureInfo.CurrentCulture, d) Then
                    w.WriteAttributeString("ss", "Type", ss, "Number")
                    w.WriteString(d.ToString("R", CultureInfo.InvariantCulture))
                Else
                    w.WriteAttributeString("ss", "Type", ss, "String")
                    w.WriteString(texts(c))
                End If
                w.WriteEndElement()
                w.WriteEndElement()
            Next
            w.WriteEndElement()
        End Sub
    End Class

End Namespace
