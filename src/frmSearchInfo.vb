''' <summary>
''' Find dialog of a report: the text, the column to look in, the direction and the part of the
''' field that must match go into the owner's SearchInfo, and Find Next runs the owner's Search.
''' The owner keeps the form and shows it again, so the choices stay between Find calls.
''' </summary>
Public Class frmSearchInfo

    Private m_Owner As frmSample

    ''' <summary>
    ''' Lists the owner's report columns, selects sColumnKey and shows the dialog beside the owner.
    ''' </summary>
    Public Sub ShowMe(ByVal owner As frmSample, ByVal sColumnKey As String)
        m_Owner = owner
        cmbLookIn.Items.Clear()
        For Each oCol As Infragistics.Win.UltraWinGrid.UltraGridColumn In owner.grdReport.DisplayLayout.Bands(0).Columns
            cmbLookIn.Items.Add(oCol.Key)
        Next
        cmbLookIn.SelectedItem = sColumnKey
        With owner.SearchInfo
            cmbDirection.SelectedIndex = .searchDirection
            cmbContent.SelectedIndex = .searchContent
            chkMatchCase.Checked = .matchCase
            txtSearch.Text = .searchString
        End With
        If Not Me.Visible Then Me.Show(owner)
        Me.Activate()
        txtSearch.Focus()
    End Sub

    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click
        With m_Owner.SearchInfo
            .searchString = txtSearch.Text
            .lookIn = cmbLookIn.Text
            .searchDirection = cmbDirection.SelectedIndex
            .searchContent = cmbContent.SelectedIndex
            .matchCase = chkMatchCase.Checked
        End With
        m_Owner.Search()
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Closing only hides the form, so the owner can show it again.
    ''' </summary>
    Private Sub frmSearchInfo_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub
End Class
