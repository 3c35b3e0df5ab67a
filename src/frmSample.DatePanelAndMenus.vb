' Builds the date-range panel for a report, fills the month and period lists, and connects the
' report grid's toolbar and menu items to their actions. LoadReport loads a report in order: it
' hides the controls, backfills default column titles, runs DateLoad and the other loading steps,
' then shows the form again. DateLoad reads m_DateFilter, m_TimeFilter and m_DateAsOn. It picks
' date formats from the connection string and seeds the From/To pickers from the report's stored
' filter value, or from the current date. Changing the month list or the day-count box rewrites
' the pickers directly. Many menu items share ShowCommonForm, which opens a frmCommon window for
' this report with the chosen PropertyType.
Partial Public Class frmSample
    Inherits System.Windows.Forms.Form

#Region "LoadMothCombo"

    ''' <summary>
    ''' Index 0 is "Custom Date" and indexes 1 to 12 are the months in calendar order, so
    ''' SelectedIndex equals the month number; CmbMonth_SelectedIndexChanged depends on that order.
    ''' </summary>
    Public Function LoadMonthCombo()

        CmbMonth.Items.Clear()
        With CmbMonth.Items
            .Add("Custom Date")
            .Add("JANUARY")
            .Add("FEBRUARY")
            .Add("MARCH")
            .Add("APRIL")
            .Add("MAY")
            .Add("JUNE")
            .Add("JULY")
            .Add("AUGUST")
            .Add("SEPTEMBER")
            .Add("OCTOBER")
            .Add("NOVEMBER")
            .Add("DECEMBER")

        End With
        ' Clear leaves no selection, so setting index 0 raises SelectedIndexChanged, which returns
        ' at once for index 0 and leaves the pickers untouched.
        CmbMonth.SelectedIndex = 0
    End Function

#End Region

    'FUNCTION TO LOAD DATES ACCORDING TO THE REPORT ID

    Private Sub DateLoad()
        ' Any failing statement, such as a stored date that cannot be converted, is skipped and
        ' the method carries on, so a picker can keep its earlier value.
        On Error Resume Next
        Dim l As Integer
        ' An empty date filter means the report has no date range: the date group and the apply
        ' panel are hidden and FromDate/ToDate are not touched.
        If m_DateFilter = "" Then
            grpDate.Visible = False
            pnlApplyFilter.Visible = False
            Exit Sub
        End If


        ' Only the query-side formats differ: a connection string containing "SQL" in any case
        ' gets ISO yyyy-MM-dd text, and any other connection gets MM/dd/yy dates and dd/MM/yyyy
        ' date-times.
        If InStr(UCase(Con.ConnectionString), "SQL") Then
            DspDtFormt = "dd/MM/yyyy"
            RtDtFormt = "yyyy-MM-dd"
            DspDtTimeFormt = "dd/MM/yyyy h:mm:ss tt"
            RtDtTimeFormt = "yyyy-MM-dd HH:mm:ss"
        Else
            DspDtFormt = "dd/MM/yyyy"
            RtDtFormt = "MM/dd/yy"
            DspDtTimeFormt = "dd/MM/yyyy h:mm:ss tt"
            RtDtTimeFormt = "dd/MM/yyyy HH:mm:ss"
        End If


        grpDate.Visible = True
        pnlApplyFilter.Visible = True
        ' The on-date check box is usable only for time filters, and each load resets it to
        ' unchecked.
        chkondt.Enabled = False

        If m_TimeFilter Then
            chkondt.CheckState = CheckState.Unchecked
            chkondt.Enabled = True
        End If

        LoadMonthCombo()
        Call LoadCustomCombo()
        ' A linked report stops here, so its pickers, FromDate/ToDate and the as-on layout keep
        ' whatever values they already have.
        If m_I_Am_LinkedReport Then Exit Sub

        ' The recordset is held as Object, so Open, EOF and Fields are late-bound calls.
        Dim rstCustomDate As Object = New ADODB.Recordset

        ' The SQL form casts mrff_column to varchar so that it compares as text with
        ' mrb_date_filter; both queries return the filter row for the column named as the report's
        ' date filter.
        If InStr(Con.ConnectionString, "SQL") Then
            rstCustomDate.Open("select mrff_column,mrff_value from med_report_base ,med_report_field_filter where mrb_date_filter = cast(mrff_column as varchar) and mrb_id = mrff_report_id and mrff_report_id = " & ReportID, Con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Else
            rstCustomDate.Open("select mrff_column,mrff_value from med_report_base ,med_report_field_filter where mrb_date_filter = mrff_column and mrb_id = mrff_report_id and mrff_report_id = " & ReportID, Con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        End If

        If Not rstCustomDate.EOF Then
            ' l is the position of "AND" after datequalifier is removed and the text is
            ' upper-cased; when it is 0 (no "AND"), the pickers keep their values. For
            ' "'01/04/2024' AND '31/03/2025'", l is 14.
            l = InStr(UCase(Replace((rstCustomDate.Fields("mrff_value").Value), datequalifier, "")), "AND")
            If l Then
                If IsTime Then
                    ' Both halves take l-1 characters, from the left and from the right, so the
                    ' split lands correctly only when the From and To parts have the same length.
                    ' With l = 14, Left gives "'01/04/2024' " and Right gives " '31/03/2025'", and
                    ' then the quotes are removed.
                    Me.FromDTPicker.Value = Replace(Strings.Left(UCase(Replace(rstCustomDate.Fields("mrff_value").Value, datequalifier, "")), l - 1), "'", "")
                    Me.ToDTPicker.Value = Replace(Strings.Right(UCase(Replace(rstCustomDate.Fields("mrff_value").Value, datequalifier, "")), l - 1), "'", "")
                Else
                    Me.FromDTPicker.Value = CDate(Strings.Left(Replace(rstCustomDate.Fields("mrff_value").Value, datequalifier, ""), l - 1))
                    Me.ToDTPicker.Value = Strings.Right(UCase(Replace(rstCustomDate.Fields("mrff_value").Value, datequalifier, "")), l - 1)
                End If
            End If
        Else
            ' No stored filter row: both pickers start at the current moment for time filters, or
            ' at today's date otherwise, and SetDate is told which case applies.
            If m_TimeFilter Then
                FromDTPicker.Value = Now
                ToDTPicker.Value = Now
                SetDate(True)
            Else
                FromDTPicker.Value = Today
                ToDTPicker.Value = Today
                SetDate(False)
            End If
        End If

        ' With Apply selected, the range is kept as dd-MMM-yyyy text such as 01-Apr-2024;
        ' otherwise both strings are empty.
        Select Case rbtnApply.Checked
            Case True
                FromDate = Format(FromDTPicker.Value, "dd-MMM-yyyy")
                ToDate = Format(ToDTPicker.Value, "dd-MMM-yyyy")
            Case False
                FromDate = ""
                ToDate = ""
        End Select

        ' An as-on report needs a single date: the From picker and its label are hidden, and the
        ' To picker and its label move up into their place.
        If m_DateAsOn = 1 Then
            FromDTPicker.Visible = False
            Label3.Visible = False
            Label4.Top = Label3.Top
            ToDTPicker.Top = FromDTPicker.Top
        End If

    End Sub

    ' 'FUNCTIONALITY ON TO SELECT THE CONTROL TEXT BOX IS ON FOCUS

    Private Sub CmbMonth_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbMonth.GotFocus
        ' The combo turns pink while it has focus; LostFocus sets it back to white.
        With CmbMonth
            .BackColor = Color.LightPink
        End With
    End Sub


    Private Sub CmbMonth_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles CmbMonth.KeyDown

        ' Enter or Tab moves on to the period combo, continuing the chain that starts at
        ' txtNumbDays.
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Tab Then
            cmbCustom.Focus()
        End If

    End Sub

    Private Sub CmbMonth_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbMonth.LostFocus
        With CmbMonth
            .BackColor = Color.White
        End With
    End Sub

    '    'CHANGE THE FROM AND TO DATE WHEN MONTH WILL BE CHANGE
    Private Sub CmbMonth_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbMonth.SelectedIndexChanged
        ' sMonth is the upper-case month name, which is later put straight into the date text.
        Dim sYear As Integer, sMonth = CmbMonth.Text

        ' Index 0 is the Custom Date item, and leaving the pickers alone there lets the user type
        ' any range.
        If CmbMonth.SelectedIndex = 0 Or LCase(CmbMonth.SelectedText) = "custom date" Then Exit Sub

        ' Indexes 1-3 (January to March) fall in the calendar year after the April that began the
        ' current financial year, so the year runs April to March. For example, picking FEBRUARY in
        ' May 2024 or in March 2025 gives 01/02/2025 to 28/02/2025.
        If CmbMonth.SelectedIndex < 4 Then
            sYear = Today.AddMonths(-3).Year + 1
        Else
            sYear = Today.AddMonths(-3).Year
        End If

        ' Resets the period combo to its first item before the month range is written.
        cmbCustom.SelectedIndex = 0

        ' Builds text such as "2025/FEBRUARY/01" for CDate, so the month name must parse under the
        ' current culture.
        FromDTPicker.Value = CDate(sYear & "/" & sMonth & "/01")
        ' The last day is the first of the next month minus one day: 01/02/2025 gives 01/03/2025,
        ' then 28/02/2025; in 2028 the same steps give 29/02/2028.
        ToDTPicker.Value = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 1, FromDTPicker.Value))

    End Sub

    ''' <summary>
    ''' Same pink-on-focus, white-on-leave highlight as the month combo.
    ''' </summary>
    Private Sub txtNumbDays_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNumbDays.GotFocus
        With txtNumbDays
            .BackColor = Color.LightPink
        End With
    End Sub
    Private Sub txtNumbDays_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtNumbDays.KeyDown
        ' when the cursor is in the text box numbdays and pressed tab or enter the control passes to cmbmonth
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Tab Then
            CmbMonth.Focus()
        End If
    End Sub

    ' '      'HANDLE NUMBER OF DAYS COMBO
    Private Sub LoadCustomCombo()
        ' The period names are fixed and index 0 ("Today") is selected after each reload.
        With cmbCustom
            .Items.Clear()
            .Items.Add("Today")
            .Items.Add("Yesterday")
            .Items.Add("This week")
            .Items.Add("Last week")
            .Items.Add("This month")
            .Items.Add("Last month")
            .Items.Add("First Six Month")
            .Items.Add("Second Six Month")
            .Items.Add("This year")

            .SelectedIndex = 0
        End With
    End Sub

    ' '     'RETURN ORIGNAL BACK COLOR ON LOST FOCUS
    Private Sub txtNumbDays_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNumbDays.LostFocus
        With txtNumbDays
            .BackColor = Color.White
        End With
    End Sub

    ''' <summary>
    ''' Val reads the leading number, and the range is that many days back to today: "7" gives
    ''' today-7 to today, "3abc" counts as 3, blank or non-numeric text gives 0 (both pickers
    ''' today), and "-5" puts From five days after today.
    ''' </summary>
    Private Sub txtNumbDays_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNumbDays.TextChanged
        'To DATE 
        ToDTPicker.Value = Today

        ' FROM DATE 
        FromDTPicker.Value = DateAdd(DateInterval.Day, -Val(txtNumbDays.Text), Today)

    End Sub

    ''' <summary>
    ''' Only the form's direct child controls are switched, so nested controls follow their
    ''' container; the control named grdFilter keeps its visibility. Name and Visible are read
    ''' through late binding on Object.
    ''' </summary>
    Private Sub SetVisible(ByVal mVisible As Boolean)
        Dim Obj As Object

        For Each Obj In Me.Controls
            If Not Obj.name = "grdFilter" Then
                Obj.visible = mVisible
            End If
        Next

    End Sub

#Region "load from main"
    ''' <summary>
    ''' The steps run in a fixed order with the form hidden; DoEvents lets the window repaint
    ''' between the longer steps.
    ''' </summary>
    Public Sub LoadReport(ByVal rptId As Integer)
        SetVisible(False)

        ReportID = rptId

        ' Fills only blank or null default titles with the current title, so defaults that are
        ' already set are kept; Val turns the id into numeric text.
        ExecuteQry("Update med_report_field Set mrf_title_default = mrf_title where mrf_report_id = " & CStr(Val(ReportID)) & " and isnull(mrf_title_default,'') = ''")


        LoadBaseProperties()
        DateLoad()
        Application.DoEvents()
        CreateReportSql(rptId)
        Application.DoEvents()
        LoadFilters(0)
        Application.DoEvents()
        ' lblTime and lblTime1 are stamped just before and just after DesignQueries, so together
        ' they bracket how long it ran.
        lblTime.Text = Now
        DesignQueries("")

        lblTime1.Text = Now

        SetVisible(True)
        DesignForm()

        Me.Text = m_ReportName
        ' The linked-report flag is cleared only after a full load has finished.
        I_Am_LinkedReport = False
    End Sub

    ''' <summary>
    ''' Looks for default titles that more than one field of the report shares. If any are shared,
    ''' every field's default is reset to its current title; otherwise only blank defaults are
    ''' filled. Errors are shown in a message box.
    ''' </summary>
    Public Sub CheckFor_DefaultTitles()
        Try
            Using Cn
                Cn = New SqlClient.SqlConnection

                Cn.ConnectionString = ConStr

                Cn.Open()
                rCmd = New SqlClient.SqlCommand


                rCmd.Connection = Cn
                rCmd.CommandType = CommandType.Text
                rCmd.CommandText = "Select mrf_title_default,count(mrf_title_default) from med_report_field where mrf_report_id = " & CStr(Val(ReportID)) & " and isnull(mrf_title_default,'') <> '' group by mrf_title_default having Count(mrf_title_default) > 1"

                rDr = rCmd.ExecuteReader
                If rDr.HasRows Then
                    ExecuteQry("Update med_report_field Set mrf_title_default = mrf_title where mrf_report_id = " & CStr(Val(ReportID)) & "")
                    ' Leaving inside the Using block still disposes the connection.
                    Exit Sub
                End If

                ExecuteQry("Update med_report_field Set mrf_title_default = mrf_title where mrf_report_id = " & CStr(Val(ReportID)) & " and isnull(mrf_title_default,'') = ''")

            End Using
        Catch myEx As Exception
            MsgBox(myEx.Message)
        End Try

    End Sub

#End Region

    Private Sub tbrRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbrRemove.Click
        ShowCommonForm(frmCommon.PropertyType.ColumnRemove)
    End Sub

    ''' <summary>
    ''' Each panel is about one fifth of the form width minus a margin. A 1000-pixel form gives 175,
    ''' 175, 175, 190 and 160. RowCnt defaults to 0 when not passed.
    ''' </summary>
    Private Sub SetStatusbar(Optional ByVal RowCnt As Long = 0)

        With stsbarRecords
            .Text = "Total Records : " & RowCnt
            .Width = (Me.Width / 5) - 25
            .TextAlign = ContentAlignment.BottomLeft
        End With

        With stsbarAccRecords
            .Text = "Account Records"
            .Width = (Me.Width / 5) - 25
            .TextAlign = ContentAlignment.BottomLeft
        End With

        With stsbarUser
            .Text = ""
            .Width = (Me.Width / 5) - 25
            .TextAlign = ContentAlignment.BottomLeft
        End With

        With stsbarDateTime
            ' Shows the weekday name, then today's date, then the current date and time.
            .Text = System.Enum.GetName(GetType(DayOfWeek), Today.DayOfWeek) & " : " & Today & " : " & Now
            .Width = (Me.Width / 5) - 10
            .TextAlign = ContentAlignment.BottomLeft
        End With

        With stsbarProcess
            .Text = "Process : "
            .Width = (Me.Width / 5) - 40

            .TextAlign = ContentAlignment.BottomRight
        End With


    End Sub

    Private Sub tbrHide_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbrHide.Click
        grdReport.ShowColumnChooser()
    End Sub

    Private Sub tbrExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbrExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Header-icon filtering and the filter row are kept exclusive: checking one unchecks the
    ''' other, and unchecking either turns row filtering off for the whole grid.
    ''' </summary>
    Private Sub mnuColumnFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuColumnFilter.Click
        Dim myObj As Infragistics.Win.UltraWinGrid.UltraGridOverride
        Try
            myObj = grdReport.DisplayLayout.Override
            If mnuColumnFilter.CheckState = CheckState.Checked Then
                If mnuRowFilter.CheckState = CheckState.Checked Then
                    mnuRowFilter.Checked = False
                End If
                myObj.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True
                myObj.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.HeaderIcons
                myObj.RowFilterAction = Infragistics.Win.UltraWinGrid.RowFilterAction.Default
            Else
                myObj.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.False
            End If
            myObj = Nothing
        Catch myEx As Exception
            MsgBox(myEx.Message)
        End Try
    End Sub

    Private Sub mnuRowFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRowFilter.Click
        Dim myObj As Infragistics.Win.UltraWinGrid.UltraGridOverride
        Try
            myObj = grdReport.DisplayLayout.Override
            If mnuRowFilter.CheckState = CheckState.Checked Then
                If mnuColumnFilter.CheckState = CheckState.Checked Then
                    mnuColumnFilter.Checked = False
                End If
                myObj.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True
                myObj.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
                ' Rows that fail the filter row are hidden rather than only marked.
                myObj.RowFilterAction = Infragistics.Win.UltraWinGrid.RowFilterAction.HideFilteredOutRows
            Else
                myObj.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.False
            End If
            myObj = Nothing
        Catch myEx As Exception
            MsgBox(myEx.Message)
        End Try
    End Sub

    Private Sub mnuGroupby_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuGroupby.Click
        Dim myObj As Infragistics.Win.UltraWinGrid.UltraGridLayout
        Try
            myObj = grdReport.DisplayLayout
            ' A checked item means the group-by box is hidden.
            If mnuGroupby.CheckState = CheckState.Checked Then
                myObj.GroupByBox.Hidden = True
            Else
                myObj.GroupByBox.Hidden = False
            End If
            myObj = Nothing
        Catch myEx As Exception
            MsgBox(myEx.Message)
        End Try
    End Sub

    Private Sub tbrPrinterSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbrPrinterSettings.Click
        ShowCommonForm(frmCommon.PropertyType.PrintHide)

    End Sub

    Private Sub FieldFormattersToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FieldFormattersToolStripMenuItem.Click
        ShowCommonForm(frmCommon.PropertyType.Formatter)
    End Sub

    Private Sub AverageColumnsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AverageColumnsToolStripMenuItem.Click
        ShowCommonForm(frmCommon.PropertyType.SetAverage)
    End Sub

    Private Sub CashDenominationsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CashDenominationsToolStripMenuItem.Click
        ShowCommonForm(frmCommon.PropertyType.ShowDenomination)
    End Sub

    Private Sub ShowTotalToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowTotalToolStripMenuItem.Click
        ShowCommonForm(frmCommon.PropertyType.ShowTotal)

    End Sub

    Private Sub ShowGroupTotalToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowGroupTotalToolStripMenuItem.Click
        ShowCommonForm(frmCommon.PropertyType.ShowGroupTotal)
    End Sub

    Private Sub ChangeColumnNameToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChangeColumnNameToolStripMenuItem.Click
        ShowCommonForm(frmCommon.PropertyType.ChangeFieldsCaption)
    End Sub

    Private Sub HideGroupTotalToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HideGroupTotalToolStripMenuItem.Click
        ShowCommonForm(frmCommon.PropertyType.HideGroupTotal)
    End Sub

    Private Sub HideSerialNoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HideSerialNoToolStripMenuItem.Click
        ' A ticked item hides the numbers.
        Call ShowSerialNo(Not HideSerialNoToolStripMenuItem.Checked)
    End Sub
    ''' <summary>
    ''' Row selectors serve as serial numbers showing each row's index, and the menu tick is kept in
    ''' step (ticked means hidden). RowSelectorStyle is set twice, so WindowsXPCommand is the style
    ''' in effect.
    ''' </summary>
    Private Sub ShowSerialNo(ByVal ShowSno As Boolean)
        Dim myObj As Infragistics.Win.UltraWinGrid.UltraGridOverride

        Try
            myObj = grdReport.DisplayLayout.Override
            myObj.RowSelectors = Infragistics.Win.DefaultableBoolean.True
            If Not ShowSno Then
                myObj.RowSelectors = Infragistics.Win.DefaultableBoolean.False
            End If
            HideSerialNoToolStripMenuItem.Checked = Not ShowSno
            myObj.RowSelectorNumberStyle = Infragistics.Win.UltraWinGrid.RowSelectorNumberStyle.RowIndex
            myObj.RowSelectorStyle = Infragistics.Win.HeaderStyle.Standard
            myObj.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.SeparateElement
            myObj.RowSelectorStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
            myObj.RowSelectorAppearance.BorderColor = Color.White
            myObj.RowSelectorAppearance.BorderColor2 = Color.White
            myObj.RowSelectorWidth = 50

            myObj = Nothing
        Catch myEx As Exception
            MsgBox(myEx.Message)
        End Try

    End Sub

    Private Sub FreezeOptionsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FreezeOptionsToolStripMenuItem.Click
        ' CheckState converts to Boolean: Unchecked (0) gives False, and Checked or Indeterminate
        ' gives True.
        grdReport.DisplayLayout.UseFixedHeaders = FreezeOptionsToolStripMenuItem.CheckState
    End Sub

    Private Sub LOVCustomizerToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LOVCustomizerToolStripMenuItem.Click
        ShowCommonForm(frmCommon.PropertyType.LovCustomizer)
    End Sub

    Private Sub ContributionPercentageToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContributionPercentageToolStripMenuItem.Click
        ShowCommonForm(frmCommon.PropertyType.ContributionPercentage)
    End Sub

    Private Sub CustomFilterToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CustomFilterToolStripMenuItem.Click

        Dim dialog As New Infragistics.Win.UltraWinGrid.CustomRowFiltersDialog(Me.grdReport)
        Dim filterColumn As Infragistics.Win.UltraWinGrid.UltraGridColumn
        Dim filter As Infragistics.Win.UltraWinGrid.ColumnFilter


        ' The dialog always opens on the filter of the first column of the first band; the user
        ' picks other columns inside it.
        filterColumn = grdReport.DisplayLayout.Bands(0).Columns(0)
        filter = grdReport.Rows.ColumnFilters(filterColumn)

        dialog.ShowDialog(filter, Me.grdReport.Rows)

    End Sub

    Private Sub mnuRelatedReports_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRelatedReports.Click
        ' Each click opens a new modeless window tied to the current report.
        Dim tfrmRelateReports As New frmRelateReports
        tfrmRelateReports.RR_ReportID = ReportID

        tfrmRelateReports.Show()
    End Sub
    ''' <summary>
    ''' The menu tick follows the flag. When on, columns stretch to fill the grid width; when off,
    ''' auto-fit stops and each first-band column goes back to its default width.
    ''' </summary>
    Private Sub fn_EnableFullScreen(ByVal mFullScreen As Boolean)
        mnuEnableFullScreen.Checked = mFullScreen
        If mFullScreen Then
            grdReport.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns
        Else
            grdReport.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.None
            For Each iCol In grdReport.DisplayLayout.Bands(0).Columns
                iCol.ResetWidth()
            Next
        End If
    End Sub
    Private Sub mnuEnableFullScreen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEnableFullScreen.Click
        ' CheckState is passed where a Boolean is expected, so Checked gives True.
        fn_EnableFullScreen(mnuEnableFullScreen.CheckState)
    End Sub

    Private Sub mnuAuthorize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAuthorize.Click

        Dim tfrmauthorize As New frmAuthorize
        tfrmauthorize.Auth_ReportID = ReportID
        ' frmAuthorize is used for two modes, and Auth_Tag chooses between "Authorization" here
        ' and "UserNotes" below.
        tfrmauthorize.Auth_Tag = "Authorization"
        tfrmauthorize.Show()
    End Sub

    Private Sub mnuUserNote_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUserNote.Click

        Dim tfrmauthorize As New frmAuthorize
        tfrmauthorize.Auth_ReportID = ReportID
        tfrmauthorize.Auth_Tag = "UserNotes"
        tfrmauthorize.Show()
    End Sub

    ''' <summary>
    ''' Each call opens a new modeless frmCommon window. The window is given the screen to show,
    ''' this form as its parent, and the report id, and many menu handlers call this one method.
    ''' </summary>
    Private Sub ShowCommonForm(ByVal sColChooserNo As frmCommon.PropertyType)
        Dim tfrmCommon As New frmCommon
        tfrmCommon.MyColChooserScreen = sColChooserNo
        tfrmCommon.MyParent = Me
        tfrmCommon.Com_ReportId = ReportID
        tfrmCommon.Show()

    End Sub

End Class
