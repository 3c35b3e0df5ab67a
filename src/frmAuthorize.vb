' A dialog that lists, adds and edits the entries of one report in one of two tables,
' authorization entries or user notes, chosen by Auth_Tag and keyed by Auth_ReportID. The caller
' must set both properties before the form loads, because the Load handler reads them to fill the
' kind list and the grid. Clicking a grid row or arrowing through it calls LoadinTextBoxes, which
' copies that record into txtNotes, cmbKind and lblId. lblId holds the id of the record being
' edited, so saving updates when it is positive and inserts otherwise. After each save the form
' clears its inputs and reloads the grid.
Imports system.Data.SqlClient
Imports Infragistics.Win.UltraWinGrid
Imports System.Data
Imports Infragistics.Shared
Imports Infragistics.Win

Public Class frmAuthorize
    ''' <summary>
    ''' Report id used in the WHERE clause of every select and update and as the report column of
    ''' every insert; it is untyped here but stored in a Long field.
    ''' </summary>
    Public Property Auth_ReportID()
        Get
            Auth_ReportID = my_RptId
        End Get
        Set(ByVal value)
            my_RptId = value
        End Set
    End Property

    ''' <summary>
    ''' Only the exact strings "Authorization" and "UserNotes" are matched anywhere in the form; any
    ''' other value leaves the kind list empty and the select text empty.
    ''' </summary>
    Public Property Auth_Tag()
        Get
            Auth_Tag = my_Tag
        End Get
        Set(ByVal value)
            my_Tag = value
        End Set
    End Property

    Dim my_RptId As Long
    Dim my_Tag As String
    Dim iRow As Infragistics.Win.UltraWinGrid.UltraGridRow

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Rebuilds the kind choices for the current tag; ClearData also calls it to reset the choice
    ''' after a save.
    ''' </summary>
    Private Sub LoadCombo()
        With Me.cmbKind
            .Items.Clear()
            If my_Tag = "Authorization" Then
                .Items.Add("Left")
                .Items.Add("Right")
                .Items.Add("Center")
            ElseIf my_Tag = "UserNotes" Then
                .Items.Add("Suggestion")
                .Items.Add("Observation")
                .Items.Add("Actionable")
            End If

            ' Preselects the first kind so a new entry has a default, for example "Left" under
            ' Authorization or "Suggestion" under UserNotes.
            .SelectedIndex = 0
        End With
    End Sub

    ''' <summary>
    ''' Fills the grid with every entry of the report, and runs at load and again after each save.
    ''' </summary>
    Private Sub LoadAuthorizeData()
        Dim sSql As String
        Try
            Using Cn
                cn = New SqlConnection

                With Cn
                    .ConnectionString = ConStr
                    .Open()

                    sSql = ""
                    If my_Tag = "Authorization" Then
                        ' The aliases Description, Alignment and Kind are the column keys
                        ' grdAuthorize_InitializeLayout keeps visible; the id columns keep their
                        ' table names because LoadinTextBoxes reads them by those keys.
                        sSql = "Select MRA_Report_id,MRA_Authorize_id,MRA_Authorize_Desc Description,MRA_Authorize_Date,MRA_Authorize_Type Alignment,TS from Med_Report_Authorize Where MRA_Report_id = " & Val(my_RptId) & ""
                    ElseIf my_Tag = "UserNotes" Then
                        sSql = "Select MRU_USERNOTE_ID,Mru_UserNote_Desc Description,Mru_UserNote_Type Kind from Med_Report_UserNote where Mru_Report_id = " & Val(my_RptId) & ""
                    End If
                    rDa = New SqlDataAdapter(sSql, Cn)
                    rDs = New DataSet
                    rDa.Fill(rDs)

                    ' Setting the data source raises InitializeLayout, which applies the styling
                    ' and hides the columns.
                    grdAuthorize.DataSource = rDs
                    ' When the report has no entries, a blank row is added so the grid still shows
                    ' a row.
                    If rDs.Tables(0).Rows.Count <= 0 Then
                        grdAuthorize.DisplayLayout.Bands(0).AddNew()
                    End If
                End With
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub frmAuthorize_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' KeyPreview on the form lets this run even when a child
        ' control has focus.
        If e.KeyValue = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' The kind list is filled before the data so cmbKind already has a default when the grid
    ''' appears.
    ''' </summary>
    Private Sub frmAuthorize_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        LoadCombo()
        LoadAuthorizeData()
    End Sub

    ''' <summary>
    ''' White cell and row borders give the grid a borderless look, and the active row is shown in
    ''' light pink.
    ''' </summary>
    Private Sub Cell_Row_Appearances()
        With Me.grdAuthorize.DisplayLayout.Override
            .CellAppearance.BorderAlpha = Infragistics.Win.Alpha.Transparent
            .CellAppearance.BorderColor = Color.White
            .CellAppearance.BorderColor2 = Color.White
            .RowAppearance.BorderColor = Color.White
            .RowAppearance.BorderColor2 = Color.White
            .ActiveRowAppearance.BackColor = Color.LightPink
        End With
    End Sub

    Private Sub HeaderAppearances()
        With Me.grdAuthorize.DisplayLayout.Override
            .HeaderAppearance.FontData.Bold = DefaultableBoolean.True
            .HeaderAppearance.ForeColor = Color.Black
            .HeaderAppearance.TextHAlign = Infragistics.Win.HAlign.Center
            .HeaderAppearance.TextVAlign = Infragistics.Win.VAlign.Middle
            .HeaderStyle = Infragistics.Win.HeaderStyle.WindowsVista
            .RowSelectors = DefaultableBoolean.False

            ' Columns are resized to fill the grid width, and rows grow to fit multi-line text.
            Me.grdAuthorize.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns

            Me.grdAuthorize.DisplayLayout.Override.RowSizing = UltraWinGrid.RowSizing.AutoFree
            Me.grdAuthorize.DisplayLayout.Override.CellMultiLine = DefaultableBoolean.True
            ' A click selects the whole row, and that click also triggers LoadinTextBoxes.
            .CellClickAction = CellClickAction.RowSelect
        End With
    End Sub

    Private Sub grdAuthorize_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdAuthorize.Click
        LoadinTextBoxes()
    End Sub

    Private Sub grdAuthorize_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles grdAuthorize.InitializeLayout
        Dim colLayout As Infragistics.Win.UltraWinGrid.UltraGridColumn
        Try
            Cell_Row_Appearances()

            HeaderAppearances()

            ' Only the three aliased text columns stay visible and read-only, so the grid itself
            ' is never edited. Every other column, ids and dates included, is hidden but stays in
            ' the row for lookups.
            For Each colLayout In e.Layout.Bands(0).Columns
                With colLayout
                    Select Case .Key
                        Case "Description", "Alignment", "Kind"
                            .CellActivation = Activation.NoEdit
                        Case Else
                            .Hidden = True
                    End Select
                End With
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Switches the whole grid's font. ClearData unchecks the box after each save, which brings
    ''' back the default font.
    ''' </summary>
    Private Sub chkUnicode_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUnicode.CheckedChanged
        If chkUnicode.CheckState = CheckState.Checked Then
            grdAuthorize.DisplayLayout.Appearance.FontData.Name = "Arial Unicode MS"
        Else
            grdAuthorize.DisplayLayout.Appearance.FontData.Name = "Microsoft Sans Serif"
        End If

    End Sub

    ''' <summary>
    ''' Checks the input, writes the entry, then clears and reloads. Blank or whitespace-only notes
    ''' and an empty kind stop the save with a message.
    ''' </summary>
    Private Sub SaveAutorizeData()
        Dim strsSql As String = ""

        Try
            If Trim(txtNotes.Text) = "" Then
                MsgBox("No Data to Save", MsgBoxStyle.Critical)
                Exit Sub
            End If

            If cmbKind.Text = "" Then
                MsgBox("Please Select any Kind", MsgBoxStyle.Critical)
                Exit Sub
            End If

            Using Cn
                Cn = New SqlConnection

                With Cn
                    .ConnectionString = ConStr
                    .Open()

                    If my_Tag = "Authorization" Then
                        ' Val("") is 0, so after ClearData or on a fresh form the save inserts; a
                        ' positive id from a loaded row updates that row.
                        If Val(lblId.Text) > 0 Then
                            strsSql = ""
                            ' Single quotes are doubled so note text containing an apostrophe
                            ' stays inside the SQL string literal. Only the description, the type
                            ' and the timestamp change; the original date is kept.
                            strsSql = "Update Med_Report_Authorize Set MRA_Authorize_Desc = '" & Replace(txtNotes.Text, "'", "''") & "',MRA_Authorize_Type = '" & Replace(cmbKind.Text, "'", "''") & "',ts = getdate() where MRA_Report_id = " & my_RptId & " and MRA_Authorize_id = " & Val(lblId.Text) & ""
                            ExecuteQry((strsSql))
                        Else
                            ' The insert is built in two parts, the report id, dates and new id
                            ' first and the quoted text values second, then joined for ExecuteQry.
                            strsSql = "Insert Into Med_Report_Authorize (MRA_Report_id,MRA_Authorize_Date,TS,MRA_Authorize_id,MRA_Authorize_Desc,MRA_Authorize_Type) Values ( " & my_RptId & ",getdate(),getdate(), " & GenerateId() & ","
                            Dim strValues As String = ""
                            strValues = "'" & Replace(txtNotes.Text, "'", "''") & "','" & Replace(cmbKind.Text, "'", "''") & "')"
                            ExecuteQry((strsSql & strValues))
                        End If

                    ElseIf my_Tag = "UserNotes" Then
                        If Val(lblId.Text) > 0 Then
                            strsSql = ""
                            strsSql = "Update Med_Report_UserNote Set Mru_UserNote_Desc = '" & Replace(txtNotes.Text, "'", "''") & "',Mru_UserNote_Type = '" & Replace(cmbKind.Text, "'", "''") & "',ts = getdate() where  Mru_Report_id = " & my_RptId & " and Mru_UserNote_id = " & Val(lblId.Text) & ""
                            ExecuteQry((strsSql))
                        Else
                            strsSql = ""
                            strsSql = "Insert Into Med_Report_UserNote (Mru_Report_id,Mru_UserNote_Date,TS,Mru_UserNote_id,Mru_UserNote_Desc,Mru_UserNote_Type) Values ( " & my_RptId & ",getdate(),getdate()," & GenerateId() & ","
                            Dim strValues As String = ""
                            strValues = "'" & Replace(txtNotes.Text, "'", "''") & "','" & Replace(cmbKind.Text, "'", "''") & "')"
                            ExecuteQry((strsSql & strValues))
                        End If

                    End If

                    ' Clearing before the reload empties lblId, so the next save is an insert
                    ' unless a row is selected again.
                    Me.ClearData()

                    LoadAuthorizeData()
                    Me.cmbKind.Focus()
                End With
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        SaveAutorizeData()
    End Sub

    ''' <summary>
    ''' Builds the new id as the table-wide maximum plus one, across all reports. For example, a
    ''' maximum of 41 gives 42, and an empty table gives 0+1, which is 1. Any tag other than
    ''' "Authorization" uses the user-note table.
    ''' </summary>
    Private Function GenerateId() As Long
        If my_Tag = "Authorization" Then
            GenerateId = GetValueFromTbl("Select isnull(max(MRA_AUTHORIZE_ID),0)+1 from Med_Report_Authorize")
        Else
            GenerateId = GetValueFromTbl("Select isnull(max(MRU_USERNOTE_ID),0)+1 from Med_Report_UserNote")
        End If
    End Function

    ''' <summary>
    ''' Reads the hidden id of the grid's active row, queries that record again for the same report,
    ''' and copies its id, text and kind into the edit controls.
    ''' </summary>
    Private Sub LoadinTextBoxes()
        Dim sSql As String
        Try
            Using Cn
                Cn = New SqlConnection

                With Cn
                    .ConnectionString = ConStr
                    .Open()

                    sSql = ""
                    If my_Tag = "Authorization" Then
                        ' Val turns an empty id cell, such as the one in the blank row, into 0.
                        sSql = "Select MRA_Authorize_id,MRA_Authorize_Desc ,MRA_Authorize_Type from Med_Report_Authorize Where MRA_Report_id = " & Val(my_RptId) & " and MRA_Authorize_id = " & Val(grdAuthorize.ActiveRow.Cells("MRA_Authorize_id").Text) & ""
                    ElseIf my_Tag = "UserNotes" Then
                        sSql = "Select MRU_USERNOTE_ID,Mru_UserNote_Desc,Mru_UserNote_Type from Med_Report_UserNote where Mru_Report_id = " & Val(my_RptId) & " and MRU_USERNOTE_ID = " & Val(grdAuthorize.ActiveRow.Cells("MRU_USERNOTE_ID").Text) & ""
                    End If

                    If my_Tag = "Authorization" Then
                        rCmd = New SqlCommand
                        rCmd.CommandText = sSql
                        rCmd.Connection = Cn

                        rDr = rCmd.ExecuteReader
                        If rDr.HasRows Then
                            ' The filter is on both report and id, so at most the matching record
                            ' is copied; if several rows came back, the last one read would win.
                            Do While rDr.Read
                                lblId.Text = rDr.Item("MRA_Authorize_id").ToString
                                txtNotes.Text = rDr.Item("MRA_Authorize_Desc").ToString
                                ' Assigning Text can put a stored type into the combo even if it
                                ' is not one of the listed items.
                                cmbKind.Text = rDr.Item("MRA_Authorize_Type").ToString

                            Loop
                        Else
                            ' With no match, lblId becomes "0", which SaveAutorizeData treats as a
                            ' new entry.
                            lblId.Text = "0"
                        End If
                    ElseIf my_Tag = "UserNotes" Then

                        rCmd = New SqlCommand
                        rCmd.CommandText = sSql
                        rCmd.Connection = Cn

                        rDr = rCmd.ExecuteReader
                        If rDr.HasRows Then
                            Do While rDr.Read
                                lblId.Text = rDr.Item("MRU_USERNOTE_ID").ToString
                                txtNotes.Text = rDr.Item("Mru_UserNote_Desc").ToString
                                cmbKind.Text = rDr.Item("Mru_UserNote_Type").ToString

                            Loop
                        Else
                            lblId.Text = "0"
                        End If
                    End If
                End With
            End Using

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' This uses KeyUp rather than KeyDown so the active row has already moved when Up or Down is
    ''' released, and the text boxes follow the newly selected row.
    ''' </summary>
    Private Sub grdAuthorize_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdAuthorize.KeyUp
        If e.KeyValue = Keys.Down Then
            LoadinTextBoxes()
        ElseIf e.KeyValue = Keys.Up Then
            LoadinTextBoxes()
        End If
    End Sub

    ''' <summary>
    ''' Resets the edit area after a save. The empty lblId makes the next save an insert, and
    ''' LoadCombo puts the kind back to its first item.
    ''' </summary>
    Private Sub ClearData()
        txtNotes.Clear()
        chkUnicode.CheckState = CheckState.Unchecked
        lblId.Text = ""
        LoadCombo()
    End Sub

    Private Sub cmbKind_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbKind.KeyDown
        ' Enter moves focus to the next control by sending a Tab, so the kind and Unicode choices
        ' can be made from the keyboard alone.
        If e.KeyValue = Keys.Enter Then
            SendKeys.Send("{tab}")
        End If
    End Sub

    Private Sub chkUnicode_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles chkUnicode.KeyDown
        If e.KeyValue = Keys.Enter Then
            SendKeys.Send("{tab}")
        End If
    End Sub
End Class
