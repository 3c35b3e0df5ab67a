' Holds the report form's printing, preview, export, layout-saving and navigation code, plus the
' search settings class and its enums. ReportParamList fills the shared FromDate and ToDate fields
' from a stored date filter, then from the filter grid, then from the current financial year.
' PrintDoc must run before the grid's print preview so the preview uses its header, footer and
' page styling. SaveSettings writes each grid column's position, width, visibility and grouping
' back to the report's field rows. GridPrint and Paddings write the first rows of the grid to a
' fixed-width text file.
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinGrid.DocumentExport
Imports System.Drawing.Printing

Partial Public Class frmSample
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Search options; by default a search looks in all directions, matches the whole field and
    ''' ignores case, and lookIn starts as Nothing.
    ''' </summary>
    Public Class clsSearchInfo

        Public searchString As String = ""
        Public lookIn As String
        Public searchDirection As SearchDirectionEnum = SearchDirectionEnum.All
        Public searchContent As SearchContentEnum = SearchContentEnum.WholeField
        Public matchCase As Boolean = False

    End Class

    ''' <summary>
    ''' Handler signatures used to pass navigation requests between report forms.
    ''' </summary>
    Public Delegate Sub YearendNavigateToEventHandler(ByVal bPress As Boolean)
    Public Delegate Sub MessageNavigateToEventHandler(ByVal Msg As String, ByVal Length As Integer)
    Public Delegate Sub ViewNavigateToEventHandler(ByVal Rs As ADODB.Recordset)
    Public Delegate Sub RelReportNavigateToEventHandler(ByVal lReportID As Long, ByVal RefWhereCon As String, ByVal RefLink As String)
    Public Delegate Sub ReportNavigateToEventHandler(ByVal MenuID As String, ByVal ReferenceNo As String)

    ''' <summary>
    ''' Opens a second viewer as an MDI child. The same condition serves as both its linking
    ''' condition and its filter, and the viewer is marked as a linked report.
    ''' </summary>
    Private Sub OpenLinkedReport(ByVal myLinkRepId As Long, ByVal myLinkRepCond As String)
        Dim myLinkRep As ReportViewer.frmSample
        myLinkRep = New ReportViewer.frmSample()
        With myLinkRep
            .MdiParent = MdiFrm
            .py_ReportID = myLinkRepId
            .LinkingCondition = myLinkRepCond
            .FilterQry = myLinkRepCond
            .I_Am_LinkedReport = True
            .Show()
        End With

    End Sub

    ''' <summary>
    ''' Does nothing unless both FromDate and ToDate are empty. Errors go to ErrorHandler, which
    ''' leaves any values already set in place.
    ''' </summary>
    Public Sub ReportParamList(ByVal sParamChkList As String)
        Dim Rs As New ADODB.Recordset
        On Error GoTo Errorhandler
        If FromDate = "" And ToDate = "" Then
            Dim varFilterParam, varFilterParamSub As Object
            Dim i, Yr As Integer
            Dim strSQL As String
            strSQL = " select * from med_Report_field_filter Where Mrff_report_id = " & ReportID & " and mrff_column = '" & Replace(ReportDate, "'", "''") & "'"
            Rs = New ADODB.Recordset
            Rs.Open(strSQL, Con, ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockReadOnly)
            Do While Not Rs.EOF
                ' With the qualifier removed, a stored value "A and B" gives FromDate "A", the
                ' text before the first AND, and ToDate "B", the text after the last AND. A later
                ' row overwrites an earlier one.
                FromDate = Trim(Microsoft.VisualBasic.Left(Replace(Rs.Fields("mrff_value").Value, datequalifier, ""), InStr(UCase(Replace(Rs.Fields("mrff_value").Value, datequalifier, "")), "AND") - 1))
                ToDate = Trim(Mid(Replace(Rs.Fields("mrff_value").Value, datequalifier, ""), InStrRev(UCase(Replace(Rs.Fields("mrff_value").Value, datequalifier, "")), "AND") + 3))
                Rs.MoveNext()
            Loop
            Rs.Close()
            ' Filter grid entries are split on "@$^*" and their fields on "!#%&". An entry needs
            ' at least seven fields, and field 6 must contain the date column. Fields 4 and 5 then
            ' replace any range read from the table.
            varFilterParam = Split(FilterGridData, "@$^*")
            For i = 0 To UBound(varFilterParam)
                varFilterParamSub = Split(varFilterParam(i), "!#%&")
                If UBound(varFilterParamSub) > 5 AndAlso InStr(varFilterParamSub(6), ReportDate) <> 0 Then
                    FromDate = Format(varFilterParamSub(4) & "", RtDtFormt)
                    ToDate = Format(varFilterParamSub(5) & "", RtDtFormt)
                End If
            Next i
            ' When neither lookup found a range, the financial year is taken. Month 4 or later
            ' starts the year now; January to March belong to the year that began the previous
            ' April.
            If Month(Today()) > 3 Then
                Yr = Year(Today())
            Else
                Yr = Year(Today()) - 1
            End If
            ' In month 2 of year Y, Yr is Y-1, so the range runs from 1 April Y-1 to 31 March Y.
            If FromDate = "" And ToDate = "" Then
                FromDate = Format(CDate("01/Apr/" & Yr), RtDtFormt)
                ToDate = Format(CDate("31/Mar/" & Yr + 1), RtDtFormt)
            End If
        End If
        Exit Sub
Errorhandler:
        ErrorHandler("OCX", "ReportParamList")
    End Sub

    Private Sub tbrPrintPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbrPrintPreview.Click
        Dim prt As New PrintDocument
        PrintDoc()
        ' PrintDoc runs first so the preview shows its header, footer and margins.
        grdReport.PrintPreview(grdReport.DisplayLayout, UltraPrintDocument1)
    End Sub
    Private Sub PrintDoc()
        UltraPrintDocument1.PrintColorStyle = Infragistics.Win.ColorRenderMode.Color
        ' Bracketed texts such as "[Page #]" are tokens that the print document fills in as it
        ' prints. ReverseTextOnEvenPages swaps the left and right footer texts on even pages.
        UltraPrintDocument1.Header.TextLeft = "[User Name]"
        UltraPrintDocument1.Header.TextCenter = UltraPrintDocument1.DocumentName
        UltraPrintDocument1.Header.TextRight = "[Date Printed]"
        UltraPrintDocument1.Header.BorderStyle = Infragistics.Win.UIElementBorderStyle.Raised
        UltraPrintDocument1.Header.BorderSides = Border3DSide.Bottom

        UltraPrintDocument1.Footer.TextLeft = "[Time Printed]"
        UltraPrintDocument1.Footer.TextRight = "[Page #]"
        UltraPrintDocument1.Footer.ReverseTextOnEvenPages = True

        UltraPrintDocument1.PageBody.Margins.Top = 5
        UltraPrintDocument1.PageBody.Margins.Bottom = 5
        UltraPrintDocument1.PageBody.Appearance.FontData.Name = "courier New"

        UltraPrintDocument1.Page.BorderStyle = Infragistics.Win.UIElementBorderStyle.Raised
        UltraPrintDocument1.Page.Padding.Left = 2
        UltraPrintDocument1.Page.Padding.Right = 2
        UltraPrintDocument1.Page.Padding.Top = 2
        UltraPrintDocument1.Page.Padding.Bottom = 2
        UltraPrintDocument1.Page.Appearance.BorderColor = System.Drawing.Color.Black

        UltraPrintDocument1.Appearance.ForeColor = Color.Black

    End Sub
    Private Sub GridPrint()
        Dim iFStream As New System.IO.FileStream("D:\Sample.txt", IO.FileMode.OpenOrCreate, IO.FileAccess.Write)
        Dim SWriter As New System.IO.StreamWriter(iFStream)
        Dim LentoDis As Integer = 30
        Dim sVal As String = ""
        With grdReport
            For Each iRow In .Rows
                ' Index runs from 0, so at most 11 rows are written.
                If iRow.Index > 10 Then Exit For
                ' Each row is made active so that its cells can be read through ActiveRow.
                .ActiveRow = iRow
                SWriter.WriteLine("")
                For Each iCol In .DisplayLayout.Bands(0).Columns
                    If .ActiveRow.Cells(iCol).Text.Length > LentoDis Then
                        For i As Integer = 1 To .ActiveRow.Cells(iCol).Text.Length
                        Next
                        ' Text longer than 30 characters is cut to 30, so Paddings never gets a
                        ' string longer than its width.
                        SWriter.Write(Paddings(Microsoft.VisualBasic.Left(.ActiveRow.Cells(iCol).Text, LentoDis), LentoDis))
                        sVal = Microsoft.VisualBasic.Mid(.ActiveRow.Cells(iCol).Text, LentoDis + 1)
                    Else
                        SWriter.Write(Paddings(.ActiveRow.Cells(iCol).Text, LentoDis))
                    End If
                    ' Each column takes 30 characters plus three spaces of separation, and every
                    ' row starts on a new line.
                    SWriter.Write("   ")
                Next
            Next
        End With
        SWriter.Close()
    End Sub

    Private Function Paddings(ByVal StrValues As String, ByVal NoOfCharacters As Integer, Optional ByVal Alignment As String = "L") As String
        ' Pads with spaces and then cuts to the width, so ("ab", 5) gives "ab   ". StrDup needs a
        ' count of zero or more, so StrValues must not be longer than NoOfCharacters.
        Return Microsoft.VisualBasic.Left(StrValues & StrDup(NoOfCharacters - StrValues.Length, " "), NoOfCharacters)
    End Function

    Private Function ColumnWidth(ByVal iColIndex As Integer) As Long
        ' The width is divided by 20 and rounded to a Long, so a cell 200 wide gives 10.
        ColumnWidth = grdReport.ActiveRow.Cells(iColIndex).Width / 20
    End Function

    Private Function SaveSettings()
        ' A failed update is skipped and the remaining updates still run.
        On Error Resume Next
        With grdReport
            ' An empty result leaves the grid unbound, with no columns to save.
            If .DataSource Is Nothing Then Exit Function
            ' Every field's group flag is cleared first, so a column that is no longer grouped
            ' ends with 0. The loop then sets 1 only for the current group-by columns.
            ExecuteQry("Update med_report_field set mrf_group = 0 where mrf_report_id = " & Val(m_ReportId) & "")
            For Each iCol In .DisplayLayout.Bands(0).Columns
                ' Header.Tag holds the stored column name that matches mrf_column. Quotes are
                ' doubled so the name stays inside the SQL literal.
                ExecuteQry("Update med_report_field set mrf_position = " & iCol.Header.VisiblePositionWithinBand & " where mrf_report_id = " & Val(m_ReportId) & " and mrf_column = '" & Replace(CStr(iCol.Header.Tag), "'", "''") & "'")
                ' Width is stored divided by 7, so a column 140 wide is saved as 20.
                ExecuteQry("Update med_report_field set mrf_width = " & iCol.Width / 7 & " where mrf_report_id = " & Val(m_ReportId) & " and mrf_column = '" & Replace(CStr(iCol.Header.Tag), "'", "''") & "'")
                If iCol.Hidden Then
                    ExecuteQry("Update med_report_field set mrf_hide = 1 where mrf_report_id = " & Val(m_ReportId) & " and mrf_column = '" & Replace(CStr(iCol.Header.Tag), "'", "''") & "'")
                Else
                    ExecuteQry("Update med_report_field set mrf_hide = 0 where mrf_report_id = " & Val(m_ReportId) & " and mrf_column = '" & Replace(CStr(iCol.Header.Tag), "'", "''") & "'")
                End If
                If iCol.IsGroupByColumn Then
                    ExecuteQry("Update med_report_field set mrf_group = 1 where mrf_report_id = " & Val(m_ReportId) & " and mrf_column = '" & Replace(CStr(iCol.Header.Tag), "'", "''") & "'")
                End If
            Next
        End With

    End Function

    Private Sub ShowReportQueryToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowReportQueryToolStripMenuItem.Click
        With grpQuery
            .Top = grdReport.Top
            ' The panel lines up with the grid's top edge and shifts right by half of its own
            ' width.
            .Left = grdReport.Left + .Width / 2
            .Visible = True
            txtQuery.Focus()
        End With
    End Sub

    Private Sub tbrExcel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbrExcel.Click
        ' The file is named from the numeric report id, so "42" gives "42.xls". An id that is not
        ' numeric gives "0.xls".
        exp.Export(grdReport, Val(m_ReportId) & ".xls")
    End Sub
    Private Sub tbrPdf_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbrPdf.Click
        doc.Export(grdReport, Val(m_ReportId) & ".pdf", GridExportFileFormat.PDF)
    End Sub

    Private Sub ReportNavigation(ByVal sNaviStr As String)
        Dim lHandle As Integer
        Dim lhClass As Integer
        Dim sEnter As String


        ' Finds the top-level window titled "Report Navigation", then its first child window.
        lhClass = FindWindow(vbNullString, "Report Navigation")
        lHandle = FindWindowEx(lhClass, 0, vbNullString, vbNullString)
        sEnter = sNaviStr & vbCr

        If lHandle Then
            ' &HC is the Win32 WM_SETTEXT message. It sets the child's text to the string plus a
            ' carriage return, and is sent only when a child handle was found.
            SendMessage(lHandle, &HCL, 0, sEnter)
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        FrmNavigate.Show()
    End Sub

    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        FrmNavigate.Show()
    End Sub

    ''' <summary>
    ''' Values follow declaration order: Down is 0, Up is 1 and All is 2.
    ''' </summary>
    Enum SearchDirectionEnum
        Down
        Up
        All
    End Enum
    Enum SearchContentEnum
        AnyPartOfField
        WholeField
        StartOfField
    End Enum
End Class
