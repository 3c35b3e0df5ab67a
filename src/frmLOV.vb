' Shows the rows of a caller's query in a modal grid with checkboxes and returns the ticked rows
' as one string. ShowLOV clears LovFilter and fills a DataSet through ConStr. It opens the dialog
' only when rows come back, and the caller reads LovFilter after ShowLOV returns. In the grid,
' Space or a double-click toggles the Select column. Return builds the result through
' Get_SelectedRecords and closes the form, while Escape on the form closes it with LovFilter
' empty.
Imports System.Data.SqlClient
Public Class frmLOV
    Dim da As SqlClient.SqlDataAdapter
    Dim ds, dsRep As DataSet
    Dim dr As SqlDataReader
    Dim Cmd As SqlCommand
    ''' <summary>
    ''' m_DataType is set by ShowLOV: "N" sends keys out unquoted as numbers, and any other value
    ''' wraps each key in single quotes.
    ''' </summary>
    Dim m_Caption, m_DataType As String
    Dim sp() As String
    Dim mLovFilter As String
    ''' <summary>
    ''' Holds "keys!#%&amp;names" after Return; otherwise an empty string. Example: ticking
    ''' Alpha (key A1) and Beta (key B2) gives
    ''' 'A1','B2'!#%&amp;Alpha,Beta.
    ''' </summary>
    Public Property LovFilter() As String
        Get
            LovFilter = mLovFilter
        End Get
        Set(ByVal Value As String)
            mLovFilter = Value
        End Set
    End Property
    ''' <summary>
    ''' Qry must return the display name in its first column and the key in its last column.
    ''' Example: a query with Name and Code gives the grid columns Name, Code and Select, so
    ''' Columns.Count - 2 = 1 picks Code.
    ''' </summary>
    Public Sub ShowLOV(ByVal Qry As String, ByVal LovCaption As String, Optional ByVal DataType As String = "")
        ' Cleared first so that an empty result, an error or Escape all leave the caller with an
        ' empty string.
        mLovFilter = ""
        Try
            Using Cn
                Cn = New SqlClient.SqlConnection()
                Cn.ConnectionString = ConStr
                Cn.Open()
                da = New SqlClient.SqlDataAdapter(Qry, Cn)
                ds = New DataSet
                da.Fill(ds)
                grdLOV.DataSource = Nothing
                If ds.Tables(0).Rows.Count = 0 Then
                    grdLOV.DataSource = Nothing
                    MessageBox.Show("No Records available")
                Else
                    m_DataType = DataType
                    Me.Text = LovCaption
                    grdLOV.DataSource = ds
                    ' ShowDialog blocks until the form closes, so the connection stays open while
                    ' the user picks, and LovFilter is final when ShowLOV returns.
                    Me.ShowDialog()
                End If
            End Using
            da = Nothing
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub frmLOV_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Character 27 is Escape; closing here skips Get_SelectedRecords, so any ticks are
        ' dropped.
        If Asc(e.KeyChar) = 27 Then
            mLovFilter = ""
            Me.Close()
        End If
    End Sub
    Private Sub frmLOV_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Left and Top come from frmSample's size rather than its position, placing the dialog 15
        ' pixels in from that size's right and bottom.
        Me.Left = frmSample.Width - Me.Width - 15
        Me.Top = frmSample.Height - Me.Height - 15
    End Sub
    Private Sub grdLOV_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles grdLOV.InitializeLayout
        HeaderAppearances()
        Cell_Row_Appearances()
        Me.grdLOV.DisplayLayout.Override.FixedHeaderIndicator = Infragistics.Win.UltraWinGrid.FixedHeaderIndicator.None
        ' Select is an unbound column added at the end of the column collection. VisiblePosition
        ' only moves it to the front on screen, which is why Get_SelectedRecords finds the key at
        ' Count - 2.
        Me.grdLOV.DisplayLayout.Bands(0).Columns.Add("Select").DataType = GetType(System.Boolean)
        Me.grdLOV.DisplayLayout.Bands(0).Columns("Select").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox
        Me.grdLOV.DisplayLayout.Bands(0).Columns("Select").Header.VisiblePosition = 0
        Me.grdLOV.DisplayLayout.Bands(0).Columns("Select").Header.CheckBoxAlignment = Infragistics.Win.UltraWinGrid.HeaderCheckBoxAlignment.Center
        Me.grdLOV.DisplayLayout.Bands(0).Columns("Select").Width = 75
        Me.grdLOV.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False
        Dim objCol As Infragistics.Win.UltraWinGrid.UltraGridColumn

        For Each objCol In e.Layout.Bands(0).Columns
            objCol.Header.Appearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
            objCol.Header.Appearance.TextHAlign = Infragistics.Win.HAlign.Center
            objCol.Header.Appearance.TextVAlign = Infragistics.Win.VAlign.Middle
            ' The first column, which holds the names, gets the widest width.
            If objCol.Index = 0 Then
                objCol.Width = 230
            ElseIf objCol.Index = 0 Then
                objCol.Width = 150
            End If
            ' Every cell is disabled, Select included, so clicks cannot edit it; ticks change only
            ' through Space, a double-click or the header checkbox.
            objCol.CellActivation = Infragistics.Win.UltraWinGrid.Activation.Disabled
        Next
        e.Layout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        e.Layout.Bands(0).Columns("Select").Header.CheckBoxVisibility = Infragistics.Win.UltraWinGrid.HeaderCheckBoxVisibility.Always
    End Sub
    Private Sub grdLOV_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdLOV.KeyDown
        If e.KeyCode = Keys.Space Then
            ' Not True.Equals(...) treats an empty or non-Boolean cell as unticked, so the first
            ' toggle always ticks it.
            grdLOV.DisplayLayout.ActiveRow.Cells("Select").Value = Not True.Equals(grdLOV.DisplayLayout.ActiveRow.Cells("Select").Value)
        ElseIf e.KeyCode = Keys.Return Then
            Get_SelectedRecords()
            grdLOV.DataSource = Nothing
            Me.Close()
        End If
    End Sub
    Private Sub grdLOV_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grdLOV.MouseDoubleClick
        ' A double-click outside any row leaves no active row, and the toggle below needs one.
        If grdLOV.DisplayLayout.ActiveRow Is Nothing Then Exit Sub
        grdLOV.DisplayLayout.ActiveRow.Cells("Select").Value = Not True.Equals(grdLOV.DisplayLayout.ActiveRow.Cells("Select").Value)
    End Sub
    Private Sub Get_SelectedRecords()
        Dim IDs, sNames As String
        IDs = ""
        sNames = ""
        Dim ugr As Infragistics.Win.UltraWinGrid.UltraGridRow
        For Each ugr In grdLOV.Rows
            If ugr.Cells("Select").Value = True Then
                If IDs <> "" Then
                    IDs = IDs & ","
                End If
                If sNames <> "" Then
                    sNames = sNames & ","
                End If
                If m_DataType <> "N" Then
                    ' Text keys are single-quoted with embedded quotes doubled, so key A'1 becomes
                    ' 'A''1' and the list takes the form of SQL string literals.
                    IDs = IDs & "'" & Replace("" & ugr.Cells(grdLOV.DisplayLayout.Bands(0).Columns.Count - 2).Value, "'", "''") & "'"
                Else
                    IDs = IDs & ugr.Cells(grdLOV.DisplayLayout.Bands(0).Columns.Count - 2).Value
                End If

                ' Names come from column 0 and are joined with bare commas, without quoting.
                sNames = sNames & ugr.Cells(0).Value
            End If
        Next
        ' With nothing ticked, the result is just the separator !#%& and not an empty string.
        mLovFilter = IDs & "!#%&" & sNames
    End Sub
    ''' <summary>
    ''' Called from InitializeLayout before any column-level settings are applied.
    ''' </summary>
    Private Sub Cell_Row_Appearances()
        With grdLOV.DisplayLayout.Override
            .CellAppearance.BorderAlpha = Infragistics.Win.Alpha.Transparent
            .CellAppearance.BorderColor = Color.White
            .CellAppearance.BorderColor2 = Color.White
            .RowAppearance.BorderColor = Color.White
            .RowAppearance.BorderColor2 = Color.White
            .CellAppearance.BorderAlpha = Infragistics.Win.Alpha.Transparent
            .ActiveCellAppearance.BackColor = System.Drawing.Color.LightPink
            .AllowRowFiltering = Infragistics.Win.DefaultableBoolean.False
        End With
    End Sub
    Private Sub HeaderAppearances()
        With grdLOV.DisplayLayout.Override
            .HeaderAppearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
            .HeaderAppearance.ForeColor = Color.Black
            .HeaderAppearance.TextHAlign = Infragistics.Win.HAlign.Center
            .HeaderAppearance.TextVAlign = Infragistics.Win.VAlign.Middle
            .HeaderStyle = Infragistics.Win.HeaderStyle.Office2007
            .RowSelectors = Infragistics.Win.DefaultableBoolean.False
            ' Columns are fitted to the grid's width.
            grdLOV.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns
        End With
    End Sub
End Class
