Partial Class frmSample
    Inherits System.Windows.Forms.Form

#Region "Private Function to Wrap Filter Criteria in Single Quotes like for Excel Library"

    ''' <summary>
    ''' Builds the filter text for one report column from its stored med_report_field_filter rows,
    ''' and leaves most of the result in form-level fields rather than in the return value. Each row
    ''' is read in TSID order and becomes a clause followed by that row's connector. A clause is one
    ''' of: a date-range shortcut, a BETWEEN, a LIKE pattern, a null or empty test, a comparison
    ''' with another field, or a plain operator and value. Clauses on SUM( columns go to
    ''' ReportFilterHaving and the rest go to ReportFilter. After the loop, a copy of ReportFilter
    ''' becomes rptHeadings, with column names swapped for field titles and BETWEEN dates made
    ''' day-first, and ReportFilter gets a "where " prefix. With UseMSSQLDB set, the first row that
    ''' is not a date shortcut ends the call and returns text built from that row. A report with no
    ''' filter rows only gets rptHeadings, taken from ReportDateFltr.
    ''' </summary>
    Private Function GetFieldFilterData(ByVal ColName As String) As String
        Dim strRetVal As String = ""
        Dim Str_And As Object
        Dim Fld_IDX As Integer
        Dim StopDate As Object
        Dim StartDate As Object
        Dim x As Object
        Dim Ex As String
        Dim Filter_Date_Val As String
        Dim tmpwdp As Object
        Dim Filter_Val As Object
        Dim rsFld As ADODB.Recordset
        Dim ClosePar As Object
        Dim tmpwdw As Integer
        Dim tmpwdr As Integer

        ' The count covers every filter row of the report, not just this column. A report with
        ' filters only on other columns still enters this branch with an empty recordset: the loop
        ' is skipped, and ReportFilter gets its "where " prefix only if it already held text.
        If GetValueFromTbl("Select count(*) From Med_Report_Field_Filter where mrff_report_id = " & ReportID & "") > 0 Then

            rsFld = Nothing
            rsFld = New ADODB.Recordset

            ' Custom rows and rows flagged as time filters are left out. The "is null" test is
            ' needed because a NULL mrff_time makes "<> 1" unknown rather than true in SQL.
            ' Doubling single quotes keeps a quote in ColName inside the literal, and TSID order
            ' fixes the order in which clauses and connectors are chained.
            rsFld.Open("Select * from med_report_field_filter where (mrff_custom <> 1 and (mrff_time <> 1 or mrff_time is null)) AND mrff_report_id=" & ReportID & " and mrff_column = '" & Replace(ColName, "'", "''") & "' Order by TSID", Con)

            Filter_Val = ""

            While Not rsFld.EOF
                ' Closes a not-group opened by the previous row. When that row's connector was
                ' exactly " and not ( ", this row's connector gets " ) " in front, so rows A (not)
                ' then B (and) give "A and not ( B ) and ". On the first pass Str_And is Nothing,
                ' which compares as an empty string, so no parenthesis is added.
                If Str_And = " and not ( " Then
                    ClosePar = " ) "

                Else
                    ClosePar = ""
                End If

                ' Builds the connector that trails this row's clause and links it to the next row.
                ' It is " and " when mrff_and converts to True and is replaced by " or " when
                ' mrff_or does. Then " and not ( " is added when mrff_not does.
                Str_And = IIf(Trim(rsFld.Fields("mrff_and").Value), " and ", "")
                Str_And = IIf(Trim(rsFld.Fields("mrff_or").Value), " or ", Str_And)
                Str_And = Str_And & IIf(Trim(rsFld.Fields("mrff_not").Value), " and not ( ", "")
                Str_And = ClosePar & Str_And

                ' The date flags are tested in a fixed order, so only the first one set counts.
                ' Each appends text of the form "column operator start and stop", with both dates
                ' wrapped in datequalifier.
                If UseMSSQLDB Then
                    If rsFld.Fields("mrff_Today").Value <> 0 Then
                        ReportFilter = ReportFilter & Trim(rsFld.Fields("mrff_column").Value) & " " & Trim(rsFld.Fields("mrff_operator").Value) & " " & datequalifier & Format(Date.Today, "yyyy-MM-dd") & datequalifier & " and " & datequalifier & Format(Date.Today, "yyyy-MM-dd") & datequalifier & Str_And
                    ElseIf rsFld.Fields("mrff_Yesterday").Value <> 0 Then
                        ReportFilter = ReportFilter & Trim(rsFld.Fields("mrff_column").Value) & " " & Trim(rsFld.Fields("mrff_operator").Value) & " " & datequalifier & Format(DateAdd("D", -1, Date.Today), "yyyy-MM-dd") & datequalifier & " And " & datequalifier & Format(DateAdd("D", -1, Date.Today), "yyyy-MM-dd") & datequalifier & Str_And
                    ElseIf rsFld.Fields("mrff_ThisWeek").Value <> 0 Then
                        ' Weekday with Sunday as the first day gives 1 for Sunday through 7 for
                        ' Saturday. On a Wednesday x is 4, so the start is today minus 3 (Sunday)
                        ' and the stop is today plus 3 (Saturday).
                        x = Weekday(Date.Today, FirstDayOfWeek.Sunday)
                        StartDate = DateAdd(DateInterval.Day, -(x - 1), Date.Today)
                        StopDate = DateAdd("d", (7 - x), Date.Today)
                        ReportFilter = ReportFilter & Trim(rsFld.Fields("mrff_column").Value) & " " & Trim(rsFld.Fields("mrff_operator").Value) & " " & datequalifier & Format(CDate(StartDate), "yyyy-MM-dd") & datequalifier & " And " & datequalifier & Format(CDate(StopDate), "MM/dd/yyyy") & datequalifier & Str_And
                    ElseIf rsFld.Fields("mrff_LastWeek").Value <> 0 Then
                        ' On a Wednesday (x = 4) the start is today minus 10 and the stop is today
                        ' minus 4. These are the Sunday and Saturday of the previous week.
                        x = Weekday(Date.Today, FirstDayOfWeek.Sunday)
                        StartDate = DateAdd("d", -(x + 6), Date.Today)
                        StopDate = DateAdd("d", -(x), Date.Today)
                        ReportFilter = ReportFilter & Trim(rsFld.Fields("mrff_column").Value) & " " & Trim(rsFld.Fields("mrff_operator").Value) & " " & datequalifier & Format(CDate(StartDate), "MM/dd/yyyy") & datequalifier & " And " & datequalifier & Format(CDate(StopDate), "MM/dd/yyyy") & datequalifier & Str_And
                    ElseIf rsFld.Fields("mrff_ThisMonth").Value <> 0 Then
                        ' The month runs from day 1 to the day number NDays gives for the current
                        ' month and year.
                        StartDate = DateSerial(Date.Today.Year, Date.Today.Month, 1)
                        StopDate = DateSerial(Date.Today.Year, Date.Today.Month, NDays(Date.Today.Month, Date.Today.Year))
                        ReportFilter = ReportFilter & Trim(rsFld.Fields("mrff_column").Value) & " " & Trim(rsFld.Fields("mrff_operator").Value) & " " & datequalifier & Format(CDate(StartDate), "MM/dd/yyyy") & datequalifier & " And " & datequalifier & Format(CDate(StopDate), "MM/dd/yyyy") & datequalifier & Str_And
                    ElseIf rsFld.Fields("mrff_LastMonth").Value <> 0 Then
                        ' DateSerial rolls a month of 0 back to December of the previous year, so
                        ' in January the start is 1 December of last year.
                        StartDate = DateSerial(Date.Today.Year, Date.Today.Month - 1, 1)
                        StopDate = DateSerial(Date.Today.Year, Date.Today.Month - 1, NDays(Date.Today.Month - 1, Date.Today.Year))
                        ReportFilter = ReportFilter & Trim(rsFld.Fields("mrff_column").Value) & " " & Trim(rsFld.Fields("mrff_operator").Value) & " " & datequalifier & Format(CDate(StartDate), "MM/dd/yyyy") & datequalifier & " And " & datequalifier & Format(CDate(StopDate), "MM/dd/yyyy") & datequalifier & Str_And
                    ElseIf rsFld.Fields("mrff_ThisYear").Value <> 0 Then
                        ' The year runs from 1 April to 31 March. In month 5 it starts 1 April of
                        ' this year and ends 31 March of next year. In month 2 it starts 1 April
                        ' of last year and ends 31 March of this year.
                        If Date.Today.Month > 3 Then
                            StartDate = DateSerial(Date.Today.Year, 4, 1)
                            StopDate = DateSerial(Date.Today.Year + 1, 3, 31)
                        Else
                            StartDate = DateSerial(Date.Today.Year - 1, 4, 1)
                            StopDate = DateSerial(Date.Today.Year, 3, 31)
                        End If
                        ReportFilter = ReportFilter & Trim(rsFld.Fields("mrff_column").Value) & " " & Trim(rsFld.Fields("mrff_operator").Value) & " " & datequalifier & Format(CDate(StartDate), "MM/dd/yyyy") & datequalifier & " And " & datequalifier & Format(CDate(StopDate), "MM/dd/yyyy") & datequalifier & Str_And

                    Else
                        ' In this branch each case assigns ReportFilter instead of appending.
                        ' Several cases then overwrite the built clause with a number, the
                        ' separator "@$^*" and the trimmed value, and the result is returned at
                        ' once below.
                        Select Case rsFld.Fields("mrff_operator").Value
                            Case "%like", "%not like"
                                ' Strings.Left drops the value's last character (the closing quote
                                ' of a value such as 'abc') before StrOper and a new closing quote
                                ' are added. An empty value gives a length of -1 and Strings.Left
                                ' throws.
                                ReportFilter = Trim(rsFld.Fields("mrff_column").Value) & " " & Replace(Trim(rsFld.Fields("mrff_operator").Value), "%", "") & " " & Strings.Left(rsFld.Fields("mrff_value").Value, Len(rsFld.Fields("mrff_value").Value) - 1) & StrOper & "'" & Str_And
                                If rsFld.Fields("mrff_operator").Value = "%like" Then
                                    ReportFilter = 12 & "@$^*" & Trim(rsFld.Fields("mrff_value").Value)
                                ElseIf rsFld.Fields("mrff_operator").Value = "%not like" Then
                                    ReportFilter = 13 & "@$^*" & Trim(rsFld.Fields("mrff_value").Value)
                                End If
                            Case "like%", "not like%"
                                ' Mid(value, 2, Len - 2) drops the first and last characters, so
                                ' 'abc' (length 5) becomes abc. That text is then wrapped with a
                                ' quote and StrOper on each side.
                                ReportFilter = Trim(rsFld.Fields("mrff_column").Value) & " " & Replace(Trim(rsFld.Fields("mrff_operator").Value), "%", "") & " " & "'" & StrOper & Mid(rsFld.Fields("mrff_value").Value, 2, Len(rsFld.Fields("mrff_value").Value) - 2) & StrOper & "'" & Str_And
                                If rsFld.Fields("mrff_operator").Value = "like%" Then
                                    ReportFilter = 10 & "@$^*" & Trim(rsFld.Fields("mrff_value").Value)
                                ElseIf rsFld.Fields("mrff_operator").Value = "not like%" Then
                                    ReportFilter = 11 & "@$^*" & Trim(rsFld.Fields("mrff_value").Value)
                                End If
                            Case "%like%", "%not like%"
                                ' Only the first character is dropped here, so 'abc' becomes abc'
                                ' with its closing quote kept.
                                ReportFilter = Trim(rsFld.Fields("mrff_column").Value) & " " & Replace(Trim(rsFld.Fields("mrff_operator").Value), "%", "") & " " & "'" & StrOper & Mid(rsFld.Fields("mrff_value").Value, 2) & Str_And
                                If rsFld.Fields("mrff_operator").Value = "%like%" Then
                                    ReportFilter = 6 & "@$^**" & Trim(rsFld.Fields("mrff_value").Value) & "*"
                                ElseIf rsFld.Fields("mrff_operator").Value = "%not like%" Then
                                    ReportFilter = 8 & "@$^**" & Trim(rsFld.Fields("mrff_value").Value) & "*"
                                End If
                            Case "IS NULL"
                                ReportFilter = Trim(rsFld.Fields("mrff_column").Value) & " " & Replace(Trim(rsFld.Fields("mrff_operator").Value), "%", "") & Str_And
                                ReportFilter = 14 & "@$^* "
                            Case "IS EMPTY"
                                ReportFilter = Trim(rsFld.Fields("mrff_column").Value) & " " & Replace(Trim(rsFld.Fields("mrff_operator").Value), "%", "") & " " & rsFld.Fields("mrff_value").Value & Str_And
                                ReportFilter = 7 & "@$^* "
                            Case "IS NOT NULL"
                                ReportFilter = Trim(rsFld.Fields("mrff_column").Value) & " " & Replace(Trim(rsFld.Fields("mrff_operator").Value), "%", "") & Str_And
                            Case "IS NOT EMPTY"
                                ReportFilter = Trim(rsFld.Fields("mrff_column").Value) & " " & Replace(Trim(rsFld.Fields("mrff_operator").Value), "%", "") & " " & rsFld.Fields("mrff_value").Value & Str_And
                            Case "COMPARE"
                                ' The value names another field of the same report by its title,
                                ' with quotes stripped. The lookup of that field's mrf_Column
                                ' skips formula fields, and the result of GetValueFromTbl is
                                ' placed after the = sign.
                                ReportFilter = Trim(rsFld.Fields("mrff_column").Value) & " = " & GetValueFromTbl("Select mrf_Column From med_report_field Where mrf_formula <> 1 and med_report_field.mrf_report_id = " & ReportID & " and Med_Report_Field.Mrf_title = '" & Trim(Replace(rsFld.Fields("mrff_value").Value, "'", "")) & "'") & Str_And
                                ' The clause is replaced by a number, the separator and the
                                ' looked-up column, which runs the same query a second time.
                                ReportFilter = 7 & "@$^*" & GetValueFromTbl("Select mrf_Column From med_report_field Where mrf_formula <> 1 and med_report_field.mrf_report_id = " & ReportID & " and Med_Report_Field.Mrf_title = '" & Trim(Replace(rsFld.Fields("mrff_value").Value, "'", "")) & "'")
                            Case "NOT COMPARE"
                                ReportFilter = Trim(rsFld.Fields("mrff_column").Value) & " <> " & GetValueFromTbl("Select mrf_Column From med_report_field Where mrf_formula <> 1 and med_report_field.mrf_report_id = " & ReportID & " and Med_Report_Field.Mrf_title = '" & Trim(Replace(rsFld.Fields("mrff_value").Value, "'", "")) & "'") & Str_And
                            Case Else

                                ' A column containing SUM( in any case is an aggregate, which SQL
                                ' only accepts in HAVING. Its clause therefore goes to
                                ' ReportFilterHaving, and ReportFilter keeps whatever it already
                                ' held, which is then returned.
                                If InStr(Trim(UCase(rsFld.Fields("mrff_column").Value)), "SUM(") Then
                                    ReportFilterHaving = Trim(rsFld.Fields("mrff_column").Value) & " " & Replace(Trim(rsFld.Fields("mrff_operator").Value), "%", "") & " " & rsFld.Fields("mrff_value").Value & Str_And
                                Else
                                    ReportFilter = Trim(rsFld.Fields("mrff_column").Value) & " " & Replace(Trim(rsFld.Fields("mrff_operator").Value), "%", "") & " " & rsFld.Fields("mrff_value").Value & Str_And
                                End If

                        End Select

                        ' Returning here leaves the loop at the first row that is not a date
                        ' shortcut. Later rows, the headings pass and the "where " prefix are not
                        ' reached.
                        strRetVal = (ReportFilter)
                        Return strRetVal
                    End If

                Else

                    ' Outside MSSQL every date shortcut formats both dates as MM/dd/yyyy and
                    ' appends to ReportFilter, so clauses from several rows accumulate.
                    If rsFld.Fields("mrff_Today").Value <> 0 Then
                        ReportFilter = ReportFilter & Trim(rsFld.Fields("mrff_column").Value) & " " & Trim(rsFld.Fields("mrff_operator").Value) & " " & datequalifier & Format(Date.Today, "MM/dd/yyyy") & datequalifier & " and " & datequalifier & Format(Date.Today, "MM/dd/yyyy") & datequalifier & Str_And
                    ElseIf rsFld.Fields("mrff_Yesterday").Value <> 0 Then
                        ReportFilter = ReportFilter & Trim(rsFld.Fields("mrff_column").Value) & " " & Trim(rsFld.Fields("mrff_operator").Value) & " " & datequalifier & Format(DateAdd("D", -1, Date.Today), "MM/dd/yyyy") & datequalifier & " And " & datequalifier & Format(DateAdd("D", -1, Date.Today), "MM/dd/yyyy") & datequalifier & Str_And
                    ElseIf rsFld.Fields("mrff_ThisWeek").Value <> 0 Then
                        x = Weekday(Date.Today, FirstDayOfWeek.Sunday)
                        StartDate = DateAdd("d", -(x - 1), Date.Today)
                        StopDate = DateAdd("d", 7 - x, Date.Today)
                        ReportFilter = ReportFilter & Trim(rsFld.Fields("mrff_column").Value) & " " & Trim(rsFld.Fields("mrff_operator").Value) & " " & datequalifier & Format(CDate(StartDate), "MM/dd/yyyy") & datequalifier & " And " & datequalifier & Format(CDate(StopDate), "MM/dd/yyyy") & datequalifier & Str_And
                    ElseIf rsFld.Fields("mrff_LastWeek").Value <> 0 Then
                        x = Weekday(Date.Today, FirstDayOfWeek.Sunday)
                        StartDate = DateAdd("d", -(x + 6), Date.Today)
                        StopDate = DateAdd("d", -(x), Date.Today)
                        ReportFilter = ReportFilter & Trim(rsFld.Fields("mrff_column").Value) & " " & Trim(rsFld.Fields("mrff_operator").Value) & " " & datequalifier & Format(CDate(StartDate), "MM/dd/yyyy") & datequalifier & " And " & datequalifier & Format(CDate(StopDate), "MM/dd/yyyy") & datequalifier & Str_And
                    ElseIf rsFld.Fields("mrff_ThisMonth").Value <> 0 Then
                        StartDate = DateSerial(Date.Today.Year, Date.Today.Month, 1)
                        StopDate = DateSerial(Date.Today.Year, Date.Today.Month, NDays(Date.Today.Month, Date.Today.Year))
                        ReportFilter = ReportFilter & Trim(rsFld.Fields("mrff_column").Value) & " " & Trim(rsFld.Fields("mrff_operator").Value) & " " & datequalifier & Format(CDate(StartDate), "MM/dd/yyyy") & datequalifier & " And " & datequalifier & Format(CDate(StopDate), "MM/dd/yyyy") & datequalifier & Str_And
                    ElseIf rsFld.Fields("mrff_LastMonth").Value <> 0 Then
                        StartDate = DateSerial(Date.Today.Year, Date.Today.Month - 1, 1)
                        StopDate = DateSerial(Date.Today.Year, Date.Today.Month - 1, NDays(Date.Today.Month - 1, Date.Today.Year))
                        ReportFilter = ReportFilter & Trim(rsFld.Fields("mrff_column").Value) & " " & Trim(rsFld.Fields("mrff_operator").Value) & " " & datequalifier & Format(CDate(StartDate), "MM/dd/yyyy") & datequalifier & " And " & datequalifier & Format(CDate(StopDate), "MM/dd/yyyy") & datequalifier & Str_And
                    ElseIf rsFld.Fields("mrff_ThisYear").Value <> 0 Then
                        If Date.Today.Month > 3 Then
                            StartDate = DateSerial(Date.Today.Year, 4, 1)
                            StopDate = DateSerial(Date.Today.Year + 1, 3, 31)
                        Else
                            StartDate = DateSerial(Date.Today.Year - 1, 4, 1)
                            StopDate = DateSerial(Date.Today.Year, 3, 31)
                        End If
                        ReportFilter = ReportFilter & Trim(rsFld.Fields("mrff_column").Value) & " " & Trim(rsFld.Fields("mrff_operator").Value) & " " & datequalifier & Format(CDate(StartDate), "MM/dd/yyyy") & datequalifier & " And " & datequalifier & Format(CDate(StopDate), "MM/dd/yyyy") & datequalifier & Str_And
                    ElseIf rsFld.Fields("mrff_operator").Value = "Between" Then
                        StartDate = Replace(Strings.Left(rsFld.Fields("mrff_value").Value, InStr(UCase(rsFld.Fields("mrff_value").Value), "AND") - 1), "'", "")
                        StopDate = Replace(Mid(rsFld.Fields("mrff_value").Value, InStr(UCase(rsFld.Fields("mrff_value").Value), "AND") + 3), "'", "")

                        ' Only a start containing a slash is parsed with CDate and rewritten as
                        ' MM/dd/yyyy. Any other text is placed between the datequalifier marks as
                        ' stored.
                        If InStr(StartDate, "/") Then
                            ReportFilter = ReportFilter & Trim(rsFld.Fields("mrff_column").Value) & " " & Trim(rsFld.Fields("mrff_operator").Value) & " " & datequalifier & Format(CDate(StartDate), "MM/dd/yyyy") & datequalifier & " And " & datequalifier & Format(CDate(StopDate), "MM/dd/yyyy") & datequalifier & Str_And
                        Else
                            ReportFilter = ReportFilter & Trim(rsFld.Fields("mrff_column").Value) & " " & Trim(rsFld.Fields("mrff_operator").Value) & "  " & datequalifier & StartDate & datequalifier & " And " & datequalifier & StopDate & datequalifier & Str_And
                        End If

                    Else

                        Select Case rsFld.Fields("mrff_operator").Value
                            Case "%like", "%not like"
                                ' These cases append, and when the value holds doubled quotes they
                                ' are turned back into single ones after trimming, so it''s
                                ' reaches the clause as it's. The trimming of the first or last
                                ' character matches the MSSQL cases above.
                                ReportFilter = ReportFilter & Trim(rsFld.Fields("mrff_column").Value) & " " & Replace(Trim(rsFld.Fields("mrff_operator").Value), "%", "") & " " & IIf(InStr(rsFld.Fields("mrff_value").Value, "''") <> 0, Replace(Strings.Left(rsFld.Fields("mrff_value").Value, Len(rsFld.Fields("mrff_value").Value) - 1), "''", "'"), Strings.Left(rsFld.Fields("mrff_value").Value, Len(rsFld.Fields("mrff_value").Value) - 1)) & StrOper & "'" & Str_And
                            Case "like%", "not like%"
                                ReportFilter = ReportFilter & Trim(rsFld.Fields("mrff_column").Value) & " " & Replace(Trim(rsFld.Fields("mrff_operator").Value), "%", "") & " " & "'" & StrOper & IIf(InStr(rsFld.Fields("mrff_value").Value, "''") <> 0, Replace(Mid(rsFld.Fields("mrff_value").Value, 2, Len(rsFld.Fields("mrff_value").Value) - 2), "''", "'"), Mid(rsFld.Fields("mrff_value").Value, 2, Len(rsFld.Fields("mrff_value").Value) - 2)) & StrOper & "'" & Str_And
                            Case "%like%", "%not like%"
                                ReportFilter = ReportFilter & Trim(rsFld.Fields("mrff_column").Value) & " " & Replace(Trim(rsFld.Fields("mrff_operator").Value), "%", "") & " " & "'" & StrOper & IIf(InStr(rsFld.Fields("mrff_value").Value, "''") <> 0, Replace(Mid(rsFld.Fields("mrff_value").Value, 2), "''", "'"), Mid(rsFld.Fields("mrff_value").Value, 2)) & Str_And
                            Case "IS NULL"
                                ReportFilter = ReportFilter & Trim(rsFld.Fields("mrff_column").Value) & " " & Replace(Trim(rsFld.Fields("mrff_operator").Value), "%", "") & Str_And
                            Case "IS EMPTY"
                                ReportFilter = ReportFilter & Trim(rsFld.Fields("mrff_column").Value) & " " & Replace(Trim(rsFld.Fields("mrff_operator").Value), "%", "") & " " & rsFld.Fields("mrff_value").Value & Str_And
                            Case "IS NOT NULL"
                                ReportFilter = ReportFilter & Trim(rsFld.Fields("mrff_column").Value) & " " & Replace(Trim(rsFld.Fields("mrff_operator").Value), "%", "") & Str_And
                            Case "IS NOT EMPTY"
                                ReportFilter = ReportFilter & Trim(rsFld.Fields("mrff_column").Value) & " " & Replace(Trim(rsFld.Fields("mrff_operator").Value), "%", "") & " " & rsFld.Fields("mrff_value").Value & Str_And
                            Case "COMPARE"
                                ' COMPARE and NOT COMPARE put the other field's column, looked up
                                ' by title, after = or <>.
                                ReportFilter = ReportFilter & Trim(rsFld.Fields("mrff_column").Value) & " = " & GetValueFromTbl("Select mrf_Column From med_report_field Where mrf_formula <> 1 and med_report_field.mrf_report_id = " & ReportID & " and Med_Report_Field.Mrf_title = '" & Trim(Replace(rsFld.Fields("mrff_value").Value, "'", "")) & "'") & Str_And
                            Case "NOT COMPARE"
                                ReportFilter = ReportFilter & Trim(rsFld.Fields("mrff_column").Value) & " <> " & GetValueFromTbl("Select mrf_Column From med_report_field Where mrf_formula <> 1 and med_report_field.mrf_report_id = " & ReportID & " and Med_Report_Field.Mrf_title = '" & Trim(Replace(rsFld.Fields("mrff_value").Value, "'", "")) & "'") & Str_And
                            Case Else
                                If InStr(Trim(UCase(rsFld.Fields("mrff_column").Value)), "SUM(") Then
                                    ' Aggregate clauses accumulate in ReportFilterHaving with
                                    ' their connectors, apart from ReportFilter.
                                    ReportFilterHaving = ReportFilterHaving & Trim(rsFld.Fields("mrff_column").Value) & " " & Replace(Trim(rsFld.Fields("mrff_operator").Value), "%", "") & " " & IIf(InStr(rsFld.Fields("mrff_value").Value, "''") <> 0, Replace(rsFld.Fields("mrff_value").Value, "''", "'"), rsFld.Fields("mrff_value").Value) & Str_And
                                Else
                                    ReportFilter = ReportFilter & Trim(rsFld.Fields("mrff_column").Value) & " " & Replace(Trim(rsFld.Fields("mrff_operator").Value), "%", "") & " " & IIf(InStr(rsFld.Fields("mrff_value").Value, "''") <> 0, Replace(rsFld.Fields("mrff_value").Value, "''", "'"), rsFld.Fields("mrff_value").Value) & Str_And
                                End If
                        End Select

                    End If
                End If
                ' Records this row's column name with quotes doubled, joined by ^, for the title
                ' lookup below. Since the query matched one column, the list normally holds
                ' ColName once per row.
                Filter_Val = Trim(Filter_Val) & IIf(Trim(Filter_Val) <> "", "^", "") & Replace(rsFld.Fields("mrff_column").Value, "'", "''")

                rsFld.MoveNext()
            End While
            ' With no rows, Filter_Val is empty and Split gives a single empty piece. Replace with
            ' an empty search text returns the headings unchanged, so that pass changes nothing.
            Sp = Split(Filter_Val, "^")


            'get the column headings for Header Info..
            rptHeadings = ReportFilter
            For Fld_IDX = 0 To UBound(Sp)
                ' The doubled-quote form is needed in the SQL literal, while the undoubled form is
                ' what appears in the filter text. Each name is therefore looked up first and
                ' undoubled second, and then the replace swaps every occurrence of it for its
                ' title.
                x = GetValueFromTbl("Select mrf_title from med_report_field where mrf_Column='" & Sp(Fld_IDX) & "' and mrf_report_id=" & ReportID & "")
                Sp(Fld_IDX) = Replace(Sp(Fld_IDX), "''", "'")
                rptHeadings = Replace(rptHeadings, Sp(Fld_IDX), x)
            Next

            ' Quotes and # marks are stripped so that the dates after BETWEEN sit at fixed offsets
            ' below.
            rptHeadings = Replace(rptHeadings, "'", "")
            rptHeadings = Replace(rptHeadings, "#", "")


            ' Rewrites each date after a BETWEEN in the headings as day-first. tmpwdr is the
            ' length of a date and tmpwdw the width of its year; they start at 10 and 4 to suit
            ' MM/dd/yyyy or yyyy-MM-dd.
            If UseMSSQLDB Or tmpwdp = False Then
                Fld_IDX = 1
                tmpwdr = 10
                tmpwdw = 4

                While InStr(Fld_IDX, UCase(rptHeadings), "BETWEEN") <> 0
                    If InStr(Fld_IDX, UCase(rptHeadings), "BETWEEN") <> 0 Then
                        ' The start date begins 8 characters after BETWEEN (7 letters and a
                        ' space). If the 10th character there is not a digit, the date is taken as
                        ' 8 characters with a 2-digit year, as in MM/dd/yy. These values stay in
                        ' force for any later BETWEEN in the text.
                        If IsNumeric(Strings.Right((Mid(rptHeadings, InStr(Fld_IDX, UCase(rptHeadings), "BETWEEN") + 8, 10)), 1)) = False Then
                            tmpwdr = 8
                            tmpwdw = 2
                        End If
                        Ex = Mid(rptHeadings, InStr(Fld_IDX, UCase(rptHeadings), "BETWEEN") + 8, tmpwdr)
                        ' Skips text equal to the last converted date, because Replace changes
                        ' every copy at once. For Today both dates match, so the first replace
                        ' converts both and this check keeps the second from swapping them back.
                        If Ex <> Filter_Date_Val Then
                            ' If the first four characters are numeric, the date is yyyy-MM-dd,
                            ' rebuilt from positions 9-10, 5-7, 8 and 1-4 into dd-MM-yyyy.
                            ' Otherwise MM/dd/yyyy is rebuilt from positions 4-6, 1-3 and 7 on
                            ' into dd/MM/yyyy.
                            If IsNumeric(Strings.Left(Ex, 4)) Then
                                Filter_Date_Val = Mid(Ex, 9, 2) & Mid(Ex, 5, 3) & Mid(Ex, 8, 1) & Mid(Ex, 1, tmpwdw)   'yyyy-mmm-dd
                            Else
                                Filter_Date_Val = Mid(Ex, 4, 3) & Mid(Ex, 1, 3) & Mid(Ex, 7, tmpwdw)    'mmm/dd/yyyy
                            End If
                            rptHeadings = Replace(rptHeadings, Ex, Filter_Date_Val)                                                'replace date with internal
                        End If

                        ' The stop date starts 7 + tmpwdr + 6 characters after BETWEEN's position.
                        ' BETWEEN, a space, the start date and the 5-character " And " come before
                        ' it, so with 10-character dates it sits 23 characters on.
                        Ex = Mid(rptHeadings, InStr(Fld_IDX, UCase(rptHeadings), "BETWEEN") + 7 + tmpwdr + 6, tmpwdr)
                        If Ex <> Filter_Date_Val Then
                            If IsNumeric(Strings.Left(Ex, 4)) Then
                                Filter_Date_Val = Mid(Ex, 9, 2) & Mid(Ex, 5, 3) & Mid(Ex, 8, 1) & Mid(Ex, 1, tmpwdw)   'yyyy-mmm-dd
                            Else
                                Filter_Date_Val = Mid(Ex, 4, 3) & Mid(Ex, 1, 3) & Mid(Ex, 7, tmpwdw)    'mmm/dd/yyyy
                            End If
                            rptHeadings = Replace(rptHeadings, Ex, Filter_Date_Val)                                                'replace date with internal
                        End If
                    End If
                    ' Moves the search start one past the BETWEEN just handled, so the next InStr
                    ' finds the following one and the loop ends when none is left.
                    Fld_IDX = InStr(Fld_IDX, UCase(rptHeadings), "BETWEEN") + 1
                End While
            End If

            ' The "where " prefix is added only when ReportFilter is not blank.
            ReportFilter = IIf(Len(Trim(ReportFilter)) <> 0, "where " & ReportFilter, "")
        Else
            ' Without filter rows the headings come from ReportDateFltr. Text before " Between" is
            ' taken as a column name, looked up by title with quotes doubled, and replaced by that
            ' title. Without " Between" the split gives one piece and the headings stay as
            ' ReportDateFltr.
            Sp = Split(ReportDateFltr, " Between")
            rptHeadings = ReportDateFltr
            If UBound(Sp) > 0 Then
                x = GetValueFromTbl("Select mrf_title from med_report_field where mrf_Column='" & Replace(Sp(0), "'", "''") & "' and mrf_report_id=" & ReportID & "")
                Sp(0) = Replace(Sp(0), "''", "'")
                rptHeadings = Replace(rptHeadings, Sp(0), x)

            End If
        End If
        ' Only the MSSQL early return sets strRetVal, so reaching this line returns an empty
        ' string. Results from this path stay in ReportFilter, ReportFilterHaving and rptHeadings.
        Return strRetVal
    End Function


#End Region

End Class
