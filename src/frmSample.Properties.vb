#Region "Imports"

Imports System.Data.SqlClient

Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid.ExcelExport
Imports Infragistics.Win.UltraWinPrintPreviewDialog
Imports Infragistics.Shared

#End Region

Partial Public Class frmSample
    Inherits System.Windows.Forms.Form

#Region "Global Declarations"

    ''' <summary>
    ''' Written only through the LovSelectByEnter setter with a parameter, and read back through its
    ''' ReadOnly overload.
    ''' </summary>
    Private bLovSelectByEnter As Boolean

#End Region

#Region "Public Variables"

    '---------- Delegate Properties and Events ----------
    Public Event ReportNavigateTo As ReportNavigateToEventHandler 'Child Report
    Public Event RelReportNavigateTo As RelReportNavigateToEventHandler 'Advice To Intimation
    Public Event MessageNavigateTo As MessageNavigateToEventHandler  'Child Message
    Public Event YearendNavigateTo As YearendNavigateToEventHandler  'Orthofile
    Public Event ViewNavigateTo As ViewNavigateToEventHandler

    ''' <summary>
    ''' Ctrl+F5 copies this value back into FilterQry before reloading, so it acts as the reset
    ''' point for the report's filter.
    ''' </summary>
    Public Property LinkingCondition() As Object
        Get
            Return m_LinkingCondition
        End Get
        Set(ByVal value As Object)
            m_LinkingCondition = value
        End Set
    End Property
    Public Property TopReportQry() As Object
        Get
            Return m_TopReportQry
        End Get
        Set(ByVal value As Object)
            m_TopReportQry = value
        End Set
    End Property
    Public Property myStartingIndex() As Object
        Get
            Return m_myStartingIndex
        End Get
        Set(ByVal value As Object)
            m_myStartingIndex = value
        End Set
    End Property
    Public Property myPageSize() As Object
        Get
            Return m_myPageSize
        End Get
        Set(ByVal value As Object)
            m_myPageSize = 50
            m_myPageSize = value
        End Set
    End Property
    Public Property I_Am_LinkedReport() As Object
        Get
            Return m_I_Am_LinkedReport
        End Get
        Set(ByVal value As Object)
            m_I_Am_LinkedReport = value
        End Set
    End Property
    Public Property RunInitializeLayout() As Object
        Get
            Return m_RunInitializeLayout
        End Get
        Set(ByVal value As Object)
            m_RunInitializeLayout = value
        End Set
    End Property
    Public Property FormNewLoading() As Object
        Get
            Return m_FormNewLoading
        End Get
        Set(ByVal value As Object)
            m_FormNewLoading = value
        End Set
    End Property
    Public Property GroupTotalSelBackColor() As Object
        Get
            Return m_GroupTotalSelBackColor
        End Get
        Set(ByVal value As Object)
            m_GroupTotalSelBackColor = value
        End Set
    End Property
    Public Property GroupHeadSelBackColor() As Object
        Get
            Return m_GroupHeadSelBackColor
        End Get
        Set(ByVal value As Object)
            m_GroupHeadSelBackColor = value
        End Set
    End Property
    Public Property GroupTotalColor() As Object
        Get
            Return m_GroupTotalColor
        End Get
        Set(ByVal value As Object)
            m_GroupTotalColor = value
        End Set
    End Property
    Public Property GroupHeadColor() As Object
        Get
            Return m_GroupHeadColor
        End Get
        Set(ByVal value As Object)
            m_GroupHeadColor = value
        End Set
    End Property
    Public Property GridColor() As Object
        Get
            Return m_GridColor
        End Get
        Set(ByVal value As Object)
            m_GridColor = value
        End Set
    End Property
    Public Property AlternateColor2() As Object
        Get
            Return m_AlternateColor2
        End Get
        Set(ByVal value As Object)
            m_AlternateColor2 = value
        End Set
    End Property
    Public Property AlternateColor1() As Object
        Get
            Return m_AlternateColor1
        End Get
        Set(ByVal value As Object)
            m_AlternateColor1 = value
        End Set
    End Property
    Public Property GridSelBackColor() As Object
        Get
            Return m_GridSelBackColor
        End Get
        Set(ByVal value As Object)
            m_GridSelBackColor = value
        End Set
    End Property
    Public Property GridSelForeColor() As Object
        Get
            Return m_GridSelForeColor
        End Get
        Set(ByVal value As Object)
            m_GridSelForeColor = value
        End Set
    End Property
    Public Property GridFixBackColor() As Object
        Get
            Return m_GridFixBackColor
        End Get
        Set(ByVal value As Object)
            m_GridFixBackColor = value
        End Set
    End Property
    Public Property GridFixForeColor() As Object
        Get
            Return m_GridFixForeColor
        End Get
        Set(ByVal value As Object)
            m_GridFixForeColor = value
        End Set
    End Property
    Public Property GridBackColor() As Object
        Get
            Return m_GridBackColor
        End Get
        Set(ByVal value As Object)
            m_GridBackColor = value
        End Set
    End Property
    Public Property GridForeColor() As Object
        Get
            Return m_GridForeColor
        End Get
        Set(ByVal value As Object)
            m_GridForeColor = value
        End Set
    End Property
    Public Property BaseFormColor() As Object
        Get
            Return m_BaseFormColor
        End Get
        Set(ByVal value As Object)
            m_BaseFormColor = value
        End Set
    End Property
    Public Property PrintGridWidth() As Object
        Get
            Return m_PrintGridWidth
        End Get
        Set(ByVal value As Object)
            m_PrintGridWidth = value
        End Set
    End Property
    Public Property IsAscendingOrder() As Object
        Get
            Return m_IsAscendingOrder
        End Get
        Set(ByVal value As Object)
            m_IsAscendingOrder = value
        End Set
    End Property
    Public Property NumericEnabled() As Object
        Get
            Return m_NumericEnabled
        End Get
        Set(ByVal value As Object)
            m_NumericEnabled = value
        End Set
    End Property
    Public Property DateAsOn() As Object
        Get
            Return m_DateAsOn
        End Get
        Set(ByVal value As Object)
            m_DateAsOn = value
        End Set
    End Property
    Public Property CategoryFieldFlag() As Object
        Get
            Return m_CategoryFieldFlag
        End Get
        Set(ByVal value As Object)
            m_CategoryFieldFlag = value
        End Set
    End Property
    Public Property ReportName() As Object
        Get
            Return m_ReportName
        End Get
        Set(ByVal value As Object)
            m_ReportName = value
        End Set
    End Property
    Public Property InvoiceType() As Object
        Get
            Return m_InvoiceType
        End Get
        Set(ByVal value As Object)
            m_InvoiceType = value
        End Set
    End Property
    Public Property FixGridLine() As Object
        Get
            Return m_FixGridLine
        End Get
        Set(ByVal value As Object)
            m_FixGridLine = value
        End Set
    End Property
    Public Property GridLine() As Object
        Get
            Return m_GridLine
        End Get
        Set(ByVal value As Object)
            m_GridLine = value
        End Set
    End Property
    Public Property DateReplac() As Object
        Get
            Return m_DateReplac
        End Get
        Set(ByVal value As Object)
            m_DateReplac = value
        End Set
    End Property
    Public Property FullScreen() As Object
        Get
            Return m_FullScreen
        End Get
        Set(ByVal value As Object)
            m_FullScreen = value
        End Set
    End Property
    Public Property TimeFilter() As Object
        Get
            Return m_TimeFilter
        End Get
        Set(ByVal value As Object)
            m_TimeFilter = value
        End Set
    End Property
    Public Property DateFilter() As Object
        Get
            Return m_DateFilter
        End Get
        Set(ByVal value As Object)
            m_DateFilter = value
        End Set
    End Property
    Public Property HideSlno() As Object
        Get
            Return m_HideSlno
        End Get
        Set(ByVal value As Object)
            ' Any value other than 0 turns hiding on. A value of 0, or Nothing (which VB compares
            ' equal to 0), turns it off.
            m_HideSlno = True
            If value = 0 Then m_HideSlno = False
        End Set
    End Property
    Public Property LookIn() As Object
        Get
            Return m_LookIn
        End Get
        Set(ByVal value As Object)
            m_LookIn = value
        End Set
    End Property
    'Added to extract sub IDs of reports from top level report_id.
    Public Property py_ReportID() As Object
        Get
            Return m_ReportId
        End Get
        Set(ByVal value As Object)
            ' Both ReportID and m_ReportId are set. Loading reads ReportID, while SaveSettings and
            ' the exports read m_ReportId, so both must name the same report.
            ReportID = value
            m_ReportId = value
        End Set
    End Property
    ''' <summary>
    ''' These setters take their value from the parameter, not from the assigned value:
    ''' LovDisplay(True) = Nothing stores True. The same holds for every paired WriteOnly and
    ''' ReadOnly property below.
    ''' </summary>
    Public WriteOnly Property LovDisplay(ByVal New_LovDisplay As Boolean) As Object
        Set(ByVal value As Object)
            bLOVDISPLAY = New_LovDisplay
        End Set
    End Property
    Public ReadOnly Property LovDisplay() As Boolean
        Get
            Return bLOVDISPLAY
        End Get
    End Property
    Public WriteOnly Property AfterFilteration(ByVal New_AfterFilteration As Boolean) As Object
        Set(ByVal value As Object)
            bAfterFilteration = New_AfterFilteration
        End Set
    End Property
    Public ReadOnly Property AfterFilteration() As Boolean
        Get
            Return bAfterFilteration
        End Get
    End Property
    Public WriteOnly Property Toprint(ByVal New_ToPrint As Boolean) As Object
        Set(ByVal value As Object)
            bToPrint = New_ToPrint
        End Set
    End Property
    Public ReadOnly Property Toprint() As Boolean
        Get
            Return bToPrint
        End Get
    End Property
    Public WriteOnly Property ToHtml(ByVal New_ToHtml As Boolean) As Object
        Set(ByVal value As Object)
            bToHtml = New_ToHtml
        End Set
    End Property
    Public ReadOnly Property ToHtml() As Boolean
        Get
            Return bToHtml
        End Get
    End Property
    Public WriteOnly Property ToExcel(ByVal New_ToExcel As Boolean) As Object
        Set(ByVal value As Object)
            bToExcel = New_ToExcel
        End Set
    End Property
    Public ReadOnly Property ToExcel() As Boolean
        Get
            Return bToExcel
        End Get
    End Property
    Public WriteOnly Property ReportScheduler(ByVal New_ReportScheduler As Boolean) As Object
        Set(ByVal value As Object)
            bReportScheduler = New_ReportScheduler
        End Set
    End Property
    Public ReadOnly Property ReportScheduler() As Boolean
        Get
            Return bReportScheduler
        End Get
    End Property
    Public WriteOnly Property PrintHtmlHead(ByVal New_PrintHtmlHead As Boolean) As Object
        Set(ByVal value As Object)
            bPrintHtmlHead = New_PrintHtmlHead
        End Set
    End Property
    Public ReadOnly Property PrintHtmlHead() As Boolean
        Get
            Return bPrintHtmlHead
        End Get
    End Property
    Public WriteOnly Property CompanyAddress(ByVal New_CompanyAdd As String) As Object
        Set(ByVal value As Object)
            sCompanyAddress = New_CompanyAdd
        End Set
    End Property
    Public ReadOnly Property CompanyAddress() As String
        Get
            Return sCompanyAddress
        End Get
    End Property
    Public WriteOnly Property FullScreenRpt(ByVal New_FullScreenRpt As Integer) As Object
        Set(ByVal value As Object)
            iFullScreenRpt = New_FullScreenRpt
        End Set
    End Property
    Public ReadOnly Property FullScreenRpt() As Integer
        Get
            Return iFullScreenRpt
        End Get
    End Property
    Public WriteOnly Property CompanyName(ByVal New_Company As String) As Object
        Set(ByVal value As Object)
            S_CompanyName = New_Company
        End Set
    End Property
    Public ReadOnly Property CompanyName() As String
        Get
            Return S_CompanyName
        End Get
    End Property
    Public WriteOnly Property LovSelectByEnter(ByVal New_Val As Boolean) As Object
        Set(ByVal value As Object)
            bLovSelectByEnter = New_Val
        End Set
    End Property
    Public ReadOnly Property LovSelectByEnter() As Boolean
        Get
            Return bLovSelectByEnter
        End Get
    End Property
    Public WriteOnly Property RptTitle(ByVal New_Val As String) As Object
        Set(ByVal value As Object)
            ReptTitle = New_Val
        End Set
    End Property
    Public ReadOnly Property RptTitle() As String
        Get
            Return ReptTitle
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Lays the controls out top to bottom: tool strip, then title, then the filter grid on the
    ''' left with the apply panel and date group to its right, then the report grid filling the
    ''' rest. On Error Resume Next lets the remaining steps run if one step fails.
    ''' </summary>
    Private Sub DesignForm()
        On Error Resume Next
        'To design the form
        With ToolStrip1
            .Left = 3
            .Top = 2
            .Width = Me.Width - 14
            .Height = 20
            .ForeColor = Color.Black
        End With

        With lblTitle
            .Left = 3
            .Top = ToolStrip1.Height
            .Width = Me.Width - 14
            .Height = 20
            .ForeColor = Color.Black
        End With

        With grdFilter
            .Left = 3
            .Top = 3 + (lblTitle.Height + ToolStrip1.Height)
            .Width = 447
            .Height = 122
            .Visible = True
            ' With no data source the filter grid is hidden, and every position below that depends
            ' on its visibility shifts up or left.
            If .DataSource Is Nothing Then .Visible = False
        End With

        With pnlApplyFilter
            ' The panel sits just right of the filter grid when the grid shows: left 3 plus width
            ' 447 plus 3 gives 456. Otherwise the panel sits at 3.
            .Left = IIf(grdFilter.Visible, grdFilter.Width, 0) + IIf(grdFilter.Visible, grdFilter.Left, 0) + 3
            .Top = 5 + (lblTitle.Height + ToolStrip1.Height)
        End With

        With grpDate
            ' txtNumbDays is moved into the date group so the two are positioned together.
            txtNumbDays.Parent = grpDate
            .Left = IIf(grdFilter.Visible, grdFilter.Width, 0) + IIf(grdFilter.Visible, grdFilter.Left, 0) + 3
            .Top = pnlApplyFilter.Height + lblTitle.Height + ToolStrip1.Height + 7
        End With

        With grdReport
            .Left = 3
            ' The report grid starts below whichever block is shown: the filter grid's height if
            ' it is visible, else the apply panel plus date group plus 2 when DateFilter is set,
            ' else nothing. The height subtracts the same amount so the grid still ends above the
            ' status strip.
            .Top = IIf(grdFilter.Visible, grdFilter.Height, IIf(m_DateFilter <> "", pnlApplyFilter.Height + grpDate.Height + 2, 0)) + lblTitle.Height + ToolStrip1.Height + 5
            .Height = Me.Height - IIf(grdFilter.Visible, grdFilter.Height, IIf(m_DateFilter <> "", pnlApplyFilter.Height + grpDate.Height + 2, 0)) - (StatusStrip1.Height + lblTitle.Height + ToolStrip1.Height) - 40
            .Width = Me.Width - 10
        End With

        With btnApply
            .Left = IIf(grdFilter.Visible, grdFilter.Width, 0) + IIf(m_DateFilter <> "", grpDate.Width, 0) + 10
            ' The button is placed 5 pixels above the report grid, so the grid must be positioned
            ' before it.
            .Top = grdReport.Top - .Height - 5
        End With

    End Sub
    'Loads filters for the report.
    'This has to be done only for inward reports.
    Public Sub LoadFilters(Optional ByVal mReportID As Long = 0)
        ' Fills the filter grid with one row per report field that names a lookup table, field
        ' list and key, plus two blank columns for the user's chosen texts and ids. An mReportID
        ' of 0 means the current ReportID.
        Dim dt As DataTable
        Try

            If mReportID = 0 Then mReportID = ReportID
            ' Nothing is loaded unless LookIn is set.
            If Not m_LookIn Then Exit Sub

            Using cn As New SqlConnection(ConStr)
                cn.Open()
                ' Title is mrf_title_default, or mrf_title when that is null or empty, upper-cased
                ' and followed by a unit suffix taken from mrf_num_deno. For example, 1000 adds "
                ' in Ths", and any value not listed adds nothing.
                Cmd = New SqlClient.SqlCommand("Select case when mrf_title_default is null then upper(mrf_title) " & _
                                                "when mrf_title_default = '' then upper(mrf_title) else upper(mrf_title_default) end + " & _
                                                "Case mrf_num_deno when 10 then ' in Ts' when 100 then ' in Hs' " & _
                                                "when 1000 then ' in Ths' when 10000 then ' in TTs' " & _
                                                "when 100000 then ' in Ls' when 10000000 then ' in Cr' else '' end Title," & _
                                                "mrf_column,mrf_fldNames,mrf_KeyField,mrf_tabName,isnull(mrf_wherekeyfield,'') " & _
                                                "mrf_wherekeyfield ,isnull(mrf_tblName_desc,mrf_title) mrf_tblName_desc," & _
                                                "isnull(mrf_lov_fldName,'') mrf_lov_fldName,mrf_type,'' SelectedTexts,'' " & _
                                                "SelectedIds from med_report_field where mrf_report_id = " & mReportID & _
                                                " and isnull(mrf_fldNames,'') <>'' and isnull(mrf_tabName,'') <> '' " & _
                                                "and isnull(mrf_KeyField,'') <>'' and isnull(mrf_load_currentlov,1) = 1 ", cn)

                Cmd.CommandType = CommandType.Text
                dt = New DataTable()
                dt.Load(Cmd.ExecuteReader())
                ' When no field qualifies, LookIn is switched off and the grid is unbound, which
                ' also makes DesignForm hide it.
                If dt.Rows.Count = 0 Then
                    LookIn = False
                    grdFilter.DataSource = Nothing
                    Exit Sub
                End If
                With grdFilter
                    .DataSource = dt
                    ' The two blank columns come from '' literals, so they are made writable,
                    ' typed as strings and allowed up to 8000 characters to hold a selection list.
                    dt.Columns("SelectedTexts").ReadOnly = False
                    dt.Columns("SelectedTexts").DataType = GetType(String)
                    dt.Columns("SelectedTexts").MaxLength = 8000
                    dt.Columns("SelectedIds").ReadOnly = False
                    dt.Columns("SelectedIds").DataType = GetType(String)
                    dt.Columns("SelectedIds").MaxLength = 8000

                    ' The first row's SelectedTexts cell starts active. A first row is guaranteed
                    ' here because the empty case has already returned.
                    .ActiveRow = .GetRow(0)
                    .ActiveCell = grdFilter.Rows(0).Cells("SelectedTexts")
                End With
            End Using
        Catch ex As Exception
            ' Any failure, including a failed open or query, is shown in a message box and not
            ' rethrown.
            MsgBox(ex.Message)
        Finally
            dt = Nothing
        End Try
    End Sub

#End Region

#Region "Form Events"

    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click

        ' FilterQry is cleared first because GetReportFilters appends to FilterQry itself. Without
        ' this, each click would repeat the earlier conditions.
        FilterQry = ""
        FilterQry = GetReportFilters()
        ' A reversed date range stops here, after GetReportFilters has already shown its message,
        ' so the report SQL is not rebuilt.
        If rbtnApply.Checked AndAlso CheckDateValues() Then Exit Sub
        CreateReportSql(ReportID)

        DesignQueries("")
    End Sub

    Private Function GetReportFilters() As String

        Dim FilterStr As String = ""

        ' With the date option on, a valid range is copied from the pickers, while a reversed one
        ' leaves both dates as they were. With the option off, both dates are cleared, so
        ' ReportParamList's lookup can run again.
        If rbtnApply.Checked Then
            If CheckDateValues() Then
                MsgBox("Please Give Proper Date", MsgBoxStyle.Information)
            Else
                FromDate = FromDTPicker.Value
                ToDate = ToDTPicker.Value
            End If
        Else
            FromDate = ""
            ToDate = ""
        End If

        ' Each row with selected ids adds "column in (ids)", joined by " and " to whatever
        ' FilterQry already holds. Rows A with 1,2 and B with 5 give "A in (1,2) and B in (5)".
        For Each iRow In grdFilter.DisplayLayout.Rows
            If iRow.Cells("SelectedIds").Text <> "" Then
                If FilterQry <> "" Then
                    FilterQry &= " and "
                End If

                FilterQry &= iRow.Cells("mrf_column").Text & " in (" & iRow.Cells("SelectedIds").Text & ")"

            End If
        Next

        Return FilterQry
    End Function

    ''' <summary>
    ''' True means the range is invalid because from is after to. A hidden date group always gives
    ''' False, since Exit Function returns the default.
    ''' </summary>
    Private Function CheckDateValues() As Boolean
        Dim RetVal As Boolean = False

        If Not grpDate.Visible Then Exit Function
        If FromDTPicker.Value > ToDTPicker.Value Then
            RetVal = True
            Return RetVal
        End If
        Return RetVal
    End Function

    Private Sub frmSample_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Column positions, widths, hiding and grouping are written back every time the form
        ' closes.
        SaveSettings()
    End Sub

    Private Sub frmSample_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Select Case e.KeyCode
            Case Keys.Escape
                ' Escape closes the query panel if it is open, and closes the form only when it is
                ' not.
                If grpQuery.Visible Then
                    grpQuery.Visible = False
                Else
                    Me.Close()
                End If
            Case Keys.F2
                btnApply_Click(Me, e)
            ' e.Control And Keys.D equals Keys.D only while Ctrl is held and 0 otherwise, so this
            ' case matches Ctrl+D. The same holds for Ctrl+F and Ctrl+F5.
            Case e.Control And Keys.D
                ' Focus moves to btnApply first, so it still leaves the current control when the
                ' date picker is hidden.
                btnApply.Focus()
                If FromDTPicker.Visible Then
                    FromDTPicker.Focus()
                End If
            Case e.Control And Keys.F
                btnApply.Focus()
                If grdFilter.Visible Then
                    grdFilter.Focus()
                End If
            Case e.Control And Keys.F5
                ' User-chosen filters are dropped by restoring the linking condition before
                ' reloading.
                FilterQry = LinkingCondition
                LoadReport(ReportID)
        End Select
    End Sub

    Private Sub frmSample_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.WindowState = FormWindowState.Maximized
        LoadReport(ReportID)

        ' Focus goes to the filter grid when it shows and lookups are on, else to the day count in
        ' the date group, else to the report grid.
        If grdFilter.Visible And m_LookIn Then
            grdFilter.Focus()
        ElseIf grpDate.Visible Then
            txtNumbDays.Focus()
        Else
            grdReport.Focus()
        End If
    End Sub

    Private Sub grdFilter_BeforeCellActivate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableCellEventArgs) Handles grdFilter.BeforeCellActivate
        ' The Title cell is display-only, so any attempt to activate it is cancelled.
        If e.Cell.Column.Key = "Title" Then e.Cancel = True

    End Sub

    Private Sub grdFilter_BeforeColumnChooserDisplayed(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeColumnChooserDisplayedEventArgs) Handles grdFilter.BeforeColumnChooserDisplayed
        e.Dialog.ColumnChooserControl.Visible = True
    End Sub

    Private Sub grdFilter_InitializeLayout(ByVal sender As Object, ByVal e As InitializeLayoutEventArgs) Handles grdFilter.InitializeLayout
        With grdFilter.DisplayLayout.Override
            .CellAppearance.BorderAlpha = Infragistics.Win.Alpha.Transparent
            .CellAppearance.BorderColor = Color.White
            .CellAppearance.BorderColor2 = Color.White
            .RowAppearance.BorderColor = Color.White
            .RowAppearance.BorderColor2 = Color.White
            .ActiveCellAppearance.BackColor = Color.LightPink
            .RowSelectors = DefaultableBoolean.False
            .HeaderStyle = Infragistics.Win.HeaderStyle.WindowsVista
            ' Tab leaves the grid for the next control instead of moving between cells.
            grdFilter.DisplayLayout.TabNavigation = TabNavigation.NextControl
        End With

        ' Only Title and SelectedTexts are shown, both disabled for typing. The lookup columns
        ' stay hidden but bound, and SelectedIds among them is what GetReportFilters reads.
        For Each uc As UltraGridColumn In e.Layout.Bands(0).Columns
            uc.Header.Appearance.FontData.Bold = DefaultableBoolean.True
            uc.Header.Appearance.TextHAlign = HAlign.Center
            uc.Header.Appearance.TextVAlign = VAlign.Middle

            Select Case uc.Key
                Case "Title"
                    uc.Width = 150
                    uc.CellActivation = Activation.Disabled
                Case "SelectedTexts"
                    uc.Width = 275
                    uc.CellActivation = Activation.Disabled
                Case Else
                    uc.Hidden = True
            End Select
        Next
    End Sub

#End Region

End Class
