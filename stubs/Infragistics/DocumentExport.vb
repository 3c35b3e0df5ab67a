' Plain stand-in for the Infragistics WinForms controls (a commercial suite that can't be had),
' written from the program's calls: the document (PDF) exporter and the report it can fill.
' Compile surface only for now: nothing is written yet. What an exporter needs to read from the
' grid: grid.VisibleColumns(layout) and grid.GetLines(layout, True) with
' grid.CellTexts(line, columns) (UltraGrid.vb).
Imports System.ComponentModel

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
        End Sub

        Public Function Export(ByVal grid As UltraGrid, ByVal report As Infragistics.Documents.Report.Report) As Infragistics.Documents.Report.Section.ISection
            Return Nothing
        End Function
    End Class

End Namespace

Namespace Infragistics.Documents.Report

    Public Enum FileFormat
        PDF = 0
    End Enum

    Public Class Report
        Public Sub Publish(ByVal fileName As String, ByVal format As FileFormat)
        End Sub
    End Class

End Namespace

Namespace Infragistics.Documents.Report.Section

    Public Interface ISection
    End Interface

End Namespace
