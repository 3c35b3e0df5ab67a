' Plain stand-in for the Infragistics WinForms controls (a commercial suite that can't be had),
' written from the program's calls: the Excel exporter. Compile surface only for now: Export
' writes nothing yet. What an exporter needs to read from the grid: grid.VisibleColumns(layout)
' and grid.GetLines(layout, True) with grid.CellTexts(line, columns) (UltraGrid.vb).
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinGrid.ExcelExport

    Public Class UltraGridExcelExporter
        Inherits Component

        Public Sub New(ByVal container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Function Export(ByVal grid As UltraGrid, ByVal fileName As String) As Object
            Return Nothing
        End Function
    End Class

End Namespace
