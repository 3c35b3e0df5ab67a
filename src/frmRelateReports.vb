''' <summary>
''' Lists the reports linked to one report and edits those links. CheckedListItem pairs a report id
''' with the text shown in lstReports. frmRelateReports reads the links for m_rptId from
''' Med_Related_Reports and adds each one checked. cmdAdd stores each new link as two rows, one for
''' each direction, and the Delete key removes both rows. Double-clicking a report opens it in
''' frmSample. chkSelect and CheckAllBasedOnMe keep the "select all" box in step with the item
''' checks.
''' </summary>
Public Class CheckedListItem
    Public myId As Long
    Public myTextToDisplay As String

    Public Sub New(ByVal Id As Long, ByVal TextToDisplay As String)
        myId = Id
        myTextToDisplay = TextToDisplay
    End Sub
    Public ReadOnly Property Id()
        Get
            Return myId
        End Get
    End Property

    Public ReadOnly Property TextToDisplay()
        Get
            Return myTextToDisplay
        End Get
    End Property
End Class

Public Class frmRelateReports
    ''' <summary>
    ''' A scratch field shared by the load, double-click and delete handlers.
    ''' </summary>
    Dim rLstItem As CheckedListItem
    ''' <summary>
    ''' Set True while lstReports_SelectedIndexChanged unchecks chkSelect. This stops
    ''' chkSelect_CheckStateChanged from unchecking every item as well.
    ''' </summary>
    Dim CheckAllBasedOnMe As Boolean = False
    ''' <summary>
    ''' It must be set through RR_ReportID before the form loads, because Load queries with it.
    ''' </summary>
    Dim m_rptId As Long

    Sub New()
        InitializeComponent()
    End Sub

    Public Sub LoadRelateReports()
        Try
            Using Cn
                Cn = New SqlClient.SqlConnection
                Cn.ConnectionString = ConStr
                Cn.Open()
                With rCmd
                    .CommandType = CommandType.Text
                    .Connection = Cn
                    ' Links are stored in both directions, so the rows where m_rptId is the source
                    ' list every related report.
                    .CommandText = "Select mrr_related_reportid,mrb_name from Med_Related_Reports Inner Join med_report_base On mrb_id = mrr_related_reportid Where mrr_report_id = " & m_rptId & ""
                    rDr = rCmd.ExecuteReader
                End With
                ' The list shows each item's TextToDisplay property.
                lstReports.DisplayMember = "TextToDisplay"
                ' Clearing first lets cmdAdd_Click call this method again to refresh the list
                ' without duplicates.
                lstReports.Items.Clear()
                If rDr.HasRows Then
                    While rDr.Read
                        rLstItem = New CheckedListItem(rDr("mrr_related_reportid"), rDr("mrb_name"))
                        lstReports.Items.Add(rLstItem, True)
                    End While
                    ' This runs only when rows exist. The change raises CheckStateChanged, which
                    ' checks every item again.
                    chkSelect.CheckState = CheckState.Checked
                End If
            End Using
        Catch oEx As Exception
            ' Errors are shown and not rethrown, so the list may stay empty.
            MsgBox(oEx.Message)
        End Try
    End Sub
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The property is untyped (Object), and the value is converted to Long when stored.
    ''' </summary>
    Property RR_ReportID()
        Get
            Return m_rptId
        End Get
        Set(ByVal Value)
            m_rptId = Value
        End Set
    End Property

    Private Sub chkSelect_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSelect.CheckedChanged
    End Sub

    Private Sub lstReports_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstReports.DoubleClick
        If (lstReports.SelectedIndex < 0) Then Exit Sub
        rLstItem = lstReports.SelectedItem
        Dim CReport As New frmSample
        CReport.MdiParent = MdiFrm
        ' The selected report opens as an MDI child in frmSample.
        CReport.py_ReportID = rLstItem.Id
        CReport.Show()
    End Sub


    Private Sub chkSelect_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSelect.CheckStateChanged
        If (CheckAllBasedOnMe = True) Then Exit Sub
        For i As Integer = 0 To lstReports.Items.Count - 1
            ' CBool maps Unchecked (0) to False, and Checked (1) and Indeterminate (2) to True.
            lstReports.SetItemChecked(i, CBool(chkSelect.CheckState))
        Next
    End Sub

    Private Sub lstReports_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstReports.KeyDown
        If (lstReports.SelectedIndex < 0) Then Exit Sub
        If e.KeyCode = Keys.Delete Then
            rLstItem = lstReports.Items(lstReports.SelectedIndex)
            ' With m_rptId 5 and item 9, the two deletes remove rows (9,5) and (5,9), matching the
            ' pair cmdAdd_Click inserts.
            ExecuteQry("Delete from Med_Related_Reports where mrr_report_id = " & rLstItem.Id & " and mrr_related_reportid = " & m_rptId & "")
            ExecuteQry("Delete from Med_Related_Reports where mrr_related_reportid = " & rLstItem.Id & " and mrr_report_id = " & m_rptId & "")
            ' The item is removed from the list directly, with no reload.
            lstReports.Items.RemoveAt(lstReports.SelectedIndex)
        End If
    End Sub

    Private Sub lstReports_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstReports.SelectedIndexChanged
        If (lstReports.SelectedIndex < 0) Then Exit Sub
        ' An unchecked selection clears chkSelect. The guard flag keeps that change from
        ' unchecking the other items.
        If (lstReports.GetItemChecked(lstReports.SelectedIndex) = False) Then
            CheckAllBasedOnMe = True
            chkSelect.CheckState = CheckState.Unchecked
            CheckAllBasedOnMe = False
        Else
            For i As Integer = 0 To lstReports.Items.Count - 1
                If (lstReports.GetItemChecked(i) = False) Then Exit Sub
            Next
            ' This line is reached only if every item is checked.
            chkSelect.CheckState = CheckState.Checked
        End If
    End Sub

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        ' The lookup offers only reports that are not yet linked from m_rptId. An empty LovFilter
        ' (Escape) or one with no codes before "!#%&" (nothing ticked) means nothing was chosen.
        frmLOV.ShowLOV("Select mrb_name 'Report Name',mrb_id Code from med_report_base where mrb_id not in (Select mrr_related_reportid from Med_Related_Reports Where mrr_report_id = " & m_rptId & ") Order by 1", "Relate Reports", "N")
        If frmLOV.LovFilter = "" Or frmLOV.LovFilter = "!#%&" Then Exit Sub
        Dim arrLovFIlter() As String
        ' The text before the first "!#%&" holds comma-separated codes. For example, "3,7!#%&…"
        ' yields "3" and "7".
        arrLovFIlter = Split(frmLOV.LovFilter, "!#%&")
        Dim arrCodes() As String
        arrCodes = Split(arrLovFIlter(0), ",")
        For i As Integer = 0 To UBound(arrCodes)
            ' With m_rptId 5 and code 7, the two inserts store rows (5,7) and (7,5).
            InsertRelation(m_rptId, arrCodes(i))
            InsertRelation(arrCodes(i), m_rptId)
        Next
        LoadRelateReports()
    End Sub

    ''' <summary>
    ''' Each call opens its own connection. A failure shows a message, and the caller goes on with
    ''' the next insert.
    ''' </summary>
    Private Sub InsertRelation(ByVal reportId As Object, ByVal relatedReportId As Object)
        Try
            Using conn As New SqlClient.SqlConnection(ConStr)
                conn.Open()
                ' TS is set to the server's current time with getdate().
                Using cmd As New SqlClient.SqlCommand("Insert Into Med_Related_Reports(Mrr_Report_id,Mrr_Related_Reportid,TS) Values (@ReportId,@RelatedReportId,getdate())", conn)
                    ' AddWithValue takes the SQL type from the runtime value, so codes from the
                    ' lookup go in as strings.
                    cmd.Parameters.AddWithValue("@ReportId", reportId)
                    cmd.Parameters.AddWithValue("@RelatedReportId", relatedReportId)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch oEx As Exception
            MsgBox(oEx.Message)
        End Try
    End Sub

    Private Sub frmRelateReports_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The list is filled on Load, so RR_ReportID must be set before the form is shown.
        LoadRelateReports()
    End Sub
End Class
