' Builds and stores a report's date-range filter, resets or flags the report's query state,
' reopens the report recordset from the current query text, and exposes group-row colour settings.
' FunDtinsFltr first deletes the report's custom and time filter rows, then either inserts a fresh
' row for the report's date column or rewrites the value of the row already there. DisableTools
' and AsyncFetch share ReportSql: the first may clear it, and the second opens ReportViewRs from
' it over Con. Each colour property's getter and setter share one field, such as cGrpHeadColor, so
' a value that is set is returned unchanged by the matching getter.
Partial Public Class frmSample
    Inherits System.Windows.Forms.Form

    ' ----------------------------------------------------------------------------------------- '
    ' Form: frmSample
    '
    ' Desc: Move all the Event of Child Form here
    ' ----------------------------------------------------------------------------------------- '

    ' Image Related Info
    ' Image Related Info

    'Variables for Work-Around of the VB Sub-Towlang 

    ' Add Time Filter to selected field and add to report.
    Public Function FunDtinsFltr(ByVal FromDate As String, ByVal ToDate As String, ByVal RptId As Long, Optional ByVal IsTime As Boolean = False)
        Dim rs As ADODB.Recordset
        Dim tempFrom As String
        Dim Str As String
        Dim Condition
        ' Errors are ignored only for the cleanup delete; any other failure before the handler
        ' below changes would still run on.
        On Error Resume Next

        ' If either date is empty, the method exits before touching the database, and the
        ' function's result is Nothing.
        If FromDate = "" Or ToDate = "" Then Exit Function

        rs = New ADODB.Recordset
        'delete duplicate values
        Call ExecuteQry("delete from  Med_report_field_filter where mrff_report_id = " & RptId & " and (mrff_custom = 1 or mrff_time = 1)")

        ' From here on, any error jumps to L0, which skips every remaining step, including the
        ' insert or update.
        On Error GoTo L0
        rs = New ADODB.Recordset
        rs.Open("Select * from med_report_field_filter where mrff_report_id =" & RptId, Con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Condition becomes True only when the report still has at least one filter row after the
        ' custom and time rows were deleted.
        If Not rs.EOF Then
            Condition = True
        End If


        ' The date column comes from med_report_base.mrb_date_filter. A count of 0 for that column
        ' means a new row is added; otherwise the existing row's value is rewritten by the UPDATE
        ' further down.
        If GetValueFromTbl("Select Count(*) from Med_Report_Field_Filter Where Mrff_Report_Id = " & RptId _
            & " and Mrff_Column = '" & GetValueFromTbl("select mrb_date_filter from med_report_base where mrb_id = " & RptId) & "'") = 0 Then
            rs.AddNew()
            rs.Fields("mrff_report_id").Value = RptId
            rs.Fields("mrff_column").Value = GetValueFromTbl("select mrb_date_filter from med_report_base where mrb_id = " & RptId)
            rs.Fields("mrff_operator").Value = " Between "
            If IsTime = True Then
                ' If we are incorporating the time also then
                If InStr(UCase(Con.ConnectionString), "SQL") = 0 Then
                    'If Oracle
                    rs.Fields("mrff_value").Value = "'" & Format(CDate(FromDate), "dd/MM/yyyy H:mm:ss") & "' And '" & Format(CDate(ToDate), "dd/MM/yyyy H:mm:ss") & "'"
                Else
                    'If Sql/Access 
                    rs.Fields("mrff_value").Value = "'" & Format(CDate(FromDate), "dd/MM/yyyy H:mm:ss") & "' And '" & Format(CDate(ToDate), "dd/MM/yyyy H:mm:ss") & "'"
                End If
                rs.Fields("mrff_time").Value = 1
            Else
                'if ordinary quesries then
                If InStr(UCase(Con.ConnectionString), "SQL") = 0 Then
                    ' The non-time value is two dates, each wrapped in datequalifier and joined by
                    ' " And ", so it fits after the stored " Between " operator.
                    rs.Fields("mrff_value").Value = datequalifier & Format(CDate(FromDate), "dd/MMM/yyyy") & datequalifier & " And " & datequalifier & Format(CDate(ToDate), "dd/MMM/yyyy") & datequalifier
                Else
                    'if user working with sql
                    rs.Fields("mrff_value").Value = datequalifier & Format(CDate(FromDate), "yyyy-MMM-dd") & datequalifier & " And " & datequalifier & Format(CDate(ToDate), "yyyy-MMM-dd") & datequalifier
                End If
            End If

            ' mrff_and is 1 only when other filter rows already exist for this report, and 0 when
            ' this date filter is the first one.
            If Condition = True Then
                rs.Fields("mrff_and").Value = 1
            Else
                rs.Fields("mrff_and").Value = 0
            End If

            rs.Fields("mrff_or").Value = 0
            rs.Fields("mrff_not").Value = 0
            ' All relative-period flags are cleared because the range is given by explicit dates.
            rs.Fields("mrff_Today").Value = 0
            rs.Fields("mrff_Yesterday").Value = 0
            rs.Fields("mrff_ThisWeek").Value = 0
            rs.Fields("mrff_LastWeek").Value = 0
            rs.Fields("mrff_ThisMonth").Value = 0
            rs.Fields("mrff_LastMonth").Value = 0
            ' Setting mrff_custom and mrff_time to 1 makes the delete at the start of the next
            ' call remove this row, so each call starts again from the insert path.
            rs.Fields("mrff_custom").Value = 1
            rs.Fields("mrff_time").Value = 1
            rs.Fields("mrff_ThisYear").Value = 0
            rs.Update()
        Else

            ' Str is embedded inside a single-quoted literal in the UPDATE below, so quotes have
            ' to be doubled. When datequalifier is a single quote, tempFrom adds a second one
            ' beside it, giving '' around each date.
            If Trim(datequalifier) = "'" Then
                tempFrom = "'"
            Else
                tempFrom = ""
            End If

            ' The time branch writes doubled quotes directly, so datequalifier is not used there.
            If IsTime = True Then
                ' If we are incorporating the time also then
                If InStr(UCase(Con.ConnectionString), "SQL") = 0 Then
                    'If Oracle
                    Str = "''" & Format(CDate(FromDate), "dd/MMM/yyyy H:mm:ss") & "''" & " And " & "''" & Format(CDate(ToDate), "dd/MMM/yyyy H:mm:ss") & "''"
                Else
                    'If Sql/Access 
                    Str = "''" & Format(CDate(FromDate), "dd/MMM/yyyy H:mm:ss") & "''" & " And " & "''" & Format(CDate(ToDate), "dd/MMM/yyyy H:mm:ss") & "''"
                End If

            Else
                'if ordinary quesries then
                If InStr(UCase(Con.ConnectionString), "SQL") = 0 Then
                    'if Oracle
                    Str = datequalifier & tempFrom & Format(CDate(FromDate), "dd/MMM/yyyy") & tempFrom & datequalifier & " And " & datequalifier & tempFrom & Format(CDate(ToDate), "dd/MMM/yyyy") & tempFrom & datequalifier
                Else
                    'If Sql/Access 
                    Str = datequalifier & tempFrom & Format(CDate(FromDate), "yyyy-MMM-dd") & tempFrom & datequalifier & " And " & datequalifier & tempFrom & Format(CDate(ToDate), "yyyy-MMM-dd") & tempFrom & datequalifier
                End If
            End If

            ' Only mrff_value is rewritten; the row's operator and flags keep whatever values it
            ' already had.
            ExecuteQry("Update Med_Report_Field_Filter Set Mrff_Value = '" & Str & "' Where Mrff_Report_Id = " & RptId _
            & " and Mrff_Column = '" & GetValueFromTbl("select mrb_date_filter from med_report_base where mrb_id = " & RptId) & "'")
        End If

        rs = Nothing
' L0 is reached both after normal completion and after any error raised past the handler switch.
L0:

    End Function

    Private Sub DisableTools()
        On Error GoTo ErrHandler

        ' When ItIsRpos7 is set, the query text is kept and ReGenQry is raised instead. Otherwise
        ' the SQL, filter and having details are emptied.
        If ItIsRpos7 = True Then
            ReGenQry = True
        Else
            ReportSql = ""
            ReportFilter = ""
            ReportHavingDtl = ""
        End If
        Exit Sub
ErrHandler:
        ' Errors are reported under the "OCX" source with this method's name.
        ErrorHandler("OCX", "DisableTools")
    End Sub

    ''' <summary>
    ''' There is no error handler here, so a failed Open or positioning error goes straight to the
    ''' caller, and the result is always Nothing.
    ''' </summary>
    Public Function AsyncFetch()

        ' The previous recordset is dropped before a new one is opened, so ReportViewRs never
        ' refers to the old results once this runs.
        ReportViewRs = Nothing
        ReportViewRs = New ADODB.Recordset
        ReportViewRs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ReportViewRs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' ReportSql must already hold query text; after DisableTools has emptied it, Open has no
        ' command to run.
        ReportViewRs.Open(ReportSql, Con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdText)
        ' AbsolutePosition is 1-based, so this moves to the first record.
        ReportViewRs.AbsolutePosition = 1

    End Function


    Private Sub AssignVariables(ByVal FormName As String, ByVal Str As String, Optional ByVal MultiUse As String = "")
        ' Both arguments are trimmed and upper-cased, so matching the stage and form names below
        ' ignores case and surrounding spaces.
        FormName = UCase(Trim(FormName))
        Str = UCase(Trim(Str))

        ' The outer choice is the stage, BEFORE or AFTER; any other value matches nothing and the
        ' sub returns without effect.
        Select Case Str
            Case "BEFORE"
                Select Case UCase(FormName)

                    ''''' Refer To Frmdate '''''''''
                    Case "FRMDATE"

                        ''''' Refer To Frm Filter '''''
                    Case "FRMFILTER"

                    Case "FRMCOLUMNREARRANGE"

                        ''''' Refer To Frmcolumn remove '''''
                    Case "FRMCOLUMNREMOVE" 'Before

                        ''''' Refer To Frmfooter '''''
                    Case "FRMFOOTER" 'Before

                        '''''' Refer To Frmreportrel '''''''''''
                    Case "FRMREPORTREL"

                        ''''''  Refer To Frmcolumnhide '''''''''
                    Case "FRMCOLUMNHIDE"

                        ''''' Refer To Frmlovcustom '''''''''
                    Case "FRMLOVCUSTOM"

                    Case "FRMGROUPHIER"

                        ' Refer To Frmconfigure 
                    Case "FRMCONFIGURE"

                    Case "FRMFILTERFORM"

                    Case "FRMPRINTPAGE"
                    Case Else
                End Select

            Case "AFTER"
                Select Case UCase(FormName)
                    '''''' Refer To Frmdate After
                    Case "FRMDATE"
                        '''''' Refer To frm Filter
                    Case "FRMFILTER"

                    Case "FRMCOLUMNREARRANGE"
                        '''''' Refer To Frmcolumn remove
                    Case "FRMCOLUMNREMOVE" 'After
                        '''' Refer To Frmcolumnhide '''''''''
                    Case "FRMCOLUMNHIDE"
                        '''''''' Refer To Frmlovcustom '''''''
                    Case "FRMLOVCUSTOM"

                        ''''''' Refer To Frm Grouphier '''''
                    Case "FRMGROUPHIER"

                        ''''''' Refer To Frmreportrel ''''''
                    Case "FRMREPORTREL"

                    Case "FRMCONFIGURE"

                    Case "FRMFILTERFORM"
                    Case "FRMPRINTPAGE"
                    Case Else
                End Select

        End Select

    End Sub

    Public Sub ReportColour(ByVal PassReportId As Long, ByVal rsTemp As ADODB.Recordset)
        On Error GoTo ErrHandler

        Exit Sub
ErrHandler:
        ' After reporting the error, Resume runs the statement that raised it again.
        ErrorHandler("OCX", "ReportColour")
        Resume
    End Sub

    ''' <summary>
    ''' The read and write UserGrpHeadColor properties share the cGrpHeadColor field and are
    ''' untyped, so any value is stored and returned as is.
    ''' </summary>
    Public ReadOnly Property UserGrpHeadColor()
        Get

            UserGrpHeadColor = cGrpHeadColor
        End Get

    End Property

    Public WriteOnly Property UserGrpHeadColor(ByVal vNewValue)
        Set(ByVal Value)
            cGrpHeadColor = vNewValue
        End Set

    End Property

    ''' <summary>
    ''' Group total colour, stored in cGrpTotalColor and shared with the setter below.
    ''' </summary>
    Public ReadOnly Property UserGrpTotalColor()
        Get
            UserGrpTotalColor = cGrpTotalColor

        End Get

    End Property

    Public WriteOnly Property UserGrpTotalColor(ByVal vNewValue)
        Set(ByVal value)
            cGrpTotalColor = vNewValue
        End Set

    End Property
    ''' <summary>
    ''' Selected-state back colour for group header rows, kept in cGrpHeadSelBackColor.
    ''' </summary>
    Public ReadOnly Property UserGrpHeadSelBackColor()
        Get
            UserGrpHeadSelBackColor = cGrpHeadSelBackColor

        End Get
    End Property

    Public WriteOnly Property UserGrpHeadSelBackColor(ByVal vNewValue)
        Set(ByVal value)
            cGrpHeadSelBackColor = vNewValue
        End Set

    End Property
    ''' <summary>
    ''' Selected-state back colour for group total rows, kept in cGrpTotalSelBackColor.
    ''' </summary>
    Public ReadOnly Property UserGrpTotalSelBackColor()
        Get
            UserGrpTotalSelBackColor = cGrpTotalSelBackColor

        End Get
    End Property
    Public WriteOnly Property UserGrpTotalSelBackColor(ByVal vNewValue)
        Set(ByVal value)
            cGrpTotalSelBackColor = vNewValue
        End Set

    End Property
    Public Sub ImagesEnable(ByVal x As Boolean)
        On Error GoTo ErrHandler

        Exit Sub

ErrHandler:
        ' Errors are reported under the "OCX" source with this method's name, and the method then
        ' returns.
        ErrorHandler("OCX", "ImagesEnable")
    End Sub
End Class
