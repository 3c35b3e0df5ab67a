' Loads per-report settings for the current ReportID from med_report_base and related tables into
' members of frmSample, where other report code reads them. SetMnuConfiguration fills most print
' and layout flags, plus the report SQL and where text, from one query. GetSkip, AssignRptTitle
' and CheckForUSerNote each set one more member. Queries run through the shared Con connection or
' a passed-in one. ReportID must be set before these methods run, because their SQL is built from
' it.
Option Strict Off
Option Explicit On
Imports ADODB
Partial Public Class frmSample
    Inherits System.Windows.Forms.Form




    ''' <summary>
    ''' Reads mrb_Skip_space for ReportID. Unless C:\PrintColSkip.ini exists and that value is
    ''' nonzero, SkipForward and ReverseSkip are reset to 0; otherwise both keep their current
    ''' values.
    ''' </summary>
    Public Function GetSkip()
        On Error GoTo ErrHand

        Dim objFile


        objFile = My.Computer.FileSystem

        Dim SkipSql As String
        ' A connection string that contains "sql" in any case gets SQL Server ISNULL(x,0). Any
        ' other gets the Access form, where ISNULL returns nonzero for a null field, so iif yields
        ' 0, and yields the stored value otherwise.
        If InStr(LCase(Con.ConnectionString), "sql") <> 0 Then
            SkipSql = "select ISNULL(mrb_Skip_space,0) from med_report_base where mrb_id = " & ReportID
        Else
            SkipSql = "select iif(ISNULL(mrb_Skip_space)<>0,0,mrb_Skip_space) from med_report_base where mrb_id = " & ReportID
        End If
        Dim SkipCheck As Integer
        SkipCheck = GetValueFromTbl(SkipSql)

        If objFile.FileExists("C:\PrintColSkip.ini") = True And SkipCheck <> 0 Then

        Else
            SkipForward = 0
            ReverseSkip = 0
        End If

        Exit Function

' Errors are shown with a " get skip" suffix and execution resumes at the next statement. If the
' lookup fails, SkipCheck stays 0 and the else branch still resets both skip values.
ErrHand:
        MsgBox(Err.Description + " get skip")
        Resume Next

    End Function


    Public Function MenuChecks()

    End Function
    Public Function CheckForFooter(ByVal Id As Long, ByVal con As ADODB.Connection)
        Dim RecSet1 = New ADODB.Recordset
        RecSet1.Open("Select * from Med_REport_Footer where mrf_report_id = " & Id & " order by mrf_footer_id ", con)

    End Function
    ''' <summary>
    ''' Sets UserNote to True when med_report_usernote has at least one row for Id. With no rows,
    ''' UserNote is left as it was rather than set to False.
    ''' </summary>
    Public Function CheckForUSerNote(ByVal Id As Long, ByVal con As ADODB.Connection)
        Dim bNoteFound
        Dim RecSet1 As New Recordset
        RecSet1.Open("Select * from med_report_usernote where mru_report_id = " & Id & " order by mru_usernote_id ", con)
        If Not RecSet1.EOF Then
            bNoteFound = True
            UserNote = True
        End If
        RecSet1 = Nothing

    End Function

    Public Function ChkMrffCustom()
        On Error Resume Next

        ' This clears the custom or time filter rows of ReportID, and any error is ignored.
        ExecuteQry("delete from  Med_report_field_filter where mrff_report_id = " & ReportID & " and (mrff_custom = 1 or mrff_time = 1)")

    End Function

    ''' <summary>
    ''' Lists the connection's tables through the ADO schema and searches TABLE_NAME for the given
    ''' name. Find leaves the recordset at EOF when nothing matches, which gives False.
    ''' </summary>
    Public Function CheckTableExistence(ByVal sTblName As String, ByVal con As ADODB.Connection) As Boolean
        On Error GoTo ErrHand
        Dim adoSchemaTbls As New ADODB.Recordset
        adoSchemaTbls = con.OpenSchema(SchemaEnum.adSchemaTables)
        adoSchemaTbls.Find("TABLE_NAME = '" & sTblName & "'", , ADODB.SearchDirectionEnum.adSearchForward, 1)
        If Not adoSchemaTbls.EOF Then
            CheckTableExistence = True
        Else
            CheckTableExistence = False
        End If
        adoSchemaTbls.Close()
        adoSchemaTbls = Nothing
        Exit Function
' Any error jumps here, and the function returns its default of False.
ErrHand:

    End Function

    Public Sub AutoPrint()

        On Error GoTo ErrHand
        Dim xls As Object
        Dim html As Object
        Dim PDF As Object
        ' When printing is requested but sGenerate is empty, the method returns at once. Otherwise
        ' sGenerate is compared exactly, case included, with five target names, so at most one
        ' flag is set.
        If bPrint = True And Len(sGenerate) = 0 Then Exit Sub
        If bPrint = True And Len(sGenerate) <> 0 Then
            Dim Prnt, sngl As Object

            If sGenerate = "To Printer" Then
                Prnt = True
            ElseIf sGenerate = "To Excel" Then
                xls = True
            ElseIf sGenerate = "To HTML" Then
                html = True
            ElseIf sGenerate = "To TEXT" Then
                sngl = True
            ElseIf sGenerate = "To PDF" Then
                PDF = True
            End If
            If xls Then


            End If

        End If

        Exit Sub

ErrHand:
        ErrorHandler("OCX", "AutoPrint")

    End Sub
    ''' <summary>
    ''' Stores the report's mrb_name in ReptTitle through the GetValueFromTbl lookup.
    ''' </summary>
    Public Function AssignRptTitle()
        ReptTitle = GetValueFromTbl("Select mrb_name from med_report_Base where mrb_id = " & ReportID)
    End Function
    ''' <summary>
    ''' Copies the med_report_base row for ReportID into the form's print and layout members. When
    ''' no row matches, every member keeps its previous value.
    ''' </summary>
    Public Sub SetMnuConfiguration(ByVal catjoin As String)
        On Error GoTo ErrHand

        Dim sDBPath As Object
        Dim rsTemp As New ADODB.Recordset
        Dim ConMrb, PrintType, PrntCond, FreezeColumn As Object
        Str = ""
        ' Each column is wrapped in ISNULL with 0 or '' so null settings arrive as defaults, and
        ' the field reads below need no null checks. mrb_Inv_type is selected as a constant empty
        ' string.
        Str = "Select "
        Str = Str & " isnull(mrb_Prnt_GrdWdth,0) mrb_Prnt_GrdWdth"
        Str = Str & " ,isnull(Mrb_DateIn_All,0) Mrb_DateIn_All"
        Str = Str & " ,isnull(Mrb_Prnt_bold,0) Mrb_Prnt_bold"
        Str = Str & " ,isnull(Mrb_CNamein_All,0) Mrb_CNamein_All"
        Str = Str & " ,isnull(Mrb_CAddin_All,0) Mrb_CAddin_All"
        Str = Str & " ,isnull(Mrb_Column_Sort,0) Mrb_Column_Sort"
        Str = Str & " ,isnull(Mrb_Prnt_Uname,0) Mrb_Prnt_Uname"
        Str = Str & " ,isnull(Mrb_Print_Mode,0) Mrb_Print_Mode"
        Str = Str & " ,isnull(Mrb_Prnt_Empty,0) Mrb_Prnt_Empty"
        Str = Str & " ,isnull(mrb_freeze_column,0) mrb_freeze_column"
        Str = Str & " ,isnull(Mrb_Left_Skip,0) Mrb_Left_Skip"
        Str = Str & " ,isnull(Mrb_Prnt_Land,0) Mrb_Prnt_Land"
        Str = Str & " ,isnull(Mrb_Paper_Type,0) Mrb_Paper_Type"
        Str = Str & " ,isnull(Mrb_Prnt_Side,0) Mrb_Prnt_Side"
        Str = Str & " ,isnull(Mrb_Prnt_Wrap,0) Mrb_Prnt_Wrap"
        Str = Str & " ,isnull(Mrb_Prnt_Sno,0) Mrb_Prnt_Sno"
        Str = Str & " ,isnull(Mrb_Printer_Type,0) Mrb_Printer_Type"
        Str = Str & " ,isnull(Mrb_Prnt_Side,0) Mrb_Prnt_Side"
        Str = Str & " ,isnull(Mrb_Prnt_TitleHide,0) Mrb_Prnt_TitleHide"
        Str = Str & " ,isnull(Mrb_Show_Dash,0) Mrb_Show_Dash"
        Str = Str & " ,isnull(mrb_date_Replace,0) mrb_date_Replace"
        Str = Str & " ,isnull(mrb_name,'') mrb_name"
        Str = Str & " ,isnull(Mrb_Prnt_Cond,0) Mrb_Prnt_Cond"
        Str = Str & " ,isnull(mrb_sql,'') mrb_sql"
        Str = Str & " ,isnull(mrb_where,'') mrb_where"
        Str = Str & " ,'' mrb_Inv_type"

        rsTemp = New ADODB.Recordset
        rsTemp.Open(Str & " from med_report_base where mrb_id=" & ReportID, Con)
        If Not rsTemp.EOF Then
            PrntGrdWidth = rsTemp.Fields("mrb_Prnt_GrdWdth").Value
            DtPrint = rsTemp.Fields("Mrb_DateIn_All").Value
            PrntBold = rsTemp.Fields("Mrb_Prnt_bold").Value
            ConMrb = rsTemp.Fields("Mrb_CNamein_All").Value
            bHideAddress = rsTemp.Fields("Mrb_CAddin_All").Value
            PrintType = rsTemp.Fields("Mrb_Printer_Type").Value
            ColumnSort = rsTemp.Fields("Mrb_Column_Sort").Value
            PrntUsrName = rsTemp.Fields("Mrb_Prnt_Uname").Value
            PrntMode = rsTemp.Fields("Mrb_Print_Mode").Value
            PrntEmpty = rsTemp.Fields("Mrb_Prnt_Empty").Value
            DateReplace = rsTemp.Fields("mrb_date_Replace").Value
            FreezePanes = rsTemp.Fields("mrb_freeze_column").Value
            FreezeColumn = rsTemp.Fields("mrb_freeze_column").Value
            PrntCond = rsTemp.Fields("Mrb_Prnt_Cond").Value
            LeftSkip = rsTemp.Fields("Mrb_Left_Skip").Value
            PrntLands = rsTemp.Fields("Mrb_Prnt_Land").Value
            bPrntRollType = rsTemp.Fields("Mrb_Paper_Type").Value
            ' Mrb_Prnt_Side is read into both bPrntSide and bPrntSideTotal, so the two always
            ' match after a load. Likewise, FreezePanes and FreezeColumn both come from
            ' mrb_freeze_column.
            bPrntSide = rsTemp.Fields("Mrb_Prnt_Side").Value
            bPrntww = rsTemp.Fields("Mrb_Prnt_Wrap").Value
            bPrntSno = rsTemp.Fields("Mrb_Prnt_Sno").Value
            bPrntSideTotal = rsTemp.Fields("Mrb_Prnt_Side").Value
            bPrntHideTitle = rsTemp.Fields("Mrb_Prnt_TitleHide").Value
            bShowDashBoard = rsTemp.Fields("Mrb_Show_Dash").Value
            ReportTitle = checknull(Trim(CStr(rsTemp.Fields("mrb_name").Value)), " ")
            ' The catjoin text is appended to the stored report SQL only when catfldflg is True.
            ReportTable = checknull(Trim(CStr(rsTemp.Fields("mrb_sql").Value)) & IIf(catfldflg = True, catjoin, ""), " ")
            ' The <<DBPATH>> placeholder in the stored SQL is replaced only when sDBPath is
            ' non-empty.
            If sDBPath <> "" Then ReportTable = Replace(ReportTable, "<<DBPATH>>", sDBPath)
            ReportWhere = checknull(Trim(CStr(rsTemp.Fields("mrb_where").Value & "")), " ")
            ' Under these product flags, Report1st2nd is appended to ReportWhere. It gets a
            ' leading " and " when a where text already exists, so the conditions chain correctly.
            ' When InvType is True, Report1st2nd keeps whatever value it held before.
            If ItIsRpos7 Or ItIsTrac Or ItIsRpos6 Then
                InvType = IIf(IsDBNull(rsTemp.Fields("mrb_Inv_type")) Or rsTemp.Fields("mrb_Inv_type").ToString = "", False, True)
                If Not InvType And Trim(ReportWhere) <> "" Then
                    Report1st2nd = " and " & rsTemp.Fields("mrb_Inv_type").Value & " = 1 "
                ElseIf Not InvType And Trim(ReportWhere) = "" Then
                    Report1st2nd = rsTemp.Fields("mrb_Inv_type").Value & " = 1 "
                End If
                ReportWhere = ReportWhere & (Report1st2nd)
            End If
        End If

        Exit Sub
ErrHand:
        ' Errors are passed to ErrorHandler tagged with the method name. Members assigned before
        ' the failure keep their new values.
        ErrorHandler("OCX", "SetMnuConfiguration")
    End Sub

End Class
