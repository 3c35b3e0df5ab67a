Imports System.Data.SqlClient

Partial Public Class frmSample
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the final procedure call text by replacing placeholders: PARAn takes the from value
    ''' (or single value) of argument n, and PARAnA takes its to value. Four sources are tried in
    ''' turn, each only while some PARA text remains: saved filter rows, then FilterGridData, then
    ''' LOVGridData, then defaults. Every Replace upper-cases ProcName, so the returned text is all
    ''' capitals.
    ''' </summary>
    Public Function PassArgument(ByVal ProcName As String, Optional ByVal stype As String = "", Optional ByVal itype As Integer = 0) As String
        On Error GoTo ErrorHandler
        Dim Para1 As String
        Dim Para2 As String
        Dim GridData
        Dim GridData1
        Dim X As Integer
        Dim Count As Integer
        Dim Count1 As Integer
        Dim Rscalc As New ADODB.Recordset
        Rscalc = Nothing
        Dim str As String

        If FromDate <> "" And ToDate <> "" Then
            Call FunDtinsFltr(FromDate, ToDate, ReportID, IsTime)
        End If

        str = " select med_Report_field_filter.*,med_Report_field.* from med_Report_field_filter,med_report_field "
        ' mrf_column is trimmed in the join so padded names still match mrff_column. ltrim is used
        ' when the connection string contains SQL, and trim otherwise.
        If InStr(UCase(Con.ConnectionString), "SQL") <> 0 Then
            str = str + " Where med_report_field_filter.mrff_column = ltrim(Med_Report_field.mrf_column) And med_report_field_filter.mrff_report_id = Med_Report_field.mrf_report_id "
        Else
            str = str + " Where med_report_field_filter.mrff_column = trim(Med_Report_field.mrf_column) And med_report_field_filter.mrff_report_id = Med_Report_field.mrf_report_id "
        End If
        ' Only non-formula fields with a nonzero, non-null argument number take part, in ascending
        ' argument order.
        str = str & " and mrf_formula <> 1 and med_report_field_filter.mrff_report_id = " & ReportID & " and (Mrf_Procedure_arg <> 0 and Mrf_Procedure_arg is not NULL) order by Mrf_Procedure_arg"

        Using Cn
            Cn = New SqlConnection
            Cn.ConnectionString = ConStr
            Cn.Open()
            rCmd = New SqlCommand
            rCmd.Connection = Cn
            rCmd.CommandType = CommandType.Text
            rCmd.CommandText = str
            rDr = rCmd.ExecuteReader

            Do
                While rDr.Read()
                    ' mrff_value holds "from AND to". With the qualifier removed, the text before
                    ' the first AND is the from value and the text after the last AND is the to
                    ' value.
                    If rDr("mrf_type").ToString = "D" Then
                        'condition when start and end dates are present
                        ReportDateFltr = ""
                        Para1 = Trim(Strings.Left(Replace(rDr("mrff_value").ToString, datequalifier, ""), InStr(Replace(UCase(rDr("mrff_value").ToString), datequalifier, ""), "AND") - 1))
                        Para2 = Trim(Mid(Replace(rDr("mrff_value").ToString, datequalifier, ""), InStrRev(Replace(UCase(rDr("mrff_value").ToString), datequalifier, ""), "AND") + 3))
                    ElseIf rDr("mrf_type").ToString = "M" Then
                        'condition when start and end dates are present
                        ReportDateFltr = ""
                        ' Here quotes are stripped instead. Each half is followed by a space and
                        ' the time that TimeValue reads from that same half.
                        Para1 = Trim(Strings.Left(Replace(rDr("mrff_value").ToString, "'", ""), InStr(Replace(UCase(rDr("mrff_value").ToString), "'", ""), "AND") - 1) & " " & TimeValue(Strings.Left(Replace(rDr("mrff_value").ToString, "'", ""), InStr(Replace(UCase(rDr("mrff_value").ToString), "'", ""), "AND") - 1)))
                        Para2 = Trim(Mid(Replace(rDr("mrff_value").ToString, "'", ""), InStrRev(Replace(UCase(rDr("mrff_value").ToString), "'", ""), "AND") + 3) & " " & TimeValue(Mid(Replace(rDr("mrff_value").ToString, "'", ""), InStrRev(Replace(UCase(rDr("mrff_value").ToString), "'", ""), "AND") + 3)))
                    ElseIf rDr("mrf_type").ToString = "N" And UCase(Trim(rDr("mrff_operator").ToString)) = "BETWEEN" Then
                        ' For "'10' AND '20'", stripping quotes gives "10 AND 20". InStr finds AND
                        ' at 4, so Left keeps 3 characters and Para1 trims to "10". Mid from 7
                        ' gives " 20", so Para2 is "20".
                        Para1 = Trim(Strings.Left(Replace(rDr("mrff_value").ToString, "'", ""), InStr(Replace(UCase(rDr("mrff_value").ToString), "'", ""), "AND") - 1))
                        Para2 = Trim(Mid(Replace(rDr("mrff_value").ToString, "'", ""), InStrRev(Replace(UCase(rDr("mrff_value").ToString), "'", ""), "AND") + 3))
                    Else
                        ' Any other type is a single value, and Para2 keeps whatever an earlier
                        ' row set.
                        Para1 = Trim(Replace(rDr("mrff_value").ToString, "'", ""))
                    End If
                    ' The A form must be replaced first. PARA1 is a prefix of PARA1A, so replacing
                    ' it first would leave a stray A after the from value.
                    ProcName = Replace(UCase(ProcName), "PARA" & rDr("Mrf_Procedure_Arg").ToString & "A", Para2)
                    ProcName = Replace(UCase(ProcName), "PARA" & rDr("Mrf_Procedure_Arg").ToString, Para1)
                End While
            Loop While rDr.NextResult()
        End Using
        ' Placeholders still left are filled from FilterGridData. In each entry, field 11 is the
        ' argument number, 1 the type, 3 the operator, and 4 and 5 the values.
        If InStr(UCase(ProcName), "PARA") <> 0 Then
            GridData = Split(FilterGridData, "@$^*")
            Count1 = UBound(GridData)
            Count = 0
            ' The loop runs UBound times while Count goes from 0 to UBound-1, so the piece after
            ' the final separator is never read. With no separator at all, nothing is read.
            For X = 1 To Count1
                GridData1 = Split(GridData(Count), ("!#%&"))
                If Val(GridData1(11) & "") <> 0 Then
                    If GridData1(1) = "D" Then
                        ' A D entry is rearranged by character position: the last four characters,
                        ' a dash, characters 4 and 5, a dash, then the first two. RtDtFormt is
                        ' applied afterwards.
                        Para1 = Strings.Right(GridData1(4), 4) & "-" & Mid(GridData1(4), 4, 2) & "-" & Strings.Left(GridData1(4), 2) & ""
                        Para1 = Format(Para1, RtDtFormt)
                        Para2 = Strings.Right(GridData1(5), 4) & "-" & Mid(GridData1(5), 4, 2) & "-" & Strings.Left(GridData1(5), 2) & ""
                        Para2 = Format(Para2, RtDtFormt)
                    ElseIf GridData1(1) = "M" Then
                        Para1 = GridData1(4) & ""
                        Para2 = GridData1(5) & ""
                    ElseIf GridData1(1) = "N" And (UCase(GridData1(3)) = "BETWEEN") Then
                        Para1 = GridData1(4) & ""
                        Para2 = GridData1(5) & ""
                    Else
                        Para1 = GridData1(4) & ""
                    End If

                    ProcName = Replace(UCase(ProcName), "PARA" & GridData1(11) & "A" & "", Para2)
                    ProcName = Replace(UCase(ProcName), "PARA" & GridData1(11) & "", Para1)
                End If
                If Count <> Count1 - 1 Then
                    Count = Count + 1
                End If
            Next X
        End If

        ' Next come LOV selections: field 3 is the argument number and field 4 the value, which is
        ' trimmed only when it contains a comma. Only the plain PARAn form is replaced in this
        ' stage.
        If InStr(UCase(ProcName), "PARA") <> 0 Then
            GridData = Split(LOVGridData, "@$^*")
            Count1 = UBound(GridData)
            Count = 0
            For X = 1 To Count1
                GridData1 = Split(GridData(Count), ("!#%&"))
                If Val(GridData1(3) & "") <> 0 Then
                    If InStr(GridData1(4) & "", ",") = 0 Then
                        Para1 = GridData1(4) & ""
                    Else
                        Para1 = Trim(GridData1(4))
                    End If
                    ProcName = Replace(UCase(ProcName), "PARA" & GridData1(3) & "", Para1)
                End If
                If Count <> Count1 - 1 Then
                    Count = Count + 1
                End If
            Next X
        End If

        ' Any placeholder still left gets a default from its field type: today in RtDtFormt for D,
        ' the current moment for M, and 0 for everything else.
        If InStr(UCase(ProcName), "PARA") <> 0 Then
            Rscalc = New ADODB.Recordset
            Rscalc.Open("Select * From Med_Report_Field Where Mrf_Report_id = " & ReportID & " and (Mrf_Procedure_arg <> 0 and Mrf_Procedure_arg is not NULL) order by Mrf_Procedure_arg", Con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            While Rscalc.EOF = False
                If Rscalc.Fields("mrf_type").Value = "D" Then
                    Para1 = Format(Date.Today, RtDtFormt)
                    Para2 = Format(Today, RtDtFormt)
                ElseIf Rscalc.Fields("mrf_type").Value = "M" Then
                    Para1 = Now
                    Para2 = Now
                ElseIf Rscalc.Fields("mrf_type").Value = "N" Then
                    Para1 = 0
                    Para2 = 0
                Else
                    Para1 = 0
                End If
                ProcName = Replace(UCase(ProcName), "PARA" & Rscalc.Fields("Mrf_Procedure_Arg").Value & "A", Para2)
                ProcName = Replace(UCase(ProcName), "PARA" & Rscalc.Fields("Mrf_Procedure_Arg").Value, Para1)
                Rscalc.MoveNext()
            End While
            Rscalc.Close()
        End If

        ' stype is swapped for itype last. An empty stype leaves the text unchanged.
        ProcName = Replace(ProcName, stype, itype)
        PassArgument = ProcName
        Call ChkMrffCustom()
        Exit Function
' An error raised before the result is assigned leaves the function returning Nothing.
ErrorHandler:
        ErrorHandler("OCX", "PassArgument")
    End Function
    
End Class
