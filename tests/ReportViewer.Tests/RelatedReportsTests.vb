Imports System.Reflection

''' <summary>
''' The report window's "Show Related Reports", "Add Authorize" and "User Notes": the related
''' reports list (open, link, unlink) and the note keeper (add, edit, show again), on reports 7xx.
''' </summary>
Public Class RelatedReportsTests
    Implements IDisposable

    Private ReadOnly m_Mdi As MdiFrm = Global.ReportViewer.My.MyProject.Forms.MdiFrm

    Public Sub New()
        TestDatabase.Load()
        m_Mdi.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each oForm As Form In Application.OpenForms.Cast(Of Form)().ToList()
            oForm.Dispose()
        Next
    End Sub

    ''' <summary>Opens report nId as its menu item does.</summary>
    Private Function OpenReport(ByVal nId As Integer) As frmSample
        m_Mdi.OnMenuClick(New ToolStripMenuItem With {.Tag = CStr(nId)}, EventArgs.Empty)
        Return m_Mdi.MdiChildren.Cast(Of frmSample)().Single(Function(f) f.ReportID = nId)
    End Function

    ''' <summary>Clicks a Report Settings item of the report and returns the window it opens.</summary>
    Private Function OpenFrom(Of T As Form)(ByVal oReport As frmSample, ByVal sItem As String) As T
        oReport.tbrReportSettings.DropDownItems(sItem).PerformClick()
        Application.DoEvents()
        Return Application.OpenForms.OfType(Of T)().Last()
    End Function

    ''' <summary>Raises a control's event as a user's key or double click does.</summary>
    Private Sub Raise(ByVal oControl As Control, ByVal sOn As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(sOn, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oControl, {e})
    End Sub

    Private Function Listed(ByVal frm As frmRelateReports) As String()
        Return frm.lstReports.Items.Cast(Of CheckedListItem)().Select(Function(o) CStr(o.Id & " " & o.TextToDisplay)).OrderBy(Function(s) s).ToArray()
    End Function

    Private Function Links() As Long
        Return Scalar("select count(*) from Med_Related_Reports where mrr_report_id in (701,702,703)")
    End Function

    <Fact>
    Public Sub ShowRelatedReports_ListsTheLinkedReports()
        Dim frm = OpenFrom(Of frmRelateReports)(OpenReport(701), "mnuRelatedReports")
        Assert.Equal({"702 Item Sales"}, Listed(frm))
        Assert.True(frm.lstReports.GetItemChecked(0))
    End Sub

    <Fact>
    Public Sub DoubleClick_OpensTheRelatedReport()
        Dim frm = OpenFrom(Of frmRelateReports)(OpenReport(701), "mnuRelatedReports")
        frm.lstReports.SelectedIndex = 0
        Raise(frm.lstReports, "OnDoubleClick", EventArgs.Empty)
        Assert.Single(m_Mdi.MdiChildren.Cast(Of frmSample)(), Function(f) f.ReportID = 702)
    End Sub

    <Fact>
    Public Sub DoubleClick_WithNothingSelected_OpensNothing()
        Dim frm = OpenFrom(Of frmRelateReports)(OpenReport(703), "mnuRelatedReports")
        Raise(frm.lstReports, "OnDoubleClick", EventArgs.Empty)
        Assert.Single(m_Mdi.MdiChildren)
    End Sub

    <Fact>
    Public Sub Add_LinksTheReportsPickedInTheLookupBothWays()
        Dim frm = OpenFrom(Of frmRelateReports)(OpenReport(701), "mnuRelatedReports")
        Dim sOffered As String() = Nothing
        Using oModals As New Modals(Sub(oLov)
                                        Dim grd = CType(oLov, frmLOV).grdLOV
                                        sOffered = grd.Rows.Cast(Of Infragistics.Win.UltraWinGrid.UltraGridRow)().Select(Function(r) r.Cells(0).Text).ToArray()
                                        grd.Rows.Cast(Of Infragistics.Win.UltraWinGrid.UltraGridRow)().Single(Function(r) r.Cells(0).Text = "Sales Quantities").Cells("Select").Value = True
                                        grd.Focus()
                                        Raise(grd, "OnKeyDown", New KeyEventArgs(Keys.Return))
                                    End Sub)
            frm.cmdAdd.PerformClick()
            Assert.Empty(oModals.Messages)
        End Using
        Assert.DoesNotContain("Item Sales", sOffered)
        Assert.Equal({"702 Item Sales", "703 Sales Quantities"}, Listed(frm))
        Assert.Equal(1L, Scalar("select count(*) from Med_Related_Reports where mrr_report_id = 703 and mrr_related_reportid = 701"))
        Assert.Equal(4L, Links())
    End Sub

    <Fact>
    Public Sub Delete_UnlinksBothWays()
        Dim frm = OpenFrom(Of frmRelateReports)(OpenReport(702), "mnuRelatedReports")
        frm.lstReports.SelectedIndex = 0
        Raise(frm.lstReports, "OnKeyDown", New KeyEventArgs(Keys.Delete))
        Assert.Empty(Listed(frm))
        Assert.Equal(0L, Links())
    End Sub

    ''' <summary>Types a note, picks its kind and presses Add.</summary>
    Private Sub SaveNote(ByVal frm As frmAuthorize, ByVal sText As String, ByVal sKind As String)
        frm.txtNotes.Text = sText
        frm.cmbKind.SelectedItem = sKind
        frm.cmdSave.PerformClick()
    End Sub

    Private Function Shown(ByVal frm As frmAuthorize, ByVal sKindColumn As String) As String()
        Return frm.grdAuthorize.Rows.Cast(Of Infragistics.Win.UltraWinGrid.UltraGridRow)().Select(Function(r) r.Cells("Description").Text & "/" & r.Cells(sKindColumn).Text).OrderBy(Function(s) s).ToArray()
    End Function

    <Fact>
    Public Sub AddAuthorize_AddsEditsAndShowsNotesAgain()
        Dim oReport As frmSample = OpenReport(701)
        Dim frm = OpenFrom(Of frmAuthorize)(oReport, "mnuAuthorize")
        Using oModals As New Modals
            SaveNote(frm, "Checked by accounts", "Left")
            SaveNote(frm, "Signed", "Right")
            frm.grdAuthorize.ActiveRow = frm.grdAuthorize.Rows(0)
            Raise(frm.grdAuthorize, "OnClick", EventArgs.Empty)
            Assert.Equal("Checked by accounts", frm.txtNotes.Text)
            SaveNote(frm, "Checked by audit", "Center")
            Assert.Empty(oModals.Messages)
        End Using
        frm.Close()
        frm = OpenFrom(Of frmAuthorize)(oReport, "mnuAuthorize")
        Assert.Equal({"Checked by audit/Center", "Signed/Right"}, Shown(frm, "Alignment"))
    End Sub

    <Fact>
    Public Sub UserNotes_AddsEditsAndShowsNotesAgain()
        Dim oReport As frmSample = OpenReport(702)
        Dim frm = OpenFrom(Of frmAuthorize)(oReport, "mnuUserNote")
        Using oModals As New Modals
            SaveNote(frm, "Add a total", "Suggestion")
            SaveNote(frm, "Slow", "Observation")
            SaveNote(frm, "Fix dates", "Actionable")
            frm.grdAuthorize.ActiveRow = frm.grdAuthorize.Rows(1)
            Raise(frm.grdAuthorize, "OnClick", EventArgs.Empty)
            SaveNote(frm, "Slow on Mondays", "Observation")
            Assert.Empty(oModals.Messages)
        End Using
        frm.Close()
        frm = OpenFrom(Of frmAuthorize)(oReport, "mnuUserNote")
        Assert.Equal({"Add a total/Suggestion", "Fix dates/Actionable", "Slow on Mondays/Observation"}, Shown(frm, "Kind"))
    End Sub

    <Fact>
    Public Sub ArrowKeys_LoadTheRowMovedTo()
        Dim frm = OpenFrom(Of frmAuthorize)(OpenReport(703), "mnuUserNote")
        Using oModals As New Modals
            SaveNote(frm, "First", "Suggestion")
            SaveNote(frm, "Second", "Observation")
            frm.grdAuthorize.Focus()
            frm.grdAuthorize.ActiveRow = frm.grdAuthorize.Rows(0)
            For Each k As Keys In {Keys.Down, Keys.Up}
                Raise(frm.grdAuthorize, "OnKeyDown", New KeyEventArgs(k))
                Raise(frm.grdAuthorize, "OnKeyUp", New KeyEventArgs(k))
                Assert.Equal(frm.grdAuthorize.ActiveRow.Cells("Description").Text, frm.txtNotes.Text)
            Next
            Assert.Empty(oModals.Messages)
        End Using
    End Sub

End Class
