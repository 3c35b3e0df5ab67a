' Handles a drill-down from the report grid for one field title. It reads the link text stored for
' that title in the current report and picks the section that fits the active grid row. It fills
' each named parameter from the row, the from/to dates or the current link string, then builds a
' where clause from the target report's parameter groups and opens that report. The same link text
' is parsed twice: first split on "#" to choose a section, then that section's first part split on
' "&". State comes from form members: ReportID, Reportfield, slink, con and grdReport; sLinkWhere
' is written here.
Imports Microsoft.Win32
Imports ADODB
Imports Infragistics.Win.UltraWinDataSource
Imports Infragistics.Win.UltraWinDataSource.UltraDataSource
Imports System.Runtime.Versioning

Partial Public Class frmSample
    Inherits System.Windows.Forms.Form

#Region "Variable"
#End Region

#Region "Properties"
#End Region

#Region "Methods"
    ''' <summary>
    ''' Any runtime error in the parsing below, such as a missing delimiter giving a negative Mid
    ''' length or an index past an array, jumps to Err_Handler and the linked report is not opened.
    ''' </summary>
    Public Sub ReportDrillDown(ByVal FieldTitle As String, ByVal FieldName As String, ByVal FieldValue As String, ByVal DataType As String)

        On Error GoTo Err_Handler

        Dim VrblName() As String
        Dim VrblValue() As String
        Dim fldFound As Boolean
        Dim objGrid As Object
        Dim n As Integer
        Dim i As Integer
        Dim z As Integer
        Dim fndCnt As Integer
        Dim RptID As Long
        Dim row As Object
        Dim plst() As Integer
        Dim curRow As Object
        Dim Temp1 As String
        Dim frstTblTitle As String
        Dim fldType As String
        Dim repTitle As String
        Dim r() As String
        Dim Temp As String = ""
        Dim u() As Object
        Dim v() As Object
        Dim fldName As String
        Dim prmCondt As String
        Dim prmL As String
        Dim SP() As String
        Dim x() As Object
        Dim condt() As Object
        Dim ps() As String
        Dim strLink As String
        Dim rs As New ADODB.Recordset
        ' r holds matched parameter names and plst their 1-based grid column positions, six slots
        ' each; a seventh match raises an index error.
        r = New String(5) {}
        plst = New Integer(5) {}

        With objGrid
            ' Apostrophes in the title are doubled so the SQL literal stays valid; a null link
            ' becomes "" and nothing happens.
            Temp = checknull(GetValueFromTbl("Select MRF_LINK From Med_Report_Field Where Mrf_Report_Id = " & ReportID & " and Mrf_title = '" & Replace(FieldTitle, "'", "''") & "'"), "")

            If Len(Temp) > 0 Then
                ' Cleared first so a run that matches no parameter group passes an empty clause
                ' rather than one left from an earlier drill-down.
                sLinkWhere = ""
                If InStr(Temp, "#") Then
                    fndCnt = 0
                    ' Reportfield splits into one entry per grid column, so z + 1 is that column's
                    ' 1-based position.
                    u = Split(Reportfield, "] ,")
                    For z = 0 To UBound(u)
                        frstTblTitle = Trim(Mid(u(z), InStr(u(z), ",") + 1, InStr(UCase(u(z)), " [") - 1))
                        'counting the no. of field from left to the desired firld field for issplit.in a client repote quary
                        If InStr(Temp, """&") Then
                            ps = Split(Temp, "#")
                            SP = Split(ps(1), """&")
                            For i = 0 To UBound(SP)
                                ' Takes the name between "$(" and ")=": for "$(Ward)==…", "$" is
                                ' at 1 and "=" at 8, so Mid starts at 3 with length 8 - 4 = 4,
                                ' giving "Ward".
                                r(fndCnt) = Mid(SP(i), (InStr(SP(i), "$") + 2), (InStr(SP(i), "=") - (InStr(SP(i), "$") + 3)))
                                If UCase(frstTblTitle) = UCase(r(fndCnt)) Then
                                    plst(fndCnt) = z + 1
                                    fndCnt = fndCnt + 1
                                End If
                            Next i
                        Else
                            'condition extraction for single parameter for issplit option is false for client report
                            r(fndCnt) = Mid(Temp, (InStr(Temp, "$") + 2), (InStr(Temp, "=") - (InStr(Temp, "$") + 3)))
                            If UCase(frstTblTitle) = UCase(r(fndCnt)) Then
                                plst(fndCnt) = z + 1
                                fndCnt = fndCnt + 1
                            End If
                        End If
                    Next z

                    'for same parameter of table link open the first table in sequence
                    fndCnt = fndCnt - 1
                    ' After the decrement fndCnt is the index of the last match: 0 means one
                    ' column matched, below 0 none, above 0 several.
                    If fndCnt = 0 Then
                        ' Looks for the active cell's text wrapped in double quotes and keeps the
                        ' link text from that quote onward, so the section after it is used.
                        If InStr(Temp, """" & grdReport.ActiveRow.Cells(plst(fndCnt) - 1).Text & """") Then
                            Temp = Mid(Temp, InStr(Temp, """" & grdReport.ActiveRow.Cells(plst(fndCnt) - 1).Text & """"))
                            ps = Split(Temp, "#")
                        Else
                            Exit Sub
                        End If

                    ElseIf fndCnt < 0 Then
                        fndCnt = 0
                        ' With no matching column, the section is chosen by whether slink already
                        ' carries "&" plus the parameter name.
                        If InStr(Temp, """&") Then
                            ps = Split(Temp, "#")
                            SP = Split(ps(1), """&") ' association only a linkwhere,
                            For i = 0 To UBound(SP)
                                r(fndCnt) = Mid(SP(i), (InStr(SP(i), "$") + 2), (InStr(SP(i), "=") - (InStr(SP(i), "$") + 3)))
                                If InStr(slink, "&" & r(fndCnt)) Then
                                    ps = Split(Temp, "#")
                                    ps(0) = ps(1)
                                Else
                                    ps = Split(Temp, "#")
                                End If
                            Next i
                        Else
                            r(fndCnt) = Mid(Temp, (InStr(Temp, "$") + 2), (InStr(Temp, "=") - (InStr(Temp, "$") + 3)))
                            If InStr(slink, "&" & r(fndCnt)) Then
                                ps = Split(Temp, "#")
                                ps(0) = ps(2)
                            Else
                                ps = Split(Temp, "(javascript")
                                ps(0) = ps(1)
                            End If
                        End If
                    Else
                        ' Multi column parameter
                        strLink = "$(" & r(0) & ")==""""" & grdReport.ActiveRow.Cells(plst(0) - 1).Text

                        ' Builds the chained key, e.g. two matches give $(A)=="" + cell A +
                        ' ""&$(B)=="" + cell B, compared against the link text as one string.
                        For i = 1 To fndCnt
                            strLink = strLink & """""&$(" & r(i) & ")==""""" & grdReport.ActiveRow.Cells(plst(i) - 1).Text
                        Next i

                        If InStr(Temp, strLink) Then
                            Temp = Mid(Temp, InStr(Temp, strLink))
                            ' Mid from Len(strLink) keeps the last character of strLink, the final
                            ' cell text's last character, onward.
                            Temp = Mid(Temp, Len(strLink))
                            ps = Split(Temp, "#")
                        Else
                            Exit Sub
                        End If
                    End If
                Else
                    ' Without "#" the whole link text is one section and ps(0) is all of it.
                    ps = Split(Temp, "#")
                End If

                If FieldTitle = "" Then
                    Exit Sub
                Else
                    ' v(0) carries the report id after "=", v(1) is never read, and from v(2) on
                    ' each element is "name=…", so both arrays get UBound(v) - 1 slots and
                    ' parameter i lands at i - 2.
                    v = Split(ps(0), "&")
                    ReDim VrblName(UBound(v) - 2)
                    ReDim VrblValue(UBound(v) - 2)
                    For i = 0 To UBound(v)
                        fldFound = False

                        If i = 0 Then
                            RptID = Trim(Mid(v(i), InStr(v(i), "=") + 1))
                        ElseIf i > 1 Then
                            VrblName(i - 2) = Strings.Left(v(i), InStr(v(i), "=") - 1)
                            If InStr(UCase(v(i)), "FROMDATE") Then
                                fldName = VrblName(i - 2)
                                ' ReportParamList runs with the parameter name before FromDate is
                                ' read.
                                ReportParamList(fldName)
                                VrblValue(i - 2) = FromDate

                            ElseIf InStr(UCase(v(i)), "TODATE") Then
                                fldName = VrblName(i - 2)
                                ReportParamList(fldName)
                                VrblValue(i - 2) = ToDate
                            Else
                                u = Split(Reportfield, "] ,")
                                For z = 0 To UBound(u)
                                    ' The column title is the text before " [" in each Reportfield
                                    ' entry.
                                    frstTblTitle = Trim(Mid(u(z), 1, InStr(UCase(u(z)), " [") - 1))
                                    ' The end marker for the title after "$(" depends on the whole
                                    ' section: "','" if the section contains it, otherwise "')";
                                    ' when the element lacks the marker the title runs to its end
                                    ' minus one character.
                                    If InStr(UCase(ps(0)), "','") Then
                                        If InStr(v(i), "','") = 0 Then
                                            repTitle = Trim(Mid(v(i), InStr(v(i), "$") + 2, Len(v(i)) - InStr(v(i), "$") - 2))
                                        Else
                                            repTitle = Trim(Mid(v(i), InStr(v(i), "$") + 2, InStr(v(i), "','") - InStr(v(i), "$") - 3))
                                        End If
                                    Else
                                        If InStr(v(i), "')") = 0 Then
                                            repTitle = Trim(Mid(v(i), InStr(v(i), "$") + 2, Len(v(i)) - InStr(v(i), "$") - 2))
                                        Else
                                            repTitle = Trim(Mid(v(i), InStr(v(i), "$") + 2, InStr(v(i), "')") - InStr(v(i), "$") - 3))
                                        End If
                                    End If
                                    If UCase(frstTblTitle) = UCase(repTitle) Then
                                        row = z + 1
                                        fldFound = True
                                        Exit For
                                    End If
                                Next z

                                If fldFound = True Then
                                    fldType = DataType
                                    ' A column whose Header.Tag equals the title overrides the
                                    ' FieldValue and DataType passed in with the active row's cell
                                    ' text and that column's type.
                                    For Each iCol In grdReport.DisplayLayout.Bands(0).Columns
                                        If UCase(iCol.Header.Tag) = UCase(frstTblTitle) Then
                                            FieldValue = grdReport.ActiveRow.Cells(iCol.Key).Text
                                            fldType = iCol.DataType.ToString
                                            Exit For
                                        End If
                                    Next
                                    If fldType = "System.DateTime" Then
                                        If InStr(UCase(con.ConnectionString), "SQL") Then
                                            ' Reads the text as day in characters 1–2, month in
                                            ' 4–5 and year in the last four, then formats with
                                            ' RtDtFormt.
                                            VrblValue(i - 2) = Format(DateSerial(Strings.Right(FieldValue, 4), Mid(FieldValue, 4, 2), Strings.Left(FieldValue, 2)), RtDtFormt)
                                        Else
                                            VrblValue(i - 2) = Format(FieldValue, RtDtFormt)
                                        End If
                                    Else
                                        VrblValue(i - 2) = FieldValue
                                    End If
                                Else
                                    ' An unmatched parameter takes its value from slink: the text
                                    ' after "&name" is split off, and Mid starts at its fourth
                                    ' character for the span between its "(" and ")".
                                    If Not InStr(slink, "&" & Strings.Left(v(i), InStr(v(i), "=") - 1)) = 0 Then
                                        x = Split(slink, "&" & Strings.Left(v(i), InStr(v(i), "=") - 1))
                                        VrblValue(i - 2) = Mid(x(1), 4, InStr(x(1), ")") - InStr(x(1), "(") - 1)
                                    End If
                                End If
                                ps(0) = Replace(ps(0), repTitle, VrblValue(i - 2))
                                Temp1 = ps(0)
                            End If
                        End If
                    Next i
                    rs = New ADODB.Recordset
                    ' RptID was read from the first "&" element of the section.
                    rs.Open("select Mrb_Param_List,Mrb_Param_Condition from med_report_base where mrb_id=" & RptID, con)
                    ' A null parameter list ends the drill-down without opening anything.
                    If IsDBNull(rs.Fields("Mrb_Param_List").Value) Then
                        Exit Sub
                    Else
                        prmL = rs.Fields("Mrb_Param_List").Value
                        prmCondt = rs.Fields("Mrb_Param_Condition").Value
                    End If

                    ' Each "#" group is a comma-separated list of names, paired by index with a
                    ' condition in prmCondt.
                    ps = Split(prmL, "#") ' Report param list for link   Report_fld1,Report_fld2#Report_fld3,Report_fld4
                    condt = Split(prmCondt, "#")

                    For n = 0 To UBound(ps)
                        x = Split(ps(n), ",")
                        For i = 0 To UBound(x)
                            ' A group is used only when its name count equals the number of
                            ' parameters, and names must match positionally; the first mismatch
                            ' abandons that group.
                            If UBound(v) - 2 = UBound(x) Then
                                'if there r same no of parameter 
                                If x(i) = VrblName(i) Then
                                    If IsDate(VrblValue(i)) Then
                                        ' Date values are rewritten as yyyy/MMM/dd before
                                        ' substitution, and the rewritten value stays in VrblValue
                                        ' for later groups.
                                        VrblValue(i) = String.Format("{0:yyyy/MMM/dd}", CDate(VrblValue(i)))
                                    End If
                                    ' "$name" in the condition is replaced by the value with
                                    ' apostrophes doubled.
                                    condt(n) = Replace(condt(n), "$" & x(i), Replace(VrblValue(i), "'", "''"))
                                    ' A group is taken once its last name matched. When several
                                    ' groups match, the last one filled wins.
                                    If i = UBound(x) Then sLinkWhere = CStr(condt(n))
                                Else
                                    Exit For
                                End If
                            End If
                        Next i
                    Next n
                    ' sLinkWhere is empty here when no group matched fully.
                    OpenLinkedReport(RptID, sLinkWhere)

                End If
            End If
        End With
        ' Stops the normal path from running into the error handler below.
        Exit Sub
Err_Handler:
        ErrorHandler("OCX", "ReportDrillDown")
    End Sub
#End Region
End Class
