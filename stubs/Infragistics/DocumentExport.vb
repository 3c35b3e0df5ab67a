' Plain stand-in for the Infragistics WinForms controls (a commercial suite that can't be had),
' written from the program's calls: the document (PDF) exporter and the report it fills. The
' exporter adds the grid's visible columns (captions) and its lines as shown to a report as a
' section; Publish writes the sections as PDF pages through PDFsharp (NuGet).
Imports System.ComponentModel
Imports Infragistics.Win.UltraWinGrid
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

Namespace Infragistics.Win.UltraWinGrid.DocumentExport

    Public Enum GridExportFileFormat
        PDF = 0
    End Enum

    Public Class UltraGridDocumentExporter
        Inherits Component

        Public Sub New(ByVal container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Sub Export(ByVal grid As UltraGrid, ByVal fileName As String, ByVal format As GridExportFileFormat)
            Dim report As New Infragistics.Documents.Report.Report()
            Export(grid, report)
            report.Publish(fileName, Infragistics.Documents.Report.FileFormat.PDF)
        End Sub

        ''' <summary>Adds the grid, as it is now, to the report as a section.</summary>
        Public Function Export(ByVal grid As UltraGrid, ByVal report As Infragistics.Documents.Report.Report) As Infragistics.Documents.Report.Section.ISection
            Dim section As New Infragistics.Documents.Report.Section.GridSection(New GridSheet(grid, grid.DisplayLayout))
            report.Sections.Add(section)
            Return section
        End Function
    End Class

End Namespace

Namespace Infragistics.Documents.Report

    Public Enum FileFormat
        PDF = 0
    End Enum

    Public Class Report
        Friend ReadOnly Sections As New List(Of Section.GridSection)

        Shared Sub New()
            ' Where the platform has no font (Linux), PDFsharp's own fallback font serves.
            PdfSharp.Fonts.GlobalFontSettings.FallbackFontResolver = New PdfSharp.Snippets.Font.FailsafeFontResolver()
        End Sub

        ''' <summary>Writes each section on A4 pages with half-inch margins, the captions on every page.</summary>
        Public Sub Publish(ByVal fileName As String, ByVal format As FileFormat)
            Using pdf As New PdfDocument()
                For Each section As Section.GridSection In Sections
                    Dim nextLine As Integer = 0
                    Do
                        Dim page As PdfPage = pdf.AddPage()
                        Using g As XGraphics = XGraphics.FromPdfPage(page)
                            nextLine = section.Sheet.DrawPage(New PdfSurface(g), New RectangleF(36, 36, CSng(page.Width.Point) - 72, CSng(page.Height.Point) - 72), nextLine)
                        End Using
                    Loop While nextLine < section.Sheet.Texts.Count
                Next
                pdf.Save(fileName)
            End Using
        End Sub

        Private Class PdfSurface
            Implements ISheetSurface
            Private ReadOnly m_Graphics As XGraphics

            Friend Sub New(ByVal g As XGraphics)
                m_Graphics = g
            End Sub

            Public Sub Text(ByVal text As String, ByVal box As RectangleF, ByVal size As Single, ByVal bold As Boolean, ByVal align As Infragistics.Win.HAlign, ByVal color As Color) Implements ISheetSurface.Text
                If text = "" Then Return
                Dim rect As New XRect(box.X, box.Y, box.Width, box.Height)
                Dim state As XGraphicsState = m_Graphics.Save()
                m_Graphics.IntersectClip(rect)
                m_Graphics.DrawString(text, New XFont("Arial", size, If(bold, XFontStyleEx.Bold, XFontStyleEx.Regular)), New XSolidBrush(XColor.FromArgb(color.ToArgb())), rect,
                    If(align = Infragistics.Win.HAlign.Right, XStringFormats.CenterRight, If(align = Infragistics.Win.HAlign.Center, XStringFormats.Center, XStringFormats.CenterLeft)))
                m_Graphics.Restore(state)
            End Sub

            Public Sub Rule(ByVal x1 As Single, ByVal y As Single, ByVal x2 As Single) Implements ISheetSurface.Rule
                m_Graphics.DrawLine(XPens.Black, x1, y, x2, y)
            End Sub
        End Class
    End Class

End Namespace

Namespace Infragistics.Documents.Report.Section

    Public Interface ISection
    End Interface

    ''' <summary>A grid as it was when exported.</summary>
    Friend Class GridSection
        Implements ISection
        Friend ReadOnly Sheet As GridSheet

        Friend Sub New(ByVal sheet As GridSheet)
            Me.Sheet = sheet
        End Sub
    End Class

End Namespace
