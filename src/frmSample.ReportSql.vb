Imports Infragistics.Win.UltraWinDataSource
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win
Imports System.Data.OleDb.OleDbException
Imports System.ComponentModel
Imports Infragistics.Documents.Excel
Imports Infragistics.Win.UltraWinGrid.ExcelExport
Imports System.Data.OleDb
Partial Public Class frmSample
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the SQL for PassReportId and stores it in ReportSql and StrQry. The parts are kept in
    ''' Reportfield, ReportTable, ReportFilter, ReportGroup, ReportHavingDtl and ReportOrderby.
    ''' Unless FromCtrlD is set, it first rewrites med_report_field rows: category columns, X-axis
    ''' matrix columns and columns of procedure-fed views. It then reads the field list, grouping,
    ''' having and filters back out of that table. Date handling, ordering, an optional product-type
    ''' union and the title label follow, and then the footer, user-note and AutoPrint steps. The
    ''' order matters because each later query reads rows that earlier steps wrote.
    ''' </summary>
    Public Sub CreateReportSql(ByVal PassReportId As Long)
        ' An error that is not trapped jumps to ErrHandler at the end. There it is reported
        ' through ErrorHandler and the method ends, so the report parts can be left partly built.
        On Error GoTo ErrHandler
        Dim mViewLock, mLockType, mViewCursor, mCursorType As Object
        Dim m_ConnFromDB As Object
        Dim bFromLink As Object
        Dim m_CatCod As String
        Dim ReportposCntr As Integer
        Dim CatField As String
        Dim ReportRs, DtRsl1, RepLovQry As Object
        Dim mDefGroup As Integer
        Dim lstr1 As Object
        Dim OrderLevel As Integer
        Dim tmpStrFilter As String
        Dim LinkValues As Object
        Dim mCheck1, sDate1 As String
        Dim mFilterWhere, mTypeCodes, mFilterExp, mtypeid As Object
        Dim TmpTypeName, tmpcodes As String
        Dim NovelActv, It_Is_SQL_Ent_As_Proc, posflag, mHavCols, bPreLoad As Object
        Dim TmpCatCode As String
        Dim TmpConnect, mCntOffVar As Object
        Dim mTypeWhere As String
        Dim mDefDecPlc As Object
        Dim mBracketPos As Integer
        Dim mTypecode As Object
        Dim mColName As String
        Dim strinsert As String
        Dim hPosition As Integer
        Dim mcolWidth As Object
        Dim mDataType As String
        Dim ascflg, hgroupby As Object
        Dim idx As Integer
        Dim RsQryFields As Object
        Dim i, Trc As Integer
        Dim sttleg, mArrRS, StTitleCompany, sttempcomp, sttitle, tmplstr1, mCntVar, mnovelty, TmpRepLovQry As Object
        Dim cntr As Integer
        Dim NavMenuId As Object
        Dim mLookIn As String
        Dim arrProc, TmpReportViewRs As Object
        Dim rspt, rssl As ADODB.Recordset
        Dim rs As New ADODB.Recordset
        Dim rsfld As New ADODB.Recordset
        rspt = New ADODB.Recordset
        rssl = New ADODB.Recordset
        Dim mrb_catname As String
        Dim arrcat, arrtmp, arrNavigate As Object
        Dim strSql As String
        Dim StHideAttrib As String
        Dim mTypePos As Integer
        Dim txtsf As String
        Dim rsrt As ADODB.Recordset
        Dim arrTblname As Object
        Dim strcode, tmpst As String
        Dim mCatGroup, mCatPos, mCatWidth As Integer
        Dim rsctr As ADODB.Recordset
        Dim mcode As String
        Dim cntofflg As Integer
        Dim rscom As ADODB.Recordset

        ' The security mode comes from RC_VALUE of the first RSM_conFIG row, compared
        ' case-insensitively. "USER" secures by the user id itself with type "U". Any other value
        ' looks up the employee's role id, passed to checknull with "0", and uses type "R".
        If UCase(GetValueFromTbl("Select RC_VALUE From RSM_conFIG")) = "USER" Then
            iSecurityId = iUserId
            iSecurityType = "U"
        Else
            iSecurityId = checknull(GetValueFromTbl("Select REM_ROLE_ID From RSM_EMPLOYEE_MASTER Where REM_EMP_ID = " & iUserId), "0")
            iSecurityType = "R"
        End If
        ' TitleCompany is cleared on every call, so the company-name lookup near the end of the
        ' method rebuilds it unless that lookup is skipped.
        TitleCompany = ""
        ' FromCtrlD skips all rebuilding of the field table and all filter assembly. The flag is
        ' cleared near the end of the method, so it affects only one call.
        If FromCtrlD Then
            mCntOffVar = False
            NovelActv = False
        Else
            'added for Rpos7TracDb
            If InStr(ConStr, "RPOS7") <> 0 And InStr(UCase(ConStr), "RPOS7TRACDB") = 0 Then
                ' ItIsRpos7, ItIsRpos6 and ItIsTrac come from substrings of ConStr. The shown code
                ' only ever sets them to True, so a flag set by an earlier call stays set. They
                ' choose the category-code renaming below and the inventory-type clause in
                ' SetMnuConfiguration.
                ItIsRpos7 = True
            End If
            If InStr(UCase(ConStr), "MEDISHOPDB") <> 0 And InStr(UCase(ConStr), "RPOSTRACDB") = 0 Then
                ItIsRpos6 = True
            End If
            If InStr(UCase(ConStr), "TRAC") <> 0 Or InStr(UCase(ConStr), "RAYACCOUNTS") <> 0 Then
                ItIsTrac = True
            End If
            Dim PrnT_Dest As String = GetSetting("RView", "LaserPrint", "LPrint", "")
            ' ReportID is taken from the argument only on this branch; with FromCtrlD the existing
            ' ReportID is used. The filter pieces and working flags are reset so nothing from the
            ' previous report carries over. StrOper becomes "%" and Groupby starts as "0".
            ReportID = PassReportId
            strPreFilter = ""
            ReportFilter = ""
            ReportFilterHaving = ""
            ReportHavingDtl = ""
            mCntOffVar = False
            mnovelty = 0
            NovelActv = False
            mCntVar = 0
            posflag = False
            It_Is_SQL_Ent_As_Proc = False
            bDefKeyCol = True
            StrOper = "%"
            mHavCols = False
            catfldflg = False
            ReportposCntr = 0
            OrderLevel = 0
            Groupby = CStr(0)
            CatField = ""
            rsfld = Nothing
            ' A matching med_report_base row marks the report as category-based through catfldflg.
            ' Its existing category columns span a range of positions. ReportposCntr becomes the
            ' first of them and OrderLevel one past the last: positions 3 to 5 give ReportposCntr
            ' 3 and OrderLevel 6. With no such columns, the NULL defaults give 1 and 1.
            strSql = "select * from med_report_base where mrf_category_id = 1 and mrb_id= " & PassReportId
            rsfld = New ADODB.Recordset
            rsfld.Open(strSql, Con)
            If Not rsfld.EOF Then
                catfldflg = True
                rsfld = Nothing
                strSql = "select min(mrf_position),max(mrf_position) from med_report_field where (mrf_column like '%MIH_CAT%' or mrf_column like '%MID_CAT%' or mrf_column like '%MCD_CAT%') and mrf_report_id= " & PassReportId
                rsfld = New ADODB.Recordset
                rsfld.Open(strSql, Con, ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockReadOnly)
                ReportposCntr = IIf(IsDBNull(rsfld.Fields(0).Value), 1, rsfld.Fields(0).Value)
                OrderLevel = IIf(IsDBNull(rsfld.Fields(1).Value), 0, rsfld.Fields(1).Value) + 1
            End If
            rsfld = Nothing
            If catfldflg Then
                ' With no type code list, or with "ALL", every active type is a candidate;
                ' otherwise only the listed codes are.
                If Len(mTypeCodes) = 0 Or UCase(mTypeCodes) = "ALL" Then
                    strSql = "select mtm_type_name,mtm_type_code from med_type_master where mtm_type_active='Y'"
                Else
                    strSql = "select mtm_type_name,mtm_type_code from med_type_master where mtm_type_code in(" & mTypeCodes & ")"
                End If
                ' For a linked report, LinkValues is split on the "!@#$%" delimiter. The first
                ' piece is taken as the type name and the last as the type id.
                If bFromLink = True Then
                    mTypecode = "mtm_type_code"
                    arrNavigate = Split(LinkValues, "!@#$%")
                    If UBound(arrNavigate) >= 0 Then
                        mtypeid = arrNavigate(UBound(arrNavigate))
                        TmpTypeName = arrNavigate(0)
                    End If
                End If
                ' When no type is chosen yet, the first row of the type query supplies both
                ' values. A NULL falls back to id 1 and an empty name.
                If TmpTypeName = "" And mtypeid = 0 Then
                    rsfld = New ADODB.Recordset
                    rsfld.Open(strSql, Con, ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockReadOnly)
                    mtypeid = IIf(IsDBNull(rsfld.Fields(1).Value), 1, rsfld.Fields(1).Value)
                    TmpTypeName = IIf(IsDBNull(rsfld.Fields(0).Value), "", rsfld.Fields(0).Value)
                End If
                ' Dropping CategoryMatrix fails when the view does not exist. Errors are therefore
                ' ignored for that one statement, and normal handling is restored right after it.
                On Error Resume Next
                modDB.ExecuteQry("Drop view CategoryMatrix")
                On Error GoTo ErrHandler
                ' For ItIsRpos7, m_CatCod is the type's X-axis category column. When one exists,
                ' CategoryMatrix is recreated to list the distinct category names of that axis.
                ' The header column name is mapped to the detail column by replacing
                ' "MIH_CATEGORY_" with "MID_CAT". Earlier generated matrix rows (mrf_todelete = 1)
                ' are deleted so they can be rebuilt below.
                If ItIsRpos7 Then
                    m_CatCod = GetValueFromTbl("select MCH_CAT_ANAME from med_category_hdr where mch_type_code = " & Val(mtypeid) & " AND MCH_AXIS = 'X'")
                    If m_CatCod <> "" Then
                        modDB.ExecuteQry("Create view CategoryMatrix as Select Distinct MCD_CAT_NAME,MCD_CAT_GRPCODE FROM med_item_dtl LEFT OUTER JOIN MED_CATEGORY_DTL ON  MCD_CAT_CODE= " & Replace(m_CatCod, "MIH_CATEGORY_", "MID_CAT") & " LEFT OUTER JOIN MED_CATEGORY_HDR ON MCH_CAT_ANAME = MCD_CAT_ANAME WHERE MCH_TYPE_CODE = " & Val(mtypeid) & " AND MCH_CAT_ENABLED = 'Y' AND MCH_AXIS = 'X'")
                        modDB.ExecuteQry("delete from med_report_field where mrf_todelete=1 and mrf_report_id=" & PassReportId)
                    End If
                End If
            End If
        End If

        ' m_DateFilterStr is rebuilt on each call. It stays empty for linked reports and when any
        ' of m_DateFilter, FromDate and ToDate is blank. A connection string containing "sql" uses
        ' the dates as given. Otherwise they are reformatted: day-first with time when
        ' m_TimeFilter is nonzero, else month-first and date only. datequalifier wraps each value.
        m_DateFilterStr = ""
        If m_DateFilter <> "" And FromDate <> "" And ToDate <> "" Then
            If m_I_Am_LinkedReport = False Then
                If InStr(LCase(Con.ConnectionString), "sql") <> 0 Then
                    m_DateFilterStr = m_DateFilter & " Between " & datequalifier & FromDate & datequalifier & " and " & datequalifier & ToDate & datequalifier
                Else
                    If m_TimeFilter <> 0 Then
                        m_DateFilterStr = m_DateFilter & " Between " & datequalifier & Format(CDate(FromDate), "dd/MM/yyyy HH:mm:ss") & datequalifier & " and " & datequalifier & Format(CDate(ToDate), "dd/MM/yyyy HH:mm:ss") & datequalifier
                    Else
                        m_DateFilterStr = m_DateFilter & " Between " & datequalifier & Format(CDate(FromDate), "MM/dd/yyyy") & datequalifier & " and " & datequalifier & Format(CDate(ToDate), "MM/dd/yyyy") & datequalifier
                    End If
                End If
            End If
        End If
        rsfld = Nothing
        ' Selected fields that are SUM or COUNT expressions mean the report aggregates, so txtsf
        ' becomes True and Groupby becomes "1". Later this gives non-aggregate columns group-by
        ' numbers and wraps view columns in sum().
        strSql = "select * from med_report_field where (mrf_column like 'SUM%' or mrf_column like 'COUNT(%' or mrf_column like 'COUNT (%') and mrf_selected_field <> 0 and (mrf_formula <> 1 or mrf_filter<>1) and mrf_report_id=" & PassReportId
        rsfld = New ADODB.Recordset
        rsfld.Open(strSql, Con, ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockReadOnly)
        txtsf = False
        If Not rsfld.EOF Then
            txtsf = True
            Groupby = CStr(1)
        Else
            Groupby = CStr(0)
        End If
        If Not FromCtrlD Then
            ' A MIH_MITEM_TYPE condition in mFilterWhere is cut out and reused against
            ' med_type_master to find the type id. The slice starts one character before the
            ' column name and ends at the first ")" after it. In "x=1 AND (MIH_MITEM_TYPE=3)" it
            ' yields "(MIH_MITEM_TYPE=3)", which is rewritten to "(MTM_TYPE_CODE=3)". A NULL code
            ' keeps the previous mtypeid.
            If InStr(UCase(mFilterWhere), "MIH_MITEM_TYPE") <> 0 Then
                mTypePos = InStr(UCase(mFilterWhere), "MIH_MITEM_TYPE")
                mBracketPos = InStr(Mid(UCase(mFilterWhere), mTypePos), ")")
                mTypeWhere = Mid(mFilterWhere, mTypePos - 1, mBracketPos + 1)
                mTypeWhere = Replace(UCase(mTypeWhere), "MIH_MITEM_TYPE", "MTM_TYPE_CODE")
                rsfld = New ADODB.Recordset
                strSql = "select mtm_type_code from med_type_master where " & mTypeWhere
                rsfld.Open(strSql, Con, mCursorType, mLockType)
                mtypeid = IIf(IsDBNull(rsfld.Fields("mtm_type_code").Value), mtypeid, rsfld.Fields("mtm_type_code").Value)
            End If
            rsfld = Nothing
            ' When RepFieldView returns True, the report needs an X-axis column; without one, a
            ' message is raised and the build stops. When it returns False, category-based reports
            ' get their category columns regenerated below.
            If RepFieldView(PassReportId, m_CatCod) Then
                If m_CatCod = "" Then
                    RaiseEvent MessageNavigateTo("X-Axis Not Assigned", 4000)
                    Exit Sub
                End If
            Else
                If catfldflg Then
                    rsfld = Nothing
                    strcode = ""
                    ' When med_category_hdr has RETAIL_OUTLET_ID, only headers of one outlet are
                    ' used. That outlet is the largest company_map code, passed to checknull with
                    ' "0".
                    If CheckColumnPresence("med_category_hdr", "RETAIL_OUTLET_ID") Then
                        strSql = "select * from med_category_hdr where mch_type_code = " & mtypeid & " and mch_cat_enabled='Y' and Retail_Outlet_id = " & checknull(GetValueFromTbl("Select max(code) from company_map"), "0") & " order by mch_cat_sequence"
                    Else
                        strSql = "select * from med_category_hdr where mch_type_code = " & mtypeid & " and mch_cat_enabled='Y' order by mch_cat_sequence"
                    End If
                    rsfld = New ADODB.Recordset
                    rsfld.Open(strSql, Con, ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockReadOnly)
                    ' Fields at ReportposCntr and after are shifted to make room for the category
                    ' block. The shift is the header count minus the span of the old block: 4
                    ' headers with ReportposCntr 3 and OrderLevel 6 give 4 - 3 = 1. A count of
                    ' zero is treated as 1, so the single default category still gets a slot.
                    modDB.ExecuteQry("update med_report_field set mrf_position=mrf_position + " & IIf(rsfld.RecordCount = 0, 1, rsfld.RecordCount) - (OrderLevel - ReportposCntr) & " where mrf_report_id=" & PassReportId & " and mrf_position >= " & ReportposCntr)
                    ' Old category columns are deleted, except generated matrix rows, which have
                    ' mrf_todelete set. If any field still sits at or below the header count,
                    ' every field is then shifted up by that count.
                    modDB.ExecuteQry("delete from med_report_field where (mrf_column like '%MIH_CAT%' or mrf_column like '%MID_CAT%' or mrf_column like '%MCD_CAT%') and mrf_report_id= " & PassReportId & " and mrf_todelete is NULL")
                    If GetValueFromTbl("Select Count(*) From Med_Report_Field where mrf_report_id=" & PassReportId & " and mrf_position <= " & IIf(rsfld.RecordCount = 0, 1, rsfld.RecordCount)) > 0 Then
                        modDB.ExecuteQry("update med_report_field set mrf_position=mrf_position + " & IIf(rsfld.RecordCount = 0, 1, rsfld.RecordCount) & " where mrf_report_id=" & PassReportId)
                    End If
                    i = 1
                    ' With no enabled category headers, one fixed pair is inserted. It is a hidden
                    ' numeric code column for MIH_CATEGORY_1 and a visible text name column from
                    ' the join alias MCD1. The code row takes Groupby and the name row Groupby +
                    ' 1, so Groupby advances by 2 per pair when grouping is on.
                    If rsfld.RecordCount = 0 Then
                        strSql = "insert into med_report_field (mrf_report_id,mrf_column,mrf_title,mrf_orderby,mrf_position,"
                        strSql = strSql & "mrf_width,mrf_group,mrf_total,mrf_count,mrf_grouptotalall,mrf_hide,mrf_type, "
                        strSql = strSql & "mrf_selected_field,mrf_hide_allow,mrf_group_allow,mrf_total_allow, "
                        strSql = strSql & "mrf_grptotal_allow,mrf_count_allow,mrf_formula,mrf_filter, "
                        strSql = strSql & "mrf_fldnames,mrf_tabname,mrf_keyfield,mrf_groupby,mrf_wherekeyfield,Mrf_numeric_field,Mrf_Column_Removed,Mrf_edit_dt,Mrf_Grouptot_Disp,Mrf_cont_Perc,Mrf_Procedure_arg,mrf_print_hide,Mrf_Average,Mrf_Num_Deno,Mrf_Formula_Set,TS,Mrf_Title_Default) "
                        strSql = strSql & "values (" & PassReportId & ",'MIH_CATEGORY_1', "
                        strSql = strSql & "'Category-1 Code',0," & Microsoft.VisualBasic.Str(ReportposCntr) & ",10,0,0,0,0,1,'N',"
                        strSql = strSql & "1,0,0,0,0,0,0,0,'','',''," & IIf(Groupby <> 0, Groupby, 0) & ",'',2,0,getdate(),0,0,0,0,0,1,0,getdate(),'Category-1 Code')"
                        modDB.ExecuteQry(strSql)
                        If ItIsRpos7 Then
                            mDefGroup = IIf(IsDBNull(rsfld.Fields("MCH_defgrouprpt").Value), 0, rsfld.Fields("MCH_defgrouprpt").Value)
                        End If
                        strSql = "insert into med_report_field (mrf_report_id,mrf_column,mrf_title,mrf_orderby,mrf_position,"
                        strSql = strSql & "mrf_width,mrf_group,mrf_total,mrf_count,mrf_grouptotalall,mrf_hide,mrf_type, "
                        strSql = strSql & "mrf_selected_field,mrf_hide_allow,mrf_group_allow,mrf_total_allow, "
                        strSql = strSql & "mrf_grptotal_allow,mrf_count_allow,mrf_formula,mrf_filter, "
                        strSql = strSql & "mrf_fldnames,mrf_tabname,mrf_keyfield,mrf_groupby,mrf_wherekeyfield,Mrf_numeric_field,Mrf_Column_Removed,Mrf_edit_dt,Mrf_Grouptot_Disp,Mrf_cont_Perc,Mrf_Procedure_arg,mrf_print_hide,Mrf_Average,Mrf_Num_Deno,Mrf_Formula_Set,TS,Mrf_Title_Default) "
                        strSql = strSql & "values (" & PassReportId & ",'MCD" & LTrim(Microsoft.VisualBasic.Str(i)) & ".MCD_CAT_NAME', "
                        ' mDefGroup comes from the header, and only for ItIsRpos7. It sets the
                        ' name column's order-by and group values, and a value of 1 also forces
                        ' the column to position 1.
                        strSql = strSql & "'Category-1'," & mDefGroup & "," & IIf(mDefGroup = 1, 1, Microsoft.VisualBasic.Str(ReportposCntr)) & " ,20," & mDefGroup & ",0,0,0,0,'T',"
                        strSql = strSql & "1,0,0,0,0,0,0,0,'','',''," & IIf(Groupby <> 0, Groupby + 1, 0) & ",'',2,0,getdate(),0,0,0,0,0,0,0,getdate(),'Category-1')"
                        modDB.ExecuteQry(strSql)
                        If Groupby <> 0 Then
                            Groupby = Groupby + 2
                        End If
                        ReportposCntr = ReportposCntr + 1
                        ' CatField gathers one left join of med_category_dtl per category, aliased
                        ' mcd1, mcd2 and so on by i. Each join matches the item's category code
                        ' and type. SetMnuConfiguration appends CatField to the source query while
                        ' catfldflg is True. Where headers carry RETAIL_OUTLET_ID, the join also
                        ' matches the outlet of the table prefix taken from mrb_catfldname before
                        ' its first ".".
                        CatField = CatField & " left outer join med_category_dtl as mcd" & LTrim(Microsoft.VisualBasic.Str(i)) & " on mcd" & LTrim(Microsoft.VisualBasic.Str(i)) & ".mcd_cat_code=MIH_CATEGORY_1 and mcd" & LTrim(Microsoft.VisualBasic.Str(i)) & ".mcd_type_code=mih_mitem_type"
                        If CheckColumnPresence("med_category_hdr", "RETAIL_OUTLET_ID") Then
                            mrb_catname = GetValueFromTbl("Select mrb_catfldname From med_Report_base Where Mrb_id = " & PassReportId)
                            CatField = CatField & " and MCD" & LTrim(Microsoft.VisualBasic.Str(i)) & ".RETAIL_OUTLET_ID = " & Microsoft.VisualBasic.Left(mrb_catname, InStr(mrb_catname, ".") - 1) & ".RETAIL_OUTLET_ID "
                        End If
                        i = i + 1
                    Else
                        ' Each enabled header, in mch_cat_sequence order, gets a code column and a
                        ' name column, unless it is the X-axis category, whose values become
                        ' matrix columns instead. Every header gets the LOV column below. i counts
                        ' headers from 1 and names the join alias, so it advances for the X-axis
                        ' header too.
                        While Not rsfld.EOF
                            If Trim(rsfld.Fields("mch_cat_aname").Value) <> Trim(m_CatCod) Then
                                strSql = "insert into med_report_field (mrf_report_id,mrf_column,mrf_title,mrf_orderby,mrf_position,"
                                strSql = strSql & "mrf_width,mrf_group,mrf_total,mrf_count,mrf_grouptotalall,mrf_hide,mrf_type, "
                                strSql = strSql & "mrf_selected_field,mrf_hide_allow,mrf_group_allow,mrf_total_allow, "
                                strSql = strSql & "mrf_grptotal_allow,mrf_count_allow,mrf_formula,mrf_filter, "
                                strSql = strSql & "mrf_fldnames,mrf_tabname,mrf_keyfield,mrf_groupby,mrf_wherekeyfield,Mrf_numeric_field,Mrf_Column_Removed,Mrf_edit_dt,Mrf_Grouptot_Disp,Mrf_cont_Perc,Mrf_Procedure_arg,mrf_print_hide,Mrf_Average,Mrf_Num_Deno,Mrf_Formula_Set,TS,Mrf_Title_Default) "
                                strSql = strSql & "values (" & PassReportId & ",'" & rsfld.Fields("mch_cat_aname").Value & "', "
                                strSql = strSql & "'" & Replace(rsfld.Fields("mch_cat_display_name").Value, "'", "''") & " Code',0," & ReportposCntr.ToString & ",10,0,0,0,0,1,'N',"
                                strSql = strSql & "1,0,0,0,0,0,0,0,'','',''," & IIf(Groupby <> 0, Groupby, 0) & ",'',2,0,getdate(),0,0,0,0,0,1,0,getdate(),'" & Replace(rsfld.Fields("mch_cat_display_name").Value, "'", "''") & " Code')"
                                modDB.ExecuteQry(strSql)
                                If ItIsRpos7 Then
                                    mDefGroup = IIf(IsDBNull(rsfld.Fields("MCH_defgrouprpt").Value), 0, rsfld.Fields("MCH_defgrouprpt").Value)
                                End If
                                strSql = "insert into med_report_field (mrf_report_id,mrf_column,mrf_title,mrf_orderby,mrf_position,"
                                strSql = strSql & "mrf_width,mrf_group,mrf_total,mrf_count,mrf_grouptotalall,mrf_hide,mrf_type, "
                                strSql = strSql & "mrf_selected_field,mrf_hide_allow,mrf_group_allow,mrf_total_allow, "
                                strSql = strSql & "mrf_grptotal_allow,mrf_count_allow,mrf_formula,mrf_filter, "
                                strSql = strSql & "mrf_fldnames,mrf_tabname,mrf_keyfield,mrf_groupby,mrf_wherekeyfield,Mrf_numeric_field,Mrf_Column_Removed,Mrf_edit_dt,Mrf_Grouptot_Disp,Mrf_cont_Perc,Mrf_Procedure_arg,mrf_print_hide,Mrf_Average,Mrf_Num_Deno,Mrf_Formula_Set,TS,Mrf_Title_Default) "
                                strSql = strSql & "values (" & PassReportId & ",'MCD" & LTrim(i.ToString) & ".MCD_CAT_NAME', "
                                strSql = strSql & "'" & Replace(rsfld.Fields("mch_cat_display_name").Value, "'", "''") & "'," & mDefGroup & "," & IIf(mDefGroup = 1, 1, ReportposCntr.ToString) & ",20," & mDefGroup & ",0,0,0,0,'T',"
                                strSql = strSql & "1,0,0,0,0,0,0,0,'','',''," & IIf(Groupby <> 0, Groupby + 1, 0) & ",'',2,0,getdate(),0,0,0,0,0,0,0,getdate(),'" & Replace(rsfld.Fields("mch_cat_display_name").Value, "'", "''") & "')"
                                modDB.ExecuteQry(strSql)
                            End If
                            ' The LOV row is a hidden filter source with Mrf_Load_Currentlov set
                            ' to 1. It lists distinct category names from MED_CATEGORY_DTL, keyed
                            ' by MCD_CAT_CODE and limited to this type and category column. Single
                            ' quotes in display names are doubled so each SQL literal stays
                            ' intact.
                            strSql = "insert into med_report_field (mrf_report_id,mrf_column,mrf_title,mrf_orderby,mrf_position,"
                            strSql = strSql & "mrf_width,mrf_group,mrf_total,mrf_count,mrf_grouptotalall,mrf_hide,mrf_type, "
                            strSql = strSql & "mrf_selected_field,mrf_hide_allow,mrf_group_allow,mrf_total_allow, "
                            strSql = strSql & "mrf_grptotal_allow,mrf_count_allow,mrf_formula,mrf_filter, "
                            strSql = strSql & "mrf_fldnames,mrf_tabname,mrf_keyfield,mrf_groupby,mrf_wherekeyfield,Mrf_numeric_field,Mrf_Load_Currentlov,Mrf_Column_Removed,Mrf_TblName_desc,Mrf_Lov_FldName,Mrf_edit_dt,Mrf_Grouptot_Disp,Mrf_cont_Perc,Mrf_Procedure_arg,mrf_print_hide,Mrf_Average,Mrf_Num_Deno,Mrf_Formula_Set,TS,Mrf_Title_Default) "
                            strSql = strSql & "values (" & PassReportId & ",'" & rsfld.Fields("mch_cat_aname").Value & "', "
                            strSql = strSql & "'" & Replace(rsfld.Fields("mch_cat_display_name").Value, "'", "''") & " LOV',0," & ReportposCntr.ToString & ",10,0,0,0,0,1,'N',"
                            strSql = strSql & "1,0,0,0,0,0,0,0,'Distinct MCD_CAT_NAME','MED_CATEGORY_DTL','MCD_CAT_CODE'," & IIf(Groupby <> 0, Groupby, 0) & ",'Where MCD_TYPE_CODE = " & mtypeid & " AND MCD_CAT_ANAME = ''" & rsfld.Fields("mch_cat_aname").Value & "''',2,1,0,'" & Replace(rsfld.Fields("mch_cat_display_name").Value, "'", "''") & "','Category Name,Category Code',getdate(),0,0,0,0,0,0,0,getdate(),'" & Replace(rsfld.Fields("mch_cat_display_name").Value, "'", "''") & " LOV') "
                            modDB.ExecuteQry(strSql)
                            If Groupby <> 0 Then
                                Groupby = Groupby + 2
                            End If
                            ReportposCntr = ReportposCntr + 1
                            rsctr = New ADODB.Recordset
                            rsctr = Nothing
                            ' mrb_category_code holds entries separated by ";", with parts
                            ' separated by "#": sequence, width, position and an optional group
                            ' flag. The entry whose sequence equals i sets width and position on
                            ' this header's code and name columns, and the group flag on the name
                            ' column when present. For "1#15#3;2#20#4#1" and i = 2, width 20,
                            ' position 4 and group 1 apply, and tmpst collects "1,2". An empty
                            ' value becomes "0" and skips this step.
                            mcode = checknull(GetValueFromTbl("Select mrb_category_code From Med_Report_Base Where Mrb_Id = " & PassReportId), "0")
                            If Len(mcode) = 0 Then
                                mcode = 0
                            End If
                            If mcode <> "0" Then
                                arrcat = Split(mcode, ";")
                                tmpst = ""
                                For idx = 0 To UBound(arrcat)
                                    arrtmp = Split(arrcat(idx), "#")
                                    tmpst = tmpst & arrtmp(0) & ","
                                    If arrtmp(0) = i And UBound(arrtmp) > 0 Then
                                        mCatWidth = arrtmp(1)
                                        mCatPos = arrtmp(2)
                                        If UBound(arrtmp) > 2 Then
                                            mCatGroup = arrtmp(3)
                                        End If
                                        modDB.ExecuteQry("Update Med_Report_Field Set mrf_width = " & arrtmp(1) & ",mrf_position =" & arrtmp(2) & " where mrf_report_id =" & ReportID & " and mrf_column = '" & rsfld.Fields("mch_cat_aname").Value & "'")
                                        modDB.ExecuteQry("Update Med_Report_Field Set mrf_width = " & arrtmp(1) & ",mrf_position =" & arrtmp(2) & If(UBound(arrtmp) > 2, ",mrf_group =" & arrtmp(3), "") & " where mrf_report_id =" & ReportID & " and mrf_column = 'MCD" & LTrim(Microsoft.VisualBasic.Str(i)) & ".MCD_CAT_NAME'")
                                    End If
                                Next
                                rsctr = New ADODB.Recordset
                                ' The trailing comma is dropped so tmpst forms a valid IN list. If
                                ' a header with this category column has a sequence outside that
                                ' list, the code column is marked removed and the name column is
                                ' hidden and removed. Otherwise the category joins strcode.
                                tmpst = Microsoft.VisualBasic.Left(tmpst, Len(tmpst) - 1)
                                If CheckColumnPresence("med_category_hdr", "RETAIL_OUTLET_ID") Then
                                    rsctr.Open("Select * From Med_Category_Hdr Where Retail_outlet_id = " & checknull(GetValueFromTbl("Select max(code) from company_map"), "0") & " and mch_type_code = " & mtypeid & " and mch_cat_sequence not in (" & tmpst & ") and mch_cat_aname = '" & rsfld.Fields("mch_cat_aname").Value & "'", Con, ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockReadOnly)
                                Else
                                    rsctr.Open("Select * From Med_Category_Hdr Where mch_type_code = " & mtypeid & " and mch_cat_sequence not in (" & tmpst & ") and mch_cat_aname = '" & rsfld.Fields("mch_cat_aname").Value & "'", Con, ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockReadOnly)
                                End If
                                If Not rsctr.EOF Then
                                    modDB.ExecuteQry("Update Med_Report_Field Set mrf_hide_allow = 1,mrf_column_removed =1 where mrf_report_id =" & PassReportId & " and mrf_column = '" & rsctr.Fields("Mch_Cat_Aname").Value & "' and mrf_title not like '%LOV'")
                                    modDB.ExecuteQry("Update Med_Report_Field Set mrf_hide = 1, mrf_hide_allow = 1,mrf_column_removed =1 where mrf_report_id =" & PassReportId & " and mrf_column = 'MCD" & LTrim(i.ToString) & ".MCD_CAT_NAME'")
                                Else
                                    If ItIsRpos7 Then
                                        ' Each strcode entry has the form key@column followed by
                                        ' "#". For ItIsRpos7, the key part maps "MIH_CATEGORY_" to
                                        ' "MID_CAT". tmpcodes gains one "#" for each category
                                        ' added and is used below to reposition LOV relations.
                                        strcode = strcode & Replace(Trim(rsfld.Fields("mch_cat_aname").Value), "MIH_CATEGORY_", "MID_CAT") & "@" & Trim(rsfld.Fields("mch_cat_aname").Value) & "#"
                                    Else
                                        strcode = strcode & Trim(rsfld.Fields("mch_cat_aname").Value) & "@" & Trim(rsfld.Fields("mch_cat_aname").Value) & "#"
                                    End If
                                    tmpcodes = tmpcodes & "#"
                                End If
                                rsctr.Close()
                            Else
                                If ItIsRpos7 Then
                                    strcode = strcode & Replace(Trim(rsfld.Fields("mch_cat_aname").Value), "MIH_CATEGORY_", "MID_CAT") & "@" & Trim(rsfld.Fields("mch_cat_aname").Value) & "#"
                                Else
                                    strcode = strcode & Trim(rsfld.Fields("mch_cat_aname").Value) & "@" & Trim(rsfld.Fields("mch_cat_aname").Value) & "#"
                                End If
                                tmpcodes = tmpcodes & "#"
                            End If
                            CatField = CatField & " left outer join med_category_dtl as mcd" & LTrim(i.ToString) & " on mcd" & LTrim(i.ToString) & ".mcd_cat_code=" & rsfld.Fields("mch_cat_aname").Value & " and mcd" & LTrim(i.ToString) & ".mcd_type_code=mih_mitem_type"
                            If CheckColumnPresence("med_category_hdr", "RETAIL_OUTLET_ID") Then
                                mrb_catname = GetValueFromTbl("Select mrb_catfldname From med_Report_base Where Mrb_id = " & PassReportId)
                                CatField = CatField & " and MCD" & LTrim(i.ToString) & ".RETAIL_OUTLET_ID = " & Microsoft.VisualBasic.Left(mrb_catname, InStr(mrb_catname, ".") - 1) & ".RETAIL_OUTLET_ID "
                            End If
                            i = i + 1
                            rsfld.MoveNext()
                        End While
                        ' The final "#" is trimmed. Company and division pairs are then appended
                        ' as "#mih_compid@col" and "#mih_diviid@col". They come from the first two
                        ' med_company or med_division fields, ordered by mrf_fldnames.
                        If Trim(strcode) <> "" Then
                            strcode = Microsoft.VisualBasic.Left(strcode, Len(strcode) - 1)
                        End If
                        If CheckColumnPresence("med_category_hdr", "RETAIL_OUTLET_ID") Then
                            rssl = New ADODB.Recordset
                            rssl.Open("Select mrf_column from med_report_field where (mrf_tabname = 'med_company' or mrf_tabname = 'med_division') and mrf_fldnames <> '' and mrf_report_id = " & PassReportId & " order by mrf_fldnames", Con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                            If Not rssl.EOF Then
                                strcode = strcode & "#mih_compid@" & rssl.Fields(0).Value
                                rssl.MoveNext()
                                If Not rssl.EOF Then strcode = strcode & "#mih_diviid@" & rssl.Fields(0).Value
                            End If
                        Else
                            rssl = New ADODB.Recordset
                            rssl.Open("Select mrf_column from med_report_field where (mrf_tabname = 'med_company' or mrf_tabname = 'med_division') and mrf_fldnames <> '' and mrf_report_id = " & PassReportId & " order by mrf_fldnames", Con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                            If Not rssl.EOF Then
                                strcode = strcode & "#mih_compid@" & rssl.Fields(0).Value
                                rssl.MoveNext()
                                If Not rssl.EOF Then strcode = strcode & "#mih_diviid@" & rssl.Fields(0).Value
                            End If
                        End If
                        ' LOV fields keyed on mih_item_code receive the whole strcode as their
                        ' relation list. Other LOV fields first have every tmpcodes run removed
                        ' and then get it as a prefix, so repeated runs keep one prefix. With
                        ' tmpcodes "##", a value "##x" becomes "x" and then "##x" again.
                        modDB.ExecuteQry("Update Med_Report_Field Set Mrf_LovRel_KeyField ='" & strcode & "' where mrf_Load_currentlov <> 0 and (mrf_Fldnames <> '' And mrf_Fldnames <> '0') and mrf_keyfield = 'mih_item_code' and Mrf_Report_Id =" & PassReportId)
                        modDB.ExecuteQry("Update Med_Report_Field Set Mrf_LovRel_KeyField = Replace(Mrf_LovRel_KeyField,'" & tmpcodes & "','') where mrf_Load_currentlov <> 0 and (mrf_Fldnames <> '' And mrf_Fldnames <> '0') and mrf_keyfield <> 'mih_item_code' and Mrf_Report_Id =" & PassReportId)
                        modDB.ExecuteQry("Update Med_Report_Field Set Mrf_LovRel_KeyField = '" & tmpcodes & "' + Mrf_LovRel_KeyField where mrf_Load_currentlov <> 0 and (mrf_Fldnames <> '' And mrf_Fldnames <> '0') and mrf_keyfield <> 'mih_item_code' and Mrf_Report_Id =" & PassReportId)
                    End If
                End If
                rspt = New ADODB.Recordset
                ' With an X-axis category, every generated matrix column starts out removed. For
                ' each distinct name in CategoryMatrix and each visible, non-filter axis field, a
                ' "name-title" column is inserted once, checked by title. Its expression sums the
                ' field only where the category name matches, with "SUM" stripped from the
                ' upper-cased column. Flags read as "False" become 0, and anything else becomes 1.
                If m_CatCod <> "" Then
                    cntofflg = 0
                    modDB.ExecuteQry("Update Med_Report_Field Set Mrf_Column_Removed = 1 Where Mrf_todelete = 1 and Mrf_Report_Id = " & PassReportId & "")
                    rspt.Open("Select * from CategoryMatrix", Con, mCursorType, mLockType)
                    While Not rspt.EOF
                        rssl = New ADODB.Recordset
                        strSql = "select * from med_report_field where mrf_cat_axis = 1 and mrf_report_id= " & PassReportId & " and (mrf_todelete =0 or mrf_todelete is null) and mrf_filter = 0 and mrf_hide = 0 order by mrf_position"
                        rssl.Open(strSql, Con, mCursorType, mLockType)
                        While Not rssl.EOF
                            If GetValueFromTbl("Select Count(*) From med_report_field where mrf_report_id = " & PassReportId & " and mrf_title = '" & rspt.Fields(0).Value & "-" & rssl.Fields("mrf_title").Value & "'") = 0 Then
                                strSql = "insert into med_report_field (mrf_report_id,mrf_column,mrf_title,mrf_orderby,mrf_position,"
                                strSql = strSql & "mrf_width,mrf_group,mrf_total,mrf_count,mrf_grouptotalall,mrf_hide,mrf_type, "
                                strSql = strSql & "mrf_selected_field,mrf_hide_allow,mrf_group_allow,mrf_total_allow, "
                                strSql = strSql & "mrf_grptotal_allow,mrf_count_allow,mrf_formula,mrf_filter, "
                                strSql = strSql & "mrf_fldnames,mrf_tabname,mrf_keyfield,mrf_groupby,mrf_wherekeyfield,mrf_todelete,Mrf_numeric_field,Mrf_Column_Removed,Mrf_edit_dt,Mrf_Grouptot_Disp,Mrf_cont_Perc,Mrf_Procedure_arg,mrf_print_hide,Mrf_Average,Mrf_Num_Deno,Mrf_Formula_Set,TS,Mrf_Title_Default) "
                                strSql = strSql & "values (" & PassReportId & ",'sum(case when " & Replace(m_CatCod, "MIH_CATEGORY_", "MCD") & ".MCD_CAT_NAME=''" & rspt.Fields(0).Value & " '' then " & Replace(UCase(rssl.Fields("mrf_column").Value), "SUM", "") & " else 0 end)', "
                                strSql = strSql & "'" & rspt.Fields(0).Value & "-" & rssl.Fields("mrf_title").Value & "',0," & rssl.Fields("mrf_position").Value & "," & rssl.Fields("mrf_width").Value & "," & IIf(rssl.Fields("mrf_group").Value = "False", 0, 1) & "," & IIf(rssl.Fields("mrf_total").Value = "False", 0, 1) & "," & IIf(rssl.Fields("mrf_count").Value = "False", 0, 1) & "," & IIf(rssl.Fields("mrf_grouptotalall").Value = "False", 0, 1) & "," & IIf(rssl.Fields("mrf_hide").Value = "False", 0, 1) & ",'" & rssl.Fields("mrf_Type").Value & "',"
                                strSql = strSql & "" & IIf(rssl.Fields("mrf_selected_field").Value = "False", 0, 1) & "," & IIf(rssl.Fields("mrf_hide_allow").Value = "False", 0, 1) & "," & IIf(rssl.Fields("mrf_group_allow").Value = "False", 0, 1) & "," & IIf(rssl.Fields("mrf_total_allow").Value = "False", 0, 1) & "," & IIf(rssl.Fields("mrf_grptotal_allow").Value = "False", 0, 1) & "," & IIf(rssl.Fields("mrf_count_allow").Value = "False", 0, 1) & "," & IIf(rssl.Fields("mrf_formula").Value = "False", 0, 1) & "," & IIf(rssl.Fields("mrf_filter").Value = "False", 0, 1) & ",'','','',0,'',1,2,1,getdate(),0,0,0,0,0,1,0,getdate(),'" & rspt.Fields(0).Value & "-" & rssl.Fields("mrf_title").Value & "') "
                                modDB.ExecuteQry(strSql)
                            End If
                            ' A matrix column is restored only when a filter term on the X-axis
                            ' column has, at the same index in reportHeadingsLOV, a heading list
                            ' containing this name followed by a comma. mFilterWhere and
                            ' reportHeadingsLOV must therefore list their terms in the same order.
                            arrcat = Split(mFilterWhere, " AND ")
                            arrtmp = Split(reportHeadingsLOV, ", ")
                            For idx = 0 To UBound(arrcat)
                                If InStr(arrcat(idx), m_CatCod) <> 0 Then
                                    If InStr(arrtmp(idx), rspt.Fields(0).Value & ",") <> 0 Then
                                        modDB.ExecuteQry("Update Med_Report_Field Set Mrf_Column_Removed = 0 Where Mrf_todelete = 1 and Mrf_Report_Id = " & PassReportId & " and Mrf_Title = '" & rspt.Fields(0).Value & "-" & rssl.Fields("mrf_title").Value & "'")
                                        cntofflg = cntofflg + 1
                                    End If
                                End If
                            Next
                            rssl.MoveNext()
                        End While
                        rssl.Close()
                        rspt.MoveNext()
                    End While
                    ' When no filter term restored a category column, every generated matrix
                    ' column is shown again.
                    If cntofflg = 0 Then
                        modDB.ExecuteQry("Update Med_Report_Field Set Mrf_Column_Removed = 0 Where Mrf_todelete = 1 and Mrf_Report_Id = " & PassReportId & "")
                    End If
                    rspt.Close()
                ElseIf catfldflg Then
                    modDB.ExecuteQry("Delete From med_report_field Where Mrf_Report_Id =" & PassReportId & " and Mrf_Todelete = 1 and mrf_column like '%mcd_cat_name%'")
                End If
                CDVSelected = False
                CDLQry = ""
                CompSp = ""
            End If
            ' FilterQry joins ReportFilter with " and ", or opens it with " Where ".
            If FilterQry <> "" Then
                If ReportFilter <> "" Then
                    ReportFilter = ReportFilter & " and " & FilterQry
                Else
                    ReportFilter = ReportFilter & " Where " & FilterQry
                End If
            End If
            rs = Nothing
            rs = New ADODB.Recordset
            ' A report whose mrb_procedure starts with "EXEC" fills views before fields are read.
            ' The text is upper-cased and split on " GO ", and each batch is prepared by
            ' PassArgument and run with errors ignored. An error text about an invalid substring
            ' length is treated as an empty result and ends the build with a message.
            rs.Open("Select mrb_lookin,* from med_report_Base where mrb_id=" & PassReportId & " ", Con, ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rs.EOF Then
                If IsDBNull(rs.Fields("mrb_procedure").Value) = False And IsDBNull(rs.Fields("mrb_procedure").Value) = False And Microsoft.VisualBasic.Left(rs.Fields("mrb_procedure").Value.ToString, 4).ToUpper = "EXEC" Then
                    mLookIn = Trim(rs.Fields("mrb_procedure").Value)
                    arrcat = Split(UCase(mLookIn), " GO ")
                    For i = 0 To UBound(arrcat)
                        arrProc = arrcat(i)
                        arrProc = PassArgument(arrProc, "", 0)
                        'procedure Execting here for validating the procedure
                        On Error Resume Next
                        modDB.ExecuteQry(arrProc)
                        If InStr(LCase(Err.Description), "invalid length parameter passed to the substring function") <> 0 Then
                            RaiseEvent MessageNavigateTo("No Records Available", 4000)
                            Exit Sub
                        End If
                        On Error GoTo ErrHandler
                    Next
                    ' mrb_retviewname lists the views to import. mrb_fixedcol gives, at the same
                    ' index, the first field index to import from each view, so leading columns
                    ' can be skipped. When Mrb_Del_Field is 1, earlier generated fields are
                    ' cleared first. New fields are placed after the current maximum position and
                    ' group-by number.
                    arrcat = Split(Trim(rs.Fields("mrb_retviewname").Value), ",")
                    arrtmp = Split(Trim(rs.Fields("mrb_fixedcol").Value), ",")
                    If GetValueFromTbl("Select Mrb_Del_Field from Med_Report_base Where mrb_id=" & PassReportId) = 1 Then
                        modDB.ExecuteQry("delete from med_report_field where mrf_todelete=1 and mrf_report_id=" & PassReportId)
                    End If
                    rsfld = New ADODB.Recordset
                    strSql = "select isnull(max(mrf_position),0) mrf_position,isnull(Max(Mrf_groupby),0) Mrf_groupby from med_report_field where mrf_report_id = " & PassReportId
                    rsfld.Open(strSql, Con, ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockReadOnly)
                    hPosition = rsfld.Fields(0).Value + 1
                    hgroupby = rsfld.Fields(1).Value + 1
                    For i = 0 To UBound(arrcat)
                        arrTblname = arrcat(i)
                        mDefDecPlc = Val(arrtmp(i))
                        If rsfld.State = ADODB.ObjectStateEnum.adStateOpen Then
                            rsfld.Close()
                        End If
                        rsfld = New ADODB.Recordset
                        rsfld.Open("Select * from " & arrTblname, Con, ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockReadOnly)
                        For Trc = mDefDecPlc To rsfld.Fields.Count - 1
                            mColName = rsfld.Fields(Trc).Name
                            ' The five listed ADO type codes mark a column as text ("T"); all
                            ' other types mark it numeric ("N"). mcolWidth is 0 for text and 1 for
                            ' numeric. It feeds the total flags, not the width, which is fixed at
                            ' 15.
                            mDataType = IIf(rsfld.Fields(Trc).Type = 200 Or rsfld.Fields(Trc).Type = 202 Or rsfld.Fields(Trc).Type = 130 Or rsfld.Fields(Trc).Type = 133 Or rsfld.Fields(Trc).Type = 134, "T", "N")
                            mcolWidth = IIf(mDataType = "T", 0, 1)
                            ' A column is added only when no row has the same title and column.
                            ' Columns of views whose name contains "PERC" keep their raw value and
                            ' get a " %" title. Other columns are wrapped in sum() when the report
                            ' aggregates. Rows with the same column, or with the raw name as
                            ' title, are deleted just before the insert, so reruns do not
                            ' duplicate them.
                            If GetValueFromTbl("Select count(*) from med_report_field where mrf_report_id =" & PassReportId & " and mrf_title = '" & IIf(InStr(UCase(arrTblname), "PERC") <> 0, mColName & " %", mColName) & "' and mrf_column ='" & IIf(txtsf And InStr(UCase(Trim(arrTblname)), "PERC") = 0, "sum(" & arrTblname & ".[" & mColName & "])", "" & arrTblname & ".[" & mColName & "]") & "'") = 0 Then
                                strinsert = "insert into med_report_field (mrf_report_id,mrf_column,mrf_title,mrf_orderby,mrf_position,"
                                strinsert = strinsert & "mrf_width,mrf_group,mrf_total,mrf_count,mrf_grouptotalall,mrf_hide,mrf_type, "
                                strinsert = strinsert & "mrf_selected_field,mrf_hide_allow,mrf_group_allow,mrf_total_allow, "
                                strinsert = strinsert & "mrf_grptotal_allow,mrf_count_allow,mrf_formula,mrf_filter, "
                                strinsert = strinsert & "mrf_fldnames,mrf_tabname,mrf_keyfield,mrf_groupby,mrf_wherekeyfield, "
                                strinsert = strinsert & "mrf_todelete,Mrf_numeric_field,Mrf_Column_Removed,Mrf_edit_dt,Mrf_Grouptot_Disp,Mrf_cont_Perc,Mrf_Procedure_arg,mrf_print_hide,Mrf_Average,Mrf_Num_Deno,Mrf_Formula_Set,TS,Mrf_Title_Default) values "
                                strinsert = strinsert & "(" & PassReportId & IIf(txtsf And InStr(UCase(Trim(arrTblname)), "PERC") = 0, ",'sum(" & arrTblname & ".[" & mColName & "])','", ",'" & arrTblname & ".[" & mColName & "]','") & IIf(InStr(UCase(arrTblname), "PERC") <> 0, Replace(mColName, "_", " ") & " %", Replace(mColName, "_", " ")) & "',0," & hPosition
                                ' Only unsummed columns get a group-by number, and only while
                                ' Groupby is nonzero; hgroupby then advances with each insert.
                                ' hPosition advances with each insert so new columns follow
                                ' existing ones. Underscores in names become spaces in titles.
                                strinsert = strinsert & ",15,0," & IIf(InStr(UCase(arrTblname), "PERC") <> 0, 0, mcolWidth) & ",0,0,0,'" & mDataType & "',1,0,0," & mcolWidth & ",0,0,1,0,'','',''," & IIf(Not (txtsf And InStr(UCase(Trim(arrTblname)), "PERC") = 0) And Groupby <> 0, hgroupby, 0) & ",'',1,2,0,getdate(),0,0,0,0,0," & mcolWidth & ",0,getdate(),'" & IIf(InStr(UCase(arrTblname), "PERC") <> 0, Replace(mColName, "_", " ") & " %", Replace(mColName, "_", " ")) & "')"
                                modDB.ExecuteQry("Delete From Med_Report_Field Where mrf_report_id = " & PassReportId & " and mrf_column ='" & IIf(txtsf And InStr(UCase(Trim(arrTblname)), "PERC") = 0, "sum(" & arrTblname & ".[" & mColName & "])", "" & arrTblname & ".[" & mColName & "]") & "'")
                                modDB.ExecuteQry("Delete From Med_Report_Field Where mrf_report_id = " & PassReportId & " and mrf_title ='" & mColName & "'")
                                modDB.ExecuteQry(strinsert)
                                hPosition = hPosition + 1
                                If Groupby <> 0 Then
                                    hgroupby = hgroupby + 1
                                End If
                            End If
                        Next
                    Next
                    rsfld = Nothing
                End If
            End If
            rs.Close()
            If tmpStrFilter = ReportFilter And Trim(tmpStrFilter) <> "" Then
                Exit Sub
            End If
            ' The report parts are cleared before SetMnuConfiguration refills them from
            ' med_report_base. It sets the title, the source query (with CatField for category
            ' reports), the where clause and the print settings.
            Reportfield = ""
            ReportSql = ""
            ReportTitle = ""
            ReportTable = ""
            ReportGroup = ""
            ReportWhere = ""
            ReportOrderby = ""
            ReportWhereVertical = ""
            ReportHideAttrib = ""
            rsrt = New ADODB.Recordset
            SetMnuConfiguration(CatField)
            rsrt = New ADODB.Recordset
            Str = ""
            ' The group-by list is built in one SQL batch. COALESCE joins mrf_column of rows with
            ' nonzero mrf_groupby, in mrf_groupby order and separated by ", ". Removed columns and
            ' category-detail LOV rows are left out. Columns A and B give "Group by A, B"; no rows
            ' give an empty ReportGroup.
            Str = "Declare @Flds Varchar(8000)" & vbCrLf
            Str = Str & " SELECT @Flds = COALESCE(@Flds + ', ', '') + mrf_column " _
                    & " FROM med_report_field WHERE  mrf_report_id =  " & Val(ReportID) & " and mrf_groupby <> 0 and (Mrf_Column_Removed = 0 or mrf_column_removed is null) " _
                    & "and (mrf_tabname <> 'MED_CATEGORY_DTL' or mrf_tabname is NULL) order by mrf_groupby"
            Str = Str & " Select isnull(@Flds,'')"
            rsrt.Open(Str, Con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If Not rsrt.EOF Then
                ReportGroup = rsrt.Fields(0).Value
            End If
            ReportGroup = IIf(Len(Trim(ReportGroup)) <> 0, "Group by " & ReportGroup, "")
            rsrt = Nothing

            rsrt = New ADODB.Recordset
            ' A non-empty Mrb_Having is appended to ReportGroup as a Having clause. Any earlier
            ' ReportHavingDtl then has "Having" replaced by "and", so it continues that clause
            ' instead of opening a second one.
            rsrt.Open("select Mrb_Having from Med_Report_base where mrb_id=" & ReportID, Con)
            If Not rsrt.EOF Then
                If rsrt.Fields("Mrb_Having").Value.ToString <> "" Then
                    ReportHaving = ""
                    ReportHaving = " Having " & rsrt.Fields("Mrb_Having").Value
                    ReportGroup = ReportGroup & " " & ReportHaving & " "
                    If ReportHavingDtl <> "" Then
                        ReportHavingDtl = Replace(ReportHavingDtl, "Having", "and")
                    End If
                End If
            End If
            rsrt = Nothing

            rsrt = New ADODB.Recordset
            ' The first field with a form name supplies NavigateCol. Without one, NavigateCol and
            ' NavMenuId are cleared.
            rsrt.Open("Select * from med_report_field where mrf_form_name<>'' and mrf_form_name is not null and mrf_report_id=" & ReportID & "", Con)
            If Not rsrt.EOF Then
                NavigateCol = (rsrt.Fields("mrf_form_control").Value).ToString
                cntr = 1
            Else
                NavigateCol = ""
                NavMenuId = ""
                cntr = 1
            End If
            rsrt = Nothing

            rsrt = New ADODB.Recordset
            ' At least one selected, unremoved, non-filter field is required. With none, the build
            ' stops with a message and ReportSql stays empty.
            rsrt.Open("select * from med_report_field where mrf_report_id=" & ReportID & " and mrf_selected_field<>0 and (Mrf_Column_Removed = 0 or mrf_column_removed is null) " _
                    & "and mrf_filter=0 and (mrf_tabname <> 'MED_CATEGORY_DTL' or mrf_tabname is NULL) order by mrf_position", Con)
            If rsrt.EOF Then
                ' Prevent Further Executions. Must Save the Report for further Operations.
                RaiseEvent MessageNavigateTo("No Fields available for the report", 5000)
                Exit Sub
            End If
            NavigateMenuID = ""
            Dim ArrField(rsrt.RecordCount) As String
            Dim arrFlds As Object
            Dim mnavigate As Object
            mnavigate = GetValueFromTbl("Select Count(*) From med_report_field where mrf_report_id = " & PassReportId & " and Mrf_Formula_cond is not null and Mrf_Formula_cond <> ''")
            ReDim arrFlds(mnavigate)
            rsrt = New ADODB.Recordset
            Str = ""
            Str = "Declare @Flds Varchar(8000)" & vbCrLf
            ' Each selected field becomes a column plus an alias. Numeric fields with mrf_num_deno
            ' above 1 are divided by it. When mrf_title_default is set, the alias is that title
            ' plus a suffix chosen by the denominator, in brackets; otherwise mrf_title is used.
            ' Column SUM(X), type N, denominator 1000 and default title Sales give "SUM(X)/1000
            ' [Sales in Ths] ".
            Str = Str & " SELECT @Flds = COALESCE(@Flds + ', ', '') + mrf_column + Case When isnull(mrf_num_deno,1) = 1 and mrf_type = 'N' then '' when isnull(mrf_num_deno,1) = 0 and mrf_type = 'N' then '' when isnull(mrf_num_deno,1) > 1 and mrf_type = 'N' then '/' + Rtrim(ltrim(Str(mrf_num_deno))) else '' end + ' [' + case isnull(mrf_title_default, '') when '0' then mrf_title when '' then mrf_title when ' ' then mrf_title else mrf_title_default + Case mrf_num_deno when 10 then ' in Ts' when 100 then ' in Hs' when 1000 then ' in Ths' when 10000 then ' in TTs' when 100000 then ' in Ls' when 10000000 then ' in Cr' else '' end + '] '  end " _
                    & " FROM med_report_field WHERE  mrf_report_id =  " & Val(ReportID) & " and mrf_selected_field<>0 and (Mrf_Column_Removed = 0 or mrf_column_removed is null) " _
                    & "and mrf_filter=0 and (mrf_tabname <> 'MED_CATEGORY_DTL' or mrf_tabname is NULL) order by mrf_position"
            Str = Str & " Select @Flds"
            rsrt.Open(Str, Con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If Not rsrt.EOF Then
                Reportfield = rsrt.Fields(0).Value
            End If

            ' A dangling connective is trimmed from the end of each filter text. When the last
            ' five characters trim to "and", the last four are cut, so "where a=1 and " becomes
            ' "where a=1 ". Likewise, a trailing " or " loses its last three characters.
            If Trim(ReportFilter) <> "" Then
                If Trim(Mid(ReportFilter, Len(ReportFilter) - 4, 5)) = "and" Then
                    ReportFilter = Microsoft.VisualBasic.Left(ReportFilter, Len(ReportFilter) - 4)
                End If
                If Trim(Mid(ReportFilter, Len(ReportFilter) - 3, 4)) = "or" Then
                    ReportFilter = Microsoft.VisualBasic.Left(ReportFilter, Len(ReportFilter) - 3)
                End If
            End If
            If Trim(ReportFilterHaving) <> "" Then
                If Trim(Mid(ReportFilterHaving, Len(ReportFilterHaving) - 4, 5)) = "and" Then
                    ReportFilterHaving = Microsoft.VisualBasic.Left(ReportFilterHaving, Len(ReportFilterHaving) - 4)
                End If
                If Trim(Mid(ReportFilterHaving, Len(ReportFilterHaving) - 3, 4)) = "or" Then
                    ReportFilterHaving = Microsoft.VisualBasic.Left(ReportFilterHaving, Len(ReportFilterHaving) - 3)
                End If
            End If
            ' ReportWhere, mFilterWhere, mFilterExp and ReportWhereVertical are added in turn.
            ' Each is joined with " and " when a filter already exists, or else starts a " where "
            ' clause. "#" in ReportWhereVertical is replaced by the type id. Filter-level having
            ' terms join ReportHavingDtl in the same way.
            If Trim(ReportFilter) <> "" And Trim(ReportWhere) <> "" Then
                ReportFilter = ReportFilter & " and " & ReportWhere
            ElseIf Trim(ReportWhere) <> "" Then
                ReportFilter = IIf(Len(Trim(ReportWhere)) <> 0, " where " & ReportWhere, "")
            End If
            If Trim(ReportFilter) <> "" And Trim(mFilterWhere) <> "" Then
                ReportFilter = ReportFilter & " and " & mFilterWhere
            ElseIf Trim(mFilterWhere) <> "" Then
                ReportFilter = IIf(Len(Trim(mFilterWhere)) <> 0, " where " & mFilterWhere, "")
            End If
            If Trim(ReportFilter) <> "" And Trim(mFilterExp) <> "" Then
                ReportFilter = ReportFilter & " and " & mFilterExp
            ElseIf Trim(mFilterExp) <> "" Then
                ReportFilter = IIf(Len(Trim(mFilterExp)) <> 0, " where " & mFilterExp, "")
            End If
            If (Trim(ReportFilter) <> "") And (Trim(ReportWhereVertical) <> "") Then
                ReportFilter = ReportFilter & " and " & Replace(ReportWhereVertical, "#", mtypeid)
            ElseIf Trim(ReportWhereVertical) <> "" Then
                ReportFilter = IIf(Len(Trim(ReportWhereVertical)) <> 0, " where " & Replace(ReportWhereVertical, "#", mtypeid), "")
            End If
            If Trim(ReportHavingDtl) <> "" And Trim(ReportFilterHaving) <> "" Then
                ReportHavingDtl = ReportHavingDtl & " and " & ReportFilterHaving
            ElseIf Trim(ReportFilterHaving) <> "" Then
                ReportHavingDtl = " Having " & ReportFilterHaving
            End If
        End If

        ' Only an interactive view (not printing, not linked, not generating a view) refreshes the
        ' date filter. For FromCtrlD, the X-axis column is looked up again and RepFieldView is
        ' rerun. The ordering is then left unchanged by jumping to skipfilter.
        If bPrint = False And m_I_Am_LinkedReport = False And bGenerateView = False Then
            If FromCtrlD = True Then
                If ItIsRpos7 = True Then
                    m_CatCod = GetValueFromTbl("select MCH_CAT_ANAME from med_category_hdr where mch_type_code = " & Val(mtypeid) & " AND MCH_AXIS = 'X'")
                End If
                ascflg = False
                RepFieldView(PassReportId, m_CatCod)
            End If
            If FromDate <> "" And ToDate <> "" And m_DateFilterStr <> "" Then
                Call FunDtinsFltr(FromDate, ToDate, ReportID, IsTime)
            End If
            ' ReportDateFltr holds the date clause. When TmpReportDateFltr holds the previous
            ' clause, it is replaced in place, so repeated refreshes do not stack clauses.
            If Trim(ReportFilter) <> "" And Trim(ReportDateFltr) <> "" Then
                If TmpReportDateFltr <> "" Then
                    'Replace The Common DateFltr from previous Set To The Latest One.
                    ReportFilter = Replace(ReportFilter, TmpReportDateFltr, ReportDateFltr)
                Else
                    ReportFilter = ReportFilter & " And " & ReportDateFltr
                End If
            ElseIf Trim(ReportDateFltr) <> "" Then
                If TmpReportDateFltr <> "" Then
                    'Replace The Common DateFltr from previous Set To The Latest One.
                    ReportFilter = Replace(ReportFilter, TmpReportDateFltr, ReportDateFltr)
                Else
                    ReportFilter = "where " & ReportDateFltr
                End If
            End If

            If FromCtrlD Then
                GoTo skipfilter
            End If
        End If

        rsrt = New ADODB.Recordset
        Str = ""
        Str = "Declare @Flds Varchar(8000)" & vbCrLf
        ' Order-by columns are listed in mrf_orderby order. " Desc" is added once at the end when
        ' m_IsAscendingOrder is nonzero, so it applies only to the last column: "Order by A, B
        ' Desc" still sorts A ascending.
        Str = Str & "SELECT @Flds = COALESCE(@Flds + ', ', '') + mrf_column FROM med_report_field WHERE  mrf_report_id =  " _
            & Val(ReportID) & "  and mrf_orderby <> 0 and Mrf_Column_Removed = 0 and ((mrf_formula = 0 and mrf_filter=0) or (mrf_formula =0 and mrf_filter <> 0 and mrf_type ='D') or (mrf_formula <> 0 and mrf_filter = 0 and mrf_type <>'D')) and mrf_selected_field<>0 order by mrf_orderby" & vbCrLf
        Str = Str & "Select @Flds"
        rsrt.Open(Str, Con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If Not rsrt.EOF Then
            ReportOrderby = IIf(IsDBNull(rsrt.Fields(0).Value), "", rsrt.Fields(0).Value)
        End If
        If Len(Trim(ReportOrderby)) <> 0 Then
            ReportOrderby = "Order by " & ReportOrderby
            ReportOrderby = ReportOrderby & IIf(m_IsAscendingOrder = 0, "", " Desc")
        End If
skipfilter:

        ' With m_DateReplac nonzero, two 12-character values are read after "BETWEEN", from the
        ' date clause or from ReportFilter when it holds one. The first starts 8 characters after
        ' "BETWEEN" and the second 17 after the first. This fits a quoted 10-character date such
        ' as 'dd/mm/yyyy', which is 12 characters, followed by " and ".
        If m_DateReplac <> 0 Then
            If ReportFilter = "" Then
                'Extract the data range from the ReportDateFilter
                mCheck1 = Mid(ReportDateFltr, InStr(UCase(ReportDateFltr), "BETWEEN") + 8, 12)
                sDate1 = Mid(ReportDateFltr, InStr(ReportDateFltr, mCheck1) + 17, 12)
            ElseIf InStr(UCase(ReportFilter), "BETWEEN") <> 0 Then
                mCheck1 = Mid(ReportFilter, InStr(UCase(ReportFilter), "BETWEEN") + 8, 12)
                sDate1 = Mid(ReportFilter, InStr(ReportFilter, mCheck1) + 17, 12)
            End If
            If Len(mCheck1) <> 0 Then
                ' The forms of GETDATE() with one day subtracted become the start value before
                ' plain GETDATE() becomes the end value. In the reverse order, GETDATE()-1 would
                ' turn into the end value followed by "-1". These replacements also upper-case
                ' Reportfield and ReportTable.
                Reportfield = Replace(UCase(Reportfield), "GETDATE()-1", mCheck1)
                Reportfield = Replace(UCase(Reportfield), "GETDATE() - 1", mCheck1)
                Reportfield = Replace(UCase(Reportfield), "GETDATE() -1", mCheck1)
                Reportfield = Replace(UCase(Reportfield), "GETDATE()- 1", mCheck1)
                ReportTable = Replace(UCase(ReportTable), "GETDATE()-1", mCheck1)
                ReportTable = Replace(UCase(ReportTable), "GETDATE() - 1", mCheck1)
                ReportTable = Replace(UCase(ReportTable), "GETDATE() -1", mCheck1)
                ReportTable = Replace(UCase(ReportTable), "GETDATE()- 1", mCheck1)
            End If
            If Len(sDate1) <> 0 Then
                Reportfield = Replace(UCase(Reportfield), "GETDATE()", sDate1)
                ReportTable = Replace(UCase(ReportTable), "GETDATE()", sDate1)
            End If
            ' When Med_Report_Field_View exists and both values were read, the CategoryRepView
            ' definition is fetched with Sp_helptext. It gets the same replacements and is run
            ' with CREATE turned into ALTER, so the view itself uses the chosen dates. The date
            ' clause is then removed from ReportFilter, and ChkMrffCustom clears the custom and
            ' time filter rows.
            If CheckTableExistence("Med_Report_Field_View", Con) = True And Not Len(mCheck1) = 0 And Not Len(sDate1) = 0 Then
                rsfld = New ADODB.Recordset
                rsfld.Open("Select * from Med_Report_Field_View Where MRFV_Report_Id =" & PassReportId & " Order by MRFV_Orderby", Con, mViewCursor, mViewLock)
                If Not rsfld.EOF Then
                    strSql = ""
                    rspt.Open("Sp_helptext CategoryRepView", Con, mViewCursor, mViewLock)
                    While Not rspt.EOF
                        strSql = strSql & rspt.Fields(0).Value
                        rspt.MoveNext()
                    End While
                    rspt.Close()
                    strSql = Replace(UCase(strSql), "GETDATE()-1", mCheck1)
                    strSql = Replace(UCase(strSql), "GETDATE() - 1", mCheck1)
                    strSql = Replace(UCase(strSql), "GETDATE() -1", mCheck1)
                    strSql = Replace(UCase(strSql), "GETDATE()- 1", mCheck1)
                    strSql = Replace(UCase(strSql), "GETDATE()", sDate1)
                    strSql = Replace(UCase(strSql), "CREATE", "ALTER")
                    modDB.ExecuteQry(strSql)
                End If

                If ReportDateFltr <> "" Then
                    ReportFilter = Replace(ReportFilter, " And " & ReportDateFltr, "")
                    ReportFilter = Replace(ReportFilter, "where " & ReportDateFltr, "")
                    Call ChkMrffCustom()
                End If
                rsfld.Close()
            End If
            ' The date clause is removed, and the custom and time filter rows cleared, whenever
            ' date replacement is on, even when the view step did not run.
            If ReportDateFltr <> "" Then
                ReportFilter = Replace(ReportFilter, " And " & ReportDateFltr, "")
                ReportFilter = Replace(ReportFilter, "where " & ReportDateFltr, "")
                Call ChkMrffCustom()
            End If
        End If
        TmpReportSql4ColRe = ""
        TmpReportfield = ""
        ' m_DateFilterStr is joined with " and " when ReportFilter already contains " WHERE ",
        ' checked case-insensitively; otherwise it opens a Where clause.
        If m_DateFilterStr <> "" And m_I_Am_LinkedReport = False Then
            If InStr(UCase(ReportFilter), " WHERE ", CompareMethod.Text) <> 0 Then
                ReportFilter = ReportFilter & " and " & m_DateFilterStr
            Else
                ReportFilter = ReportFilter & " Where " & m_DateFilterStr
            End If
        End If
        ' A non-MSSQL source whose table text contains "database" keeps its case. Otherwise the
        ' statement is upper-cased, and two more texts are built: m_Str, a count over the same
        ' source and filter, and TopReportQry, the statement without its leading select.
        If UseMSSQLDB = False And InStr(LCase(ReportTable), "database") <> 0 Then
            ReportSql = "select " & Reportfield & " " & ReportTable & " " & ReportFilter & " " & ReportGroup & " " & ReportHavingDtl & " " & ReportOrderby
        Else
            ReportSql = UCase("select " & Reportfield & " " & ReportTable & " " & ReportFilter & " " & ReportGroup & " " & ReportHavingDtl & " " & ReportOrderby)
            m_Str = UCase("select Count(*) " & ReportTable & " " & ReportFilter)
            TopReportQry = UCase(Reportfield & " " & ReportTable & " " & ReportFilter & " " & ReportGroup & " " & ReportHavingDtl & " " & ReportOrderby)
        End If
        ' These copies are taken before the union step below can change ReportSql.
        TmpReportfield = Reportfield
        TmpReportSql4ColRe = ReportSql

        ' When the filter excludes product type 4, in any of the four spacing forms, a UNION ALL
        ' branch for type 4 is added. In that branch, category columns are renamed to
        ' mrb_catfldname, <<DBPATH>> is replaced when m_ConnFromDB is set, the exclusion becomes
        ' MIH_PRODTYPE=4 and a type-4 condition is added. ORDER BY moves to the end, because SQL
        ' accepts only one ordering for the whole union.
        If Not FromCtrlD And (InStr(UCase(ReportFilter), "MIH_PRODTYPE<>4") <> 0 Or InStr(UCase(ReportFilter), "MIH_PRODTYPE <>4") <> 0 Or InStr(UCase(ReportFilter), "MIH_PRODTYPE <> 4") <> 0 Or InStr(UCase(ReportFilter), "MIH_PRODTYPE<> 4") <> 0) Then
            TmpCatCode = GetValueFromTbl("select mrb_catfldname from med_report_base where mrb_id=" & PassReportId)
            Reportfield = UCase(Reportfield)
            Reportfield1 = Replace(Replace(Reportfield, "MIH.MIH_CATEGORY_", TmpCatCode), "MIH_CATEGORY_", TmpCatCode)
            ReportTable = UCase(ReportTable)
            ReportTable1 = Replace(Replace(ReportTable, "MIH.MIH_CATEGORY_", TmpCatCode), "MIH_CATEGORY_", TmpCatCode)
            If m_ConnFromDB <> "" Then
                ReportTable1 = Replace(ReportTable1, "<<DBPATH>>", m_ConnFromDB)
            End If
            ReportFilter = UCase(ReportFilter)
            reportfilter1 = Replace(Replace(ReportFilter, "MIH.MIH_CATEGORY_", TmpCatCode), "MIH_CATEGORY_", TmpCatCode)
            reportfilter1 = Replace(reportfilter1, "MIH_PRODTYPE<>4", "MIH_PRODTYPE=4")
            reportfilter1 = Replace(reportfilter1, "MIH_PRODTYPE <>4", "MIH_PRODTYPE=4")
            reportfilter1 = Replace(reportfilter1, "MIH_PRODTYPE<> 4", "MIH_PRODTYPE=4")
            reportfilter1 = Replace(reportfilter1, "MIH_PRODTYPE <> 4", "MIH_PRODTYPE=4")
            ReportGroup = UCase(ReportGroup)
            ReportGroup1 = Replace(Replace(ReportGroup, "MIH.MIH_CATEGORY_", TmpCatCode), "MIH_CATEGORY_", TmpCatCode)
            ReportOrderby = UCase(ReportOrderby)
            ReportOrderby1 = Replace(Replace(ReportOrderby, "MIH.MIH_CATEGORY_", TmpCatCode), "MIH_CATEGORY_", TmpCatCode)
            If ReportOrderby1 <> "" Then
                ReportSql = Replace(ReportSql, ReportOrderby, "")
            End If
            ReportSql = ReportSql & " union all select " & Reportfield1 & " " & ReportTable1 & " " & reportfilter1 & IIf(Trim(reportfilter1) <> "", " and mih_prodtype=4", " where mih_prodtype=4") & " " & ReportGroup1 & " " & ReportOrderby1
        End If
        ' FromCtrlD is cleared so the next call rebuilds everything.
        FromCtrlD = False
        ReportViewRs = Nothing
        ' TitleCompany comes from companymast on connections whose string contains a certain
        ' substring. Otherwise, when it is still empty, all med_company names are joined: ",A,B"
        ' becomes "A,B" once Mid cuts the leading comma.
        If InStr(LCase(Con.ConnectionString), "raymedi") <> 0 Then
            TitleCompany = GetValueFromTbl("select cname from companymast")
        ElseIf Trim(TitleCompany) = "" Then
            rscom = New ADODB.Recordset
            rscom.Open("select mc_name from med_company", Con)
            While Not rscom.EOF
                TitleCompany = TitleCompany & "," & rscom.Fields(0).Value
                rscom.MoveNext()
            End While
            TitleCompany = Mid(TitleCompany, 2)
            rscom = Nothing
        End If

        lblTitle.Text = ""
        ' The label shows the company names when there are any, the report id and its name from
        ' med_report_base, and today's date and time.
        lblTitle.Text = IIf(TitleCompany <> "", "Company :" & TitleCompany & Space(5), "") & "Report Title(" & ReportID & ") : " & GetValueFromTbl("select mrb_name from med_report_base where mrb_id = " & ReportID) & Space(5) & "Date :" & Format(Today, "dd/MM/yyyy") & " Time :" & TimeOfDay

        sttitle = "Report Title (" & ReportID & ")"
        sttempcomp = m_ReportName
        StTitleCompany = TitleCompany
        sttleg = 20

        ' NoRec stops the method before the footer, user-note and print steps.
        If NoRec = True Then
            Exit Sub
        End If

        mArrRS = DtRsl1
        RsQryFields = ReportRs
        StHideAttrib = ReportHideAttrib
        TmpConnect = Nothing
        TmpConnect = Con
        TmpRepLovQry = Nothing
        TmpRepLovQry = RepLovQry
        TmpReportViewRs = Nothing
        TmpReportViewRs = ReportViewRs
        bPreLoad = True
        tmplstr1 = Nothing
        bPreLoad = False
        tmplstr1 = lstr1
        Con = TmpConnect
        TmpConnect = Nothing

        MenuChecks()
        ' Con.State 0 is the ADO closed state. A closed connection ends the method before the
        ' footer and printing steps.
        If Con.State = 0 Then
            Exit Sub
        End If

        ' The footer and user-note lookups run only for on-screen use. CheckForUSerNote can only
        ' set UserNote to True.
        If bPrint = False And bGenerateView = False Then
            Call CheckForFooter(ReportID, Con)
            Call CheckForUSerNote(ReportID, Con)
        End If

        ' AutoPrint acts only when bPrint is set. StrQry receives the final statement afterwards.
        AutoPrint()
        StrQry = ReportSql

        Exit Sub
ErrHandler:
        ErrorHandler("OCX", "CreateReportSql")
    End Sub

End Class
