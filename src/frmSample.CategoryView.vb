' Rebuilds the CategoryRepView database view for one report from its Med_Report_Field_View rows,
' then registers the view's columns as report fields in med_report_field, all through the shared
' ADODB connection Con. RepFieldView does this in order: it builds one SELECT per field-view row,
' joins them with UNION, drops and recreates the view, points Med_Report_base at it, and inserts
' any missing field definitions at the next free positions. When the form-level flag catfldflg is
' set, each row is spread into one summed column per CategoryMatrix value, named through Title;
' otherwise each row yields a single column. InitializeDates separately prepares the two date
' pickers.
Imports Infragistics.Win.UltraWinGrid
Imports VB = Microsoft.VisualBasic
Imports ADODB


Partial Public Class frmSample
    Inherits System.Windows.Forms.Form


#Region "Grid Customisation Functions"
    'to create the fields
    Public Function RepFieldView(ByVal PassReportId As Long, ByVal CateAxis As String) As Boolean
        ' Returns True when the view is rebuilt, or when CateAxis is empty or CategoryMatrix has
        ' no rows. Returns False when the table check fails, the report has no field-view rows, or
        ' an error reaches ErrHand.
        Dim Flg As Object
        Dim fldname, SqlFrom, strCatfld As String
        Dim RecVal As New Recordset
        Dim RecVal1 As New Recordset
        Dim lngCounter As Integer
        Dim strValue As String
        On Error GoTo ErrHand
        RecVal = Nothing

        If CheckTableExistence("Med_Report_Field_View", Con) Then
            RecVal = New Recordset
            ' Rows are read in MRFV_Orderby order, so the unioned SELECTs and their aOrder
            ' literals follow that order.
            RecVal.Open("Select * from Med_Report_Field_View Where MRFV_Report_Id =" & PassReportId & " Order by MRFV_Orderby", Con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If RecVal.EOF = False Then
                ' Flg is local and starts as Nothing, which compares equal to False, so this block
                ' runs on every call.
                If Flg = False Then
                    Flg = True
                    strValue = ""
                    ' An empty CateAxis skips all building and falls through to CategorySkip, so
                    ' the function returns True with nothing changed.
                    If CateAxis = "" Then
                    Else
                        Dim FstrCol, ficdtype As String
                        Do While RecVal.EOF = False
                            ' Each field-view row starts its own SELECT text, and its own join
                            ' text, from scratch.
                            FstrCol = "" : SqlFrom = "" : RecVal1 = Nothing
                            If catfldflg = True Then
                                RecVal1 = New Recordset
                                RecVal1.Open("Select * from CategoryMatrix", Con, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
                                ' If CategoryMatrix is empty, the code jumps to CategorySkip and
                                ' returns True without creating the view.
                                If RecVal1.EOF Then GoTo CategorySkip
                                Do While RecVal1.EOF = False
                                    If FstrCol = "" Then
                                        ' Each category value adds one summed column. The axis
                                        ' name is mapped to the join alias: for example, CateAxis
                                        ' MIH_CATEGORY_3 becomes MCD3, which matches the alias
                                        ' mcd3 built below. SUM is stripped from the upper-cased
                                        ' MRFV_Column because the CASE is already wrapped in
                                        ' sum(). Quotes in the category name are doubled, and the
                                        ' alias is 'a' plus Title of the trimmed name, so Pain
                                        ' Relief gives aPainRelief.
                                        FstrCol = FstrCol & " Select '" & RecVal.Fields("MRFV_Orderby").Value & "' as aOrder,'" & RecVal.Fields("MRFV_Title").Value & "' As aParticulars," & _
                                        " sum(case when " & Replace(CateAxis, "MIH_CATEGORY_", "MCD") & ".MCD_CAT_NAME='" & Replace(RecVal1.Fields(0).Value & "", "'", "''") & "' then " & Replace(UCase(RecVal.Fields("MRFV_Column").Value), "SUM", "") & " else 0 end) as '" & IIf(IsNumeric(Trim(RecVal1.Fields(0).Value)), "a" & Title(Trim(RecVal1.Fields(0).Value)), "a" & Title(Trim(RecVal1.Fields(0).Value))) & "'"
                                    Else
                                        ' Later categories append a comma and another summed
                                        ' column to the same SELECT, using the same naming rules.
                                        FstrCol = FstrCol & "," & _
                                                " sum(case when " & Replace(CateAxis, "MIH_CATEGORY_", "MCD") & ".MCD_CAT_NAME='" & Replace(RecVal1.Fields(0).Value & "", "'", "''") & "' then " & Replace(UCase(RecVal.Fields("MRFV_column").Value), "SUM", "") & " else 0 end) as '" & IIf(IsNumeric(Trim(RecVal1.Fields(0).Value)), "a" & Title(Trim(RecVal1.Fields(0).Value)), "a" & Title(Trim(RecVal1.Fields(0).Value))) & "'"
                                    End If
                                    RecVal1.MoveNext()
                                Loop
                                RecVal1.Close()
                                ' The alias takes only the last character of CateAxis, so it
                                ' matches the MCD-prefixed name in the CASE only when CateAxis is
                                ' MIH_CATEGORY_ followed by a single character.
                                SqlFrom = SqlFrom & " left outer join med_category_dtl as mcd" & VB.Right(CateAxis, 1) & " on mcd" & VB.Right(CateAxis, 1) & ".mcd_cat_code=" & CateAxis
                                ' The report's stored FROM clause is fetched for every row. The
                                ' category join follows it, then the MIH_PRODTYPE <> 4 filter,
                                ' which is later flipped for the second half of the union.
                                FstrCol = FstrCol & " " & GetValueFromTbl("Select Mrb_Sql_From From Med_Report_base where Mrb_Id = " & PassReportId) & SqlFrom & " Where MIH_PRODTYPE <> 4"
                            Else
                                ' Without category columns, each row becomes one column aliased
                                ' 'a' plus its raw title, beside the same aOrder and aParticulars
                                ' literals.
                                FstrCol = FstrCol & " Select '" & RecVal.Fields("MRFV_Orderby").Value & "' as aOrder,'" & RecVal.Fields("MRFV_Title").Value & "' As aParticulars," & RecVal.Fields("MRFV_Column").Value & " as 'a" & RecVal.Fields("MRFV_Title").Value & "'"
                                FstrCol = FstrCol & " " & GetValueFromTbl("Select Mrb_Sql_From From Med_Report_base where Mrb_Id = " & PassReportId)
                            End If
                            strValue = strValue & FstrCol & " UNION "
                            RecVal.MoveNext()
                        Loop
                        RecVal.Close()
                        RecVal = Nothing
                        ' Removes the trailing " UNION ", which is exactly seven characters.
                        strValue = VB.Left(strValue, Len(strValue) - 7)
                        strCatfld = GetValueFromTbl("select mrb_catfldname from med_report_base where mrb_id=" & PassReportId)
                        If Len(strCatfld) > 0 Then
                            ' A second copy of the whole query is joined with UNION ALL. In it the
                            ' product-type test becomes =4, and every MIH_CATEGORY_ prefix is
                            ' replaced by mrb_catfldname, so both row sets appear in the view.
                            strValue = strValue & " UNION ALL " & Replace(Replace(strValue, "MIH_PRODTYPE <> 4", "MIH_PRODTYPE=4"), "MIH_CATEGORY_", strCatfld)
                        End If
                        ' The drop may fail, for example when the view does not exist yet. Error
                        ' handling is restored before the create so that a failing create still
                        ' reaches ErrHand.
                        On Error Resume Next
                        ExecuteQry("Drop view CategoryRepView")
                        On Error GoTo ErrHand
                        ExecuteQry("Create view CategoryRepView as " & strValue)
                        ' From here on, the report's SQL reads from the newly created view.
                        ExecuteQry("Update Med_Report_base set mrb_Sql = 'From CategoryRepView' Where mrb_id = " & PassReportId)
                        If GetValueFromTbl("Select Mrb_Del_Field from Med_Report_base Where mrb_id=" & PassReportId) = 1 Then
                            ' Fields flagged mrf_todelete are removed only when the report's
                            ' Mrb_Del_Field is 1, before positions are counted.
                            ExecuteQry("delete from med_report_field where mrf_todelete=1 and mrf_report_id=" & PassReportId)
                        End If
                        ' 06/04/2000 begin
                        strValue = "select max(mrf_position),Max(Mrf_groupby) from med_report_field where mrf_report_id = " & PassReportId
                        RecVal = New Recordset
                        RecVal.Open(strValue, Con, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly)
                        ' New fields start after the highest existing position. With no fields
                        ' yet, the max is Null and numbering starts at 1.
                        lngCounter = IIf(IsDBNull(RecVal.Fields(0).Value), 0, RecVal.Fields(0).Value) + 1
                        RecVal = Nothing
                        fldname = "aOrder"
                        ficdtype = "N"
                        ' Fields are matched by title without the 'a' prefix, so aOrder is
                        ' inserted only when no field titled Order exists. It is stored as
                        ' numeric, hidden (mrf_hide 1) and with mrf_orderby 1.
                        If GetValueFromTbl("Select Count(*) From med_report_field where mrf_report_id = " & PassReportId & " and mrf_title = '" & Mid(fldname, 2) & "'") = 0 Then
                            strValue = "insert into med_report_field (mrf_report_id,mrf_column,mrf_title,mrf_orderby,mrf_position,"
                            strValue = strValue & "mrf_width,mrf_group,mrf_total,mrf_count,mrf_grouptotalall,mrf_hide,mrf_type, "
                            strValue = strValue & "mrf_selected_field,mrf_hide_allow,mrf_group_allow,mrf_total_allow, "
                            strValue = strValue & "mrf_grptotal_allow,mrf_count_allow,mrf_formula,mrf_filter, "
                            strValue = strValue & "mrf_fldnames,mrf_tabname,mrf_keyfield,mrf_groupby,mrf_wherekeyfield, "
                            strValue = strValue & "mrf_todelete,Mrf_numeric_field,Mrf_Column_Removed,Mrf_edit_dt,Mrf_Grouptot_Disp,Mrf_Cont_Perc,Mrf_Procedure_arg,mrf_print_hide,Mrf_Average,Mrf_Num_Deno,Mrf_Formula_Set,TS,Mrf_Title_Default) values "
                            strValue = strValue & "(" & PassReportId & ",'" & fldname & "','" & Replace(Mid(fldname, 2), "_", " ") & "', 1," & lngCounter
                            strValue = strValue & ",15,0,0,0,0,1,'" & ficdtype & "',1,0,0,0,0,0,0,0,'','','',1,'',1," & IIf(ficdtype = "N", "2", "0") & ",0,getdate(),0,0,0,0,0,1,0,getdate(),'" & Replace(Mid(fldname, 2), "_", " ") & "') "
                            ExecuteQry(strValue)
                            lngCounter = lngCounter + 1
                        End If

                        fldname = "aParticulars"
                        ficdtype = "T"
                        ' aParticulars is the text label column. Unlike aOrder, it is stored
                        ' visible and with mrf_orderby 0.
                        If GetValueFromTbl("Select Count(*) From med_report_field where mrf_report_id = " & PassReportId & " and mrf_title = '" & Mid(fldname, 2) & "'") = 0 Then
                            strValue = "insert into med_report_field (mrf_report_id,mrf_column,mrf_title,mrf_orderby,mrf_position,"
                            strValue = strValue & "mrf_width,mrf_group,mrf_total,mrf_count,mrf_grouptotalall,mrf_hide,mrf_type, "
                            strValue = strValue & "mrf_selected_field,mrf_hide_allow,mrf_group_allow,mrf_total_allow, "
                            strValue = strValue & "mrf_grptotal_allow,mrf_count_allow,mrf_formula,mrf_filter, "
                            strValue = strValue & "mrf_fldnames,mrf_tabname,mrf_keyfield,mrf_groupby,mrf_wherekeyfield, "
                            strValue = strValue & "mrf_todelete,Mrf_numeric_field,Mrf_Column_Removed,Mrf_edit_dt,Mrf_Grouptot_Disp,Mrf_Cont_Perc,Mrf_Procedure_arg,mrf_print_hide,Mrf_Average,Mrf_Num_Deno,Mrf_Formula_Set,TS,Mrf_Title_Default) values "
                            strValue = strValue & "(" & PassReportId & ",'" & fldname & "','" & Replace(Mid(fldname, 2), "_", " ") & "', 0," & lngCounter
                            strValue = strValue & ",15,0,0,0,0,0,'" & ficdtype & "',1,0,0,0,0,0,0,0,'','','',1,'',1," & IIf(ficdtype = "N", "2", "0") & ",0,getdate(),0,0,0,0,0,0,0,getdate(),'" & Replace(Mid(fldname, 2), "_", " ") & "') "

                            ExecuteQry(strValue)
                            lngCounter = lngCounter + 1
                        End If

                        ' Category columns are registered straight from CategoryMatrix under the
                        ' same names the view used. Each is stored as SUM(name), numeric, with
                        ' mrf_groupby 0.
                        If catfldflg = True Then
                            RecVal = New Recordset
                            RecVal.Open("Select * From CategoryMatrix", Con, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic)
                            Do While RecVal.EOF = False
                                ' This repeats the alias rule used when building the view, so each
                                ' column name matches the view's column exactly.
                                fldname = IIf(IsNumeric(Trim(RecVal.Fields(0).Value)), "a" & Title(Trim(RecVal.Fields(0).Value)), "a" & Title(Trim(RecVal.Fields(0).Value)))
                                ficdtype = "N"
                                If GetValueFromTbl("Select Count(*) From med_report_field where mrf_report_id = " & PassReportId & " and mrf_title = '" & Mid(fldname, 2) & "'") = 0 Then
                                    strValue = "insert into med_report_field (mrf_report_id,mrf_column,mrf_title,mrf_orderby,mrf_position,"
                                    strValue = strValue & "mrf_width,mrf_group,mrf_total,mrf_count,mrf_grouptotalall,mrf_hide,mrf_type, "
                                    strValue = strValue & "mrf_selected_field,mrf_hide_allow,mrf_group_allow,mrf_total_allow, "
                                    strValue = strValue & "mrf_grptotal_allow,mrf_count_allow,mrf_formula,mrf_filter, "
                                    strValue = strValue & "mrf_fldnames,mrf_tabname,mrf_keyfield,mrf_groupby,mrf_wherekeyfield, "
                                    strValue = strValue & "mrf_todelete,Mrf_numeric_field,Mrf_Column_Removed,Mrf_edit_dt,Mrf_Grouptot_Disp,Mrf_Cont_Perc,Mrf_Procedure_arg,mrf_print_hide,Mrf_Average,Mrf_Num_Deno,Mrf_Formula_Set,TS,Mrf_Title_Default) values "
                                    strValue = strValue & "(" & PassReportId & ",'SUM(" & fldname & ")','" & Replace(Mid(fldname, 2), "_", " ") & "', 0," & lngCounter
                                    strValue = strValue & ",15,0,0,0,0,0,'" & ficdtype & "',1,0,0,0,0,0,0,0,'','','',0,'',1," & IIf(ficdtype = "N", "2", "0") & ",0,getdate(),0,0,0,0,0,1,0,getdate(),'" & Replace(Mid(fldname, 2), "_", " ") & "') "

                                    ExecuteQry(strValue)
                                    lngCounter = lngCounter + 1
                                End If
                                RecVal.MoveNext()
                            Loop
                            RecVal.Close()
                        Else
                            RecVal = New Recordset
                            ' Without categories, the field list comes from the view itself, by
                            ' reading its column metadata.
                            RecVal.Open("Select * From CategoryRepView", Con, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockOptimistic)
                            For lngCounter1 As Integer = 0 To RecVal.Fields.Count - 1
                                fldname = RecVal.Fields(lngCounter1).Name
                                ' ADO types 200, 202, 130, 133 and 134 (the character, date and
                                ' time types) are treated as text, and all others as numeric.
                                ' aOrder and aParticulars also appear here, but the title check
                                ' skips them because they were inserted above.
                                ficdtype = IIf(RecVal.Fields(lngCounter1).Type = 200 Or RecVal.Fields(lngCounter1).Type = 202 Or RecVal.Fields(lngCounter1).Type = 130 Or RecVal.Fields(lngCounter1).Type = 133 Or RecVal.Fields(lngCounter1).Type = 134, "T", "N")
                                If GetValueFromTbl("Select Count(*) From med_report_field where mrf_report_id = " & PassReportId & " and mrf_title = '" & Mid(fldname, 2) & "'") = 0 Then
                                    strValue = "insert into med_report_field (mrf_report_id,mrf_column,mrf_title,mrf_orderby,mrf_position,"
                                    strValue = strValue & "mrf_width,mrf_group,mrf_total,mrf_count,mrf_grouptotalall,mrf_hide,mrf_type, "
                                    strValue = strValue & "mrf_selected_field,mrf_hide_allow,mrf_group_allow,mrf_total_allow, "
                                    strValue = strValue & "mrf_grptotal_allow,mrf_count_allow,mrf_formula,mrf_filter, "
                                    strValue = strValue & "mrf_fldnames,mrf_tabname,mrf_keyfield,mrf_groupby,mrf_wherekeyfield, "
                                    strValue = strValue & "mrf_todelete,Mrf_numeric_field,Mrf_Column_Removed,Mrf_edit_dt,Mrf_Grouptot_Disp,Mrf_Cont_Perc,Mrf_Procedure_arg,mrf_print_hide,Mrf_Average,Mrf_Num_Deno,Mrf_Formula_Set,TS,Mrf_Title_Default) values "
                                    ' Numeric columns are stored as Sum(column) with mrf_groupby
                                    ' 0. Text columns keep the bare name with mrf_groupby 1 and
                                    ' Mrf_numeric_field 0.
                                    strValue = strValue & "(" & PassReportId & ",'" & IIf(ficdtype = "N", "Sum(" & fldname & ")", fldname) & "','" & Replace(Mid(fldname, 2), "_", " ") & "', 0," & lngCounter
                                    strValue = strValue & ",15,0,0,0,0,0,'" & ficdtype & "',1,0,0,0,0,0,0,0,'','',''," & _
                                        IIf(ficdtype = "N", "0", "1") & ",'',1," & IIf(ficdtype = "N", "2", "0") & _
                                        ",0,getdate(),0,0,0,0,0," & IIf(ficdtype = "T", 0, 1) & _
                                        ",0,getdate(),'" & Replace(Mid(fldname, 2), "_", " ") & "') "

                                    ExecuteQry(strValue)
                                    lngCounter = lngCounter + 1
                                End If
                            Next
                        End If
                    End If
                End If
' Reached by falling through, or by the jumps for an empty CateAxis or an empty CategoryMatrix;
' every one of these paths reports success.
CategorySkip:
                RepFieldView = True
                Exit Function
            Else
                If RecVal.State = ObjectStateEnum.adStateOpen Then
                    RecVal.Close()
                End If
                RepFieldView = False
            End If
        End If
        Exit Function
        ' 04/28/2000 end - changed for category skip
ErrHand:
        ' After the handler runs, the function's result stays False.
        ErrorHandler("OCX", "RepFieldView")
    End Function

    ''' <summary>
    ''' Keeps only ASCII digits and letters, in order, so Pain Relief-2 becomes PainRelief2.
    ''' RepFieldView puts the 'a' in front itself. A name with none of these characters yields
    ''' Nothing.
    ''' </summary>
    Public Function Title(ByVal TitleName As String) As String
        'Purpose  : To form the field names without any spaces and with prefix letter 'a'
        On Error GoTo ErrHand
        Dim i As Integer, TChar As String

        For i = 1 To Len(TitleName)
            TChar = Mid(TitleName, i, 1)
            ' The three ranges are the ASCII codes for the digits 0 to 9, lowercase letters and
            ' uppercase letters. Spaces, punctuation and underscores are dropped.
            If (Asc(TChar) >= 48 And Asc(TChar) <= 57) Or (Asc(TChar) >= 97 And Asc(TChar) <= 122) Or (Asc(TChar) >= 65 And Asc(TChar) <= 90) Then
                Title = Title & TChar
            End If
        Next
        Exit Function
ErrHand:
        ErrorHandler("OCX", "Title")
    End Function

#End Region
    Public Sub InitializeDates()
        ' Inits the date pickers to today's date, all format customizations and limits
        FromDTPicker.Format = DateTimePickerFormat.Custom
        ' This custom format shows the day before the month whatever the machine's regional
        ' setting is.
        FromDTPicker.CustomFormat = "dd/MM/yyyy"
        FromDTPicker.MaxDate = #12/31/9998#
        ' MaxDate is set before Value, so today's date always falls inside the allowed range.
        FromDTPicker.Value = Today()
        ToDTPicker.Format = DateTimePickerFormat.Custom
        ToDTPicker.CustomFormat = "dd/MM/yyyy"
        ToDTPicker.MaxDate = #12/31/9998#
        ToDTPicker.Value = Today()
        LoadMonthCombo()
    End Sub


End Class
