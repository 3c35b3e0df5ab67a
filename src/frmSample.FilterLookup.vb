' Drives the filter grid's lookup keys and exports the report grid. Pressing Enter on a filter row
' builds a SELECT from that row's metadata cells, shows it in frmLOV, and stores the ids and texts
' it returns in the row. Pressing Delete clears them. The form-level iRow, Sp and FilterQry carry
' values between these steps, and the export buttons each write grdReport to a fixed file.
Option Explicit On

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Documents.Excel
Imports Infragistics.Win.UltraWinGrid.ExcelExport
Imports Infragistics.Win.UltraWinGrid.DocumentExport

Partial Public Class frmSample
    Inherits System.Windows.Forms.Form

    Private Sub grdFilter_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdFilter.KeyDown
        Try
            Dim QryText As String = "" : Dim QrySelect As String = "" : Dim QryWhere As String = ""
            If e.KeyCode = Keys.Enter Then
                iRow = Me.grdFilter.DisplayLayout.ActiveRow
                Sp = Split(iRow.Cells("mrf_lov_fldName").Text, ",")
                ' Once the last row already has a selection, Enter moves focus on to the
                ' date-range box (if visible) or Apply instead of reopening the lookup.
                If e.KeyCode = Keys.Enter And iRow.Cells("SelectedTexts").Value <> "" And Me.grdFilter.Rows(iRow.Index).ListIndex = Me.grdFilter.Rows.Count - 1 Then
                    If grpDate.Visible = True Then
                        txtNumbDays.Focus()
                    Else
                        btnApply.Focus()
                    End If
                    Exit Sub
                End If
                ' The first comma-separated name in mrf_lov_fldName becomes the display column's
                ' alias, otherwise the field name itself is used; e.g. "Name,Code" gives "fld
                ' [Name]".
                If UBound(Sp) >= 1 Then
                    QrySelect = iRow.Cells("mrf_fldNames").Text + " [" + Sp(0) + "]"
                Else
                    QrySelect = iRow.Cells("mrf_fldNames").Text + " [" + iRow.Cells("mrf_fldNames").Text + "]"
                End If
                ' A key-field alias is taken from the second name only when there are at least
                ' three parts, so "Name,Code" still aliases the key by its own name while
                ' "Name,Code," gives [Code].
                If UBound(Sp) >= 2 Then
                    If iRow.Cells("mrf_keyField").Text <> "" Then
                        If Sp(1) <> "" Then
                            QrySelect = QrySelect + "," + iRow.Cells("mrf_keyField").Text + " [" + Sp(1) + "]"
                        Else
                            QrySelect = QrySelect + "," + iRow.Cells("mrf_keyField").Text + " [" + iRow.Cells("mrf_keyField").Text + "]"
                        End If
                    End If
                Else
                    If iRow.Cells("mrf_keyField").Text <> "" Then QrySelect = QrySelect + "," + iRow.Cells("mrf_keyField").Text + " [" + iRow.Cells("mrf_keyField").Text + "]"
                End If
                QrySelect = QrySelect + "  from " + iRow.Cells("mrf_tabName").Text + "  "
                ' mrf_wherekeyfield is appended as-is after the FROM clause, and FilterQry is
                ' reset so a cancelled lookup leaves it empty.
                QryText = "Select " + QrySelect + " " + iRow.Cells("mrf_wherekeyfield").Text : FilterQry = ""
                frmLOV.ShowLOV(QryText, iRow.Cells("mrf_tblName_desc").Text, iRow.Cells("mrf_type").Text) : FilterQry = frmLOV.LovFilter
                If FilterQry <> "" Then
                    ' The lookup result is "ids!#%&texts"; a result without the separator makes
                    ' Sp(1) throw, which the Catch reports in a message box.
                    Sp = Split(FilterQry, "!#%&")
                    iRow.Cells("SelectedTexts").Value = Sp(1)
                    iRow.Cells("SelectedIds").Value = Sp(0)
                    FilterQry = ""
                End If
                ' Leaving and re-entering edit mode makes the grid pick up the values just written
                ' to the row.
                Me.grdFilter.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode, False, False)
                Me.grdFilter.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.EnterEditMode, False, False)
                e.Handled = True
                Me.grdFilter.Rows(Me.grdFilter.DisplayLayout.ActiveRow.Index).Cells.Item("SelectedTexts").Activate()
            ElseIf e.KeyCode = Keys.Delete Then
                Me.grdFilter.DisplayLayout.ActiveRow.Cells.Item("SelectedTexts").Value = ""
                Me.grdFilter.DisplayLayout.ActiveRow.Cells.Item("SelectedIds").Value = ""
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub DrillDownQry()
        ' Any error, such as no active cell or a missing Tag, silently skips that statement.
        On Error Resume Next
        Dim rCnt As Integer = 0 : Dim i As Integer = 0
        Dim DynaQry As String = "" : Dim WhereQry As String = ""
        Dim iQry As String = ""
        ' Only columns whose cell appearance carries font data trigger a drill-down; the column
        ' Tag, header Tag, cell text and type name are passed on.
        If grdReport.ActiveCell.Column.CellAppearance.HasFontData Then
            Call ReportDrillDown(Me.grdReport.ActiveCell.Column.Tag.ToString, Me.grdReport.ActiveCell.Column.Header.Tag.ToString, _
                                       Me.grdReport.ActiveCell.Text, Me.grdReport.ActiveCell.Column.DataType.ToString)
        End If

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim report As New Infragistics.Documents.Report.Report()
        Dim myBand As Infragistics.Documents.Report.Section.ISection


        ' The grid is rendered into a Report section first, then the whole report is published as
        ' PDF.
        myBand = doc.Export(grdReport, report)


        report.Publish("D:\grid1.pdf", Infragistics.Documents.Report.FileFormat.PDF)

    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        doc.Export(grdReport, "D:\MyPdf.pdf", Infragistics.Win.UltraWinGrid.DocumentExport.GridExportFileFormat.PDF)
        MsgBox("Exported")
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Dim ext As String = "txt"
        ' The target format comes from converting the ext string rather than naming an enum
        ' member.
        doc.Export(grdReport, "D:\myhtml.htm", CType(ext, Infragistics.Win.UltraWinGrid.DocumentExport.GridExportFileFormat))
    End Sub
End Class
