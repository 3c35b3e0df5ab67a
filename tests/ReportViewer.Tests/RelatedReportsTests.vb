Imports Infragistics.Win.UltraWinGrid

''' <summary>
''' The report window's "Show Related Reports", "Add Authorize" and "User Notes": the related
''' reports list (open, link, unlink) and the note keeper (add, edit, show again), on reports 7xx.
''' </summary>
Public Class RelatedReportsTests
    Inherits DatabaseTest

    ''' <summary>
    ''' The default MdiFrm instance is the parent of every report window the tests open, so its
    ''' MdiChildren show what a click opened.
    ''' </summary>
    Private ReadOnly m_Mdi As MdiFrm = Global.ReportViewer.My.MyProject.Forms.MdiFrm

    ''' <summary>
    ''' Each entry reads as "id name" and the result is sorted, so the list's own order does not
    ''' matter to the asserts.
    ''' </summary>
    Private Function Listed(ByVal frm As frmRelateReports) As String()
        Return frm.lstReports.Items.Cast(Of CheckedListItem)().Select(Function(o) CStr(o.Id & " " & o.TextToDisplay)).OrderBy(Function(s) s).ToArray()
    End Function

    ''' <summary>
    ''' Counts the link rows of reports 701 to 703; the tests expect two at the start, four after
    ''' one link is added and none after the 701–702 pair is unlinked from 702, so each link is
    ''' stored once in each direction.
    ''' </summary>
    Private Function Links() As Long
        Return Scalar("select count(*) from Med_Related_Reports where mrr_report_id in (701,702,703)")
    End Function

    <Fact>
    Public Sub ShowRelatedReports_ListsTheLinkedReports()
        Dim frm = Opened(Of frmRelateReports)(OpenReport(701).mnuRelatedReports)
        Assert.Equal({"702 Item Sales"}, Listed(frm))
        ' A linked report is listed already ticked.
        Assert.True(frm.lstReports.GetItemChecked(0))
    End Sub

    <Fact>
    Public Sub DoubleClick_OpensTheRelatedReport()
        Dim frm = Opened(Of frmRelateReports)(OpenReport(701).mnuRelatedReports)
        frm.lstReports.SelectedIndex = 0
        ' The protected OnDoubleClick is raised through Raise, so the list's double-click handling
        ' runs without a real mouse.
        Raise(frm.lstReports, "OnDoubleClick", EventArgs.Empty)
        ' Exactly one open window must be report 702.
        Assert.Single(m_Mdi.MdiChildren.Cast(Of frmSample)(), Function(f) f.ReportID = 702)
    End Sub

    <Fact>
    Public Sub DoubleClick_WithNothingSelected_OpensNothing()
        Dim frm = Opened(Of frmRelateReports)(OpenReport(703).mnuRelatedReports)
        ' With no selection the double click opens nothing, leaving the 703 window as the only
        ' child.
        Raise(frm.lstReports, "OnDoubleClick", EventArgs.Empty)
        Assert.Single(m_Mdi.MdiChildren)
    End Sub

    <Fact>
    Public Sub Add_LinksTheReportsPickedInTheLookupBothWays()
        Dim frm = Opened(Of frmRelateReports)(OpenReport(701).mnuRelatedReports)
        Dim sOffered As String() = Nothing
        ' The lookup callback records the names it offers, then ticks Sales Quantities.
        Using oModals As New Modals(Sub(oLov)
                                        sOffered = CType(oLov, frmLOV).grdLOV.Rows.Cast(Of UltraGridRow)().Select(Function(r) r.Cells(0).Text).ToArray()
                                        Tick(oLov, "Sales Quantities")
                                    End Sub)
            frm.cmdAdd.PerformClick()
            Assert.Empty(oModals.Messages)
        End Using
        ' A report that is already linked is not offered again.
        Assert.DoesNotContain("Item Sales", sOffered)
        Assert.Equal({"702 Item Sales", "703 Sales Quantities"}, Listed(frm))
        ' The reverse row from 703 to 701 shows the link is stored both ways; the four rows are
        ' the two from the start plus these two new ones.
        Assert.Equal(1L, Scalar("select count(*) from Med_Related_Reports where mrr_report_id = 703 and mrr_related_reportid = 701"))
        Assert.Equal(4L, Links())
    End Sub

    <Fact>
    Public Sub Add_WithNothingTicked_LinksNothing()
        Dim frm = Opened(Of frmRelateReports)(OpenReport(701).mnuRelatedReports)
        ' The lookup is handed to Tick with no names; the count must then stay at its starting
        ' two.
        Using oModals As New Modals(Sub(oLov) Tick(oLov))
            frm.cmdAdd.PerformClick()
            Assert.Empty(oModals.Messages)
        End Using
        Assert.Equal(2L, Links())
    End Sub

    <Fact>
    Public Sub Delete_UnlinksBothWays()
        Dim frm = Opened(Of frmRelateReports)(OpenReport(702).mnuRelatedReports)
        frm.lstReports.SelectedIndex = 0
        ' The Delete key on the selected entry unlinks it from the list and the database.
        Press(frm.lstReports, Keys.Delete)
        Assert.Empty(Listed(frm))
        Assert.Equal(0L, Links())
    End Sub

    ''' <summary>Types a note, picks its kind and presses Add.</summary>
    Private Sub SaveNote(ByVal frm As frmAuthorize, ByVal sText As String, ByVal sKind As String)
        ' The kind must be chosen before Save, since it is saved with the text.
        frm.txtNotes.Text = sText
        frm.cmbKind.SelectedItem = sKind
        frm.cmdSave.PerformClick()
    End Sub

    ''' <summary>
    ''' The kind column is named Alignment in Add Authorize and Kind in User Notes, so the caller
    ''' passes it; rows are sorted so the grid's order does not matter.
    ''' </summary>
    Private Function Shown(ByVal frm As frmAuthorize, ByVal sKindColumn As String) As String()
        Return frm.grdAuthorize.Rows.Cast(Of UltraGridRow)().Select(Function(r) r.Cells("Description").Text & "/" & r.Cells(sKindColumn).Text).OrderBy(Function(s) s).ToArray()
    End Function

    <Fact>
    Public Sub AddAuthorize_AddsEditsAndShowsNotesAgain()
        Dim oReport As frmSample = OpenReport(701)
        Dim frm = Opened(Of frmAuthorize)(oReport.mnuAuthorize)
        Using oModals As New Modals
            SaveNote(frm, "Checked by accounts", "Left")
            SaveNote(frm, "Signed", "Right")
            frm.grdAuthorize.ActiveRow = frm.grdAuthorize.Rows(0)
            ' Setting the active row and then raising OnClick loads that row's note into the text
            ' box, so the next Save replaces it instead of adding one: the reopened list has two
            ' notes, not three.
            Raise(frm.grdAuthorize, "OnClick", EventArgs.Empty)
            Assert.Equal("Checked by accounts", frm.txtNotes.Text)
            SaveNote(frm, "Checked by audit", "Center")
            Assert.Empty(oModals.Messages)
        End Using
        ' Closing and opening again reads the notes back from the database rather than from the
        ' open grid.
        frm.Close()
        frm = Opened(Of frmAuthorize)(oReport.mnuAuthorize)
        Assert.Equal({"Checked by audit/Center", "Signed/Right"}, Shown(frm, "Alignment"))
    End Sub

    <Fact>
    Public Sub UserNotes_AddsEditsAndShowsNotesAgain()
        Dim oReport As frmSample = OpenReport(702)
        Dim frm = Opened(Of frmAuthorize)(oReport.mnuUserNote)
        Using oModals As New Modals
            SaveNote(frm, "Add a total", "Suggestion")
            SaveNote(frm, "Slow", "Observation")
            SaveNote(frm, "Fix dates", "Actionable")
            ' The second row is "Slow"; after it is loaded, saving "Slow on Mondays" replaces it,
            ' leaving three notes.
            frm.grdAuthorize.ActiveRow = frm.grdAuthorize.Rows(1)
            Raise(frm.grdAuthorize, "OnClick", EventArgs.Empty)
            SaveNote(frm, "Slow on Mondays", "Observation")
            Assert.Empty(oModals.Messages)
        End Using
        frm.Close()
        frm = Opened(Of frmAuthorize)(oReport.mnuUserNote)
        Assert.Equal({"Add a total/Suggestion", "Fix dates/Actionable", "Slow on Mondays/Observation"}, Shown(frm, "Kind"))
    End Sub

    <Fact>
    Public Sub ArrowKeys_LoadTheRowMovedTo()
        Dim frm = Opened(Of frmAuthorize)(OpenReport(703).mnuUserNote)
        Using oModals As New Modals
            SaveNote(frm, "First", "Suggestion")
            SaveNote(frm, "Second", "Observation")
            frm.grdAuthorize.Focus()
            frm.grdAuthorize.ActiveRow = frm.grdAuthorize.Rows(0)
            For Each k As Keys In {Keys.Down, Keys.Up}
                Press(frm.grdAuthorize, k)
                ' Press moves the active row, and OnKeyUp is raised as well because the note of
                ' the row moved to is loaded on key up; after Down and then Up the text box must
                ' match the active row each time.
                Raise(frm.grdAuthorize, "OnKeyUp", New KeyEventArgs(k))
                Assert.Equal(frm.grdAuthorize.ActiveRow.Cells("Description").Text, frm.txtNotes.Text)
            Next
            Assert.Empty(oModals.Messages)
        End Using
    End Sub

End Class
