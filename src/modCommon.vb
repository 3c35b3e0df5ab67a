' Shared helpers for the report application: month lengths, a check for active date filters on a
' report, a column-existence check, one-value queries, DBNull defaults, a dash string and central
' error handling. ADODB work goes through the global connection Con, while CheckColumnPresence
' opens its own SqlClient connection from ConStr. Most routines send runtime errors to the
' ErrorHandler sub, which appends to a log file and then shows a message chosen by error number.
' GetFieldFilter and CheckColumnPresence show their own message box and return False instead.
Imports ADODB
Imports System.Data.SqlClient

Module modCommon

    Private DummyCommitFlag As Integer

    ''' <summary>
    ''' Days in month d of year Y; d = 0 also gives 31, and any other value outside 1-12 gives 0.
    ''' Leap years are the Gregorian ones: NDays(2, 2024) is 29, NDays(2, 2100) is 28.
    ''' </summary>
    Public Function NDays(ByVal d As Integer, ByVal Y As Integer) As Integer
        On Error GoTo ErrorHandler:
        If d = 1 Or d = 3 Or d = 5 Or d = 7 Or d = 8 Or d = 10 Or d = 12 Then
            NDays = 31
        ElseIf d = 4 Or d = 6 Or d = 9 Or d = 11 Then
            NDays = 30
        ElseIf d = 2 And Date.IsLeapYear(Y) Then
            NDays = 29
        ElseIf d = 2 Then
            NDays = 28
        ElseIf d = 0 Then
            NDays = 31
        End If
        Exit Function
ErrorHandler:
        ' Logs and shows the message; the function then returns 0.
        Call ErrorHandler("", "NDays")
        Exit Function
    End Function

    Public Function GetFieldFilter(ByVal x As Long) As Boolean
        On Error GoTo ErrorHandler

        Dim FldData As New ADODB.Recordset
        Dim NoFld As Integer
        ' Loads the seven period flags of report x's filter rows.
        FldData.Open(" select mrff_today,mrff_yesterday,mrff_thisweek,mrff_lastweek,mrff_thismonth,mrff_lastmonth,mrff_Thisyear from med_report_field_filter where mrff_report_id =" & x, Con)

        ' Returns True at the first nonzero flag in any row; with no rows or all flags zero it
        ' falls through to CloseFn and returns False.
        Do While Not FldData.EOF
            For NoFld = 0 To FldData.Fields.Count - 1
                If FldData.Fields(NoFld).Value <> 0 Then
                    GetFieldFilter = True
                    Exit Function
                End If
            Next
            FldData.MoveNext()
        Loop

CloseFn:
        GetFieldFilter = False
        Exit Function

ErrorHandler:
        MsgBox("Unexpected error in procedure: GetFieldFilter" & vbCrLf & "Error #" & Err.Number & ": " & Err.Description, vbCritical, My.Application.Info.Title)
        ' After an error the result is also False.
        Resume CloseFn

    End Function
    Public Function CheckColumnPresence(ByVal sTblName As String, ByVal sColumnName As String) As Boolean

        On Error GoTo ErrorHandler
        Dim sqlCmd As SqlCommand = New SqlCommand()
        ' Uses its own connection, so the check does not depend on the state of Cn or Con.
        Dim SqlConTemp As SqlConnection = New SqlConnection
        SqlConTemp.ConnectionString = ConStr
        SqlConTemp.Open()
        sqlCmd.Connection = SqlConTemp
        sqlCmd.CommandType = CommandType.Text
        Dim sqlRs As SqlDataReader
        sqlCmd.CommandText = "Select * from sysobjects a, syscolumns b where a.id = b.id and a.name = @TblName and b.name = @ColumnName"
        ' A Nothing name is sent as an empty string rather than a null value.
        sqlCmd.Parameters.AddWithValue("@TblName", If(sTblName, ""))
        sqlCmd.Parameters.AddWithValue("@ColumnName", If(sColumnName, ""))
        sqlRs = sqlCmd.ExecuteReader()
        ' One matching row in sysobjects joined to syscolumns means the table has that column.
        If sqlRs.Read Then
            CheckColumnPresence = True
        Else
            CheckColumnPresence = False
        End If

TheEnd:
        ' Reached on both success and error, so the temporary connection is always disposed.
        SqlConTemp.Dispose()
        Exit Function

ErrorHandler:
        MsgBox("Unexpected error in procedure: CheckColumnPresence" & vbCrLf & _
               "Error #" & Err.Number & ": " & Err.Description, vbCritical, My.Application.Info.Title)
        Resume TheEnd
    End Function


    Public Sub ErrorHandler(Optional ByVal fnm As String = "", Optional ByVal EventNm As String = "")

        Dim ActNo As Long
        Dim ActMsg As String
        Dim ShowMsg As String

        ' Err is captured first because the On Error statement below clears it.
        ActNo = Err.Number
        ActMsg = Err.Description
        On Error Resume Next

        ' Appends to logchk.txt in the application folder with file number 1; any failure while
        ' logging is skipped by Resume Next.
        FileOpen(1, My.Application.Info.DirectoryPath & "\logchk.txt", OpenMode.Append)
        Print(1, "-----------------------------")
        If DummyCommitFlag = 1 Then
            Print(1, "Message during MDI close")
        End If
        Print(1, "Date  : " & Now)
        Print(1, "ErrNo : " & ActNo)
        Print(1, "ErrMessage : " & ActMsg)
        If Not IsNothing(fnm) Then
            Print(1, "ErrForm : " & fnm & "           ErrEvent : " & EventNm)
        End If
        FileClose(1)

        ' With DummyCommitFlag set to 1 the error is only logged and no message is shown.
        If DummyCommitFlag = 1 Then
            Exit Sub
        End If
        Select Case ActNo
            Case 5
                ShowMsg = "Invalid Action. Close the screen and try again"
            Case 13
                ShowMsg = "Value you Typed is not Proper"
            Case 71
                ShowMsg = "Disk not ready"
            Case 3021   ' No Current Record
                ShowMsg = "Data Information is not Available"
            Case 3076
                ShowMsg = "Kindly Close the Application and Start once again"
            Case 20504  ' Report Not Found
                ShowMsg = "Report you are Searching is not Found"
            Case 20515
                ShowMsg = "Supplied Data not Enough to Generate a Report"
            Case 20527
                ShowMsg = "Information Supplied not Enough"
            Case 20536
                ShowMsg = "Problem with Data. Contact the Vendor"
            Case 381
                ShowMsg = "Problem with Data Entry. Clear the Screen and Start the Transaction"
            ' For this code the message is chosen by phrases in the error description, falling
            ' back to the original text.
            Case -2147467259
                If InStr(1, Err.Description, "zero-length") <> 0 Then
                    ShowMsg = "Some fields are left empty"
                ElseIf InStr(1, Err.Description, "Couldn't update; currently locked") <> 0 Then
                    ShowMsg = "Same Data might be used by another user. Try again"
                Else
                    ShowMsg = ActMsg
                End If
            ' Unlisted numbers show the number and raw description for reporting.
            Case Else
                ShowMsg = "Error Number : " & ActNo
                ShowMsg = ShowMsg & "(Kindly note the Error number & Message. Inform the vendor)"
                ShowMsg = ShowMsg + vbCrLf & "Message : " & ActMsg
        End Select

        MsgBox(ShowMsg)

    End Sub

    Public Function GetValueFromTbl(ByVal SqlStr As String)
        On Error GoTo ErrorHandler
        Dim retValue As Object

        retValue = Nothing
        ' Returns "" when Con is closed, Nothing when the query gives no rows, otherwise column 0
        ' of the first row.
        If Con.State = ADODB.ObjectStateEnum.adStateClosed Then Return ""
        Dim Rs1 As New ADODB.Recordset

        Rs1.Open(SqlStr, Con)
        If Not Rs1.BOF Then
            retValue = Rs1.Fields(0).Value
        End If
        Rs1 = Nothing
        Return retValue

ErrorHandler:
        ' On error the result is Nothing.
        Call ErrorHandler("OCX", "checknull")

        Exit Function
    End Function


    Public Function checknull(ByVal data As Object, ByRef retval As Object) As Object
        On Error GoTo ErrorHandler

        ' IIf evaluates both arguments, then returns retval only for DBNull; retval itself is
        ' never changed.
        checknull = IIf(IsDBNull(data) = True, retval, data)
        Exit Function

ErrorHandler:
        Call ErrorHandler("OCX", "checknull")
    End Function

    Public Function fnrepeat(ByVal Num As Integer) As Object

        ' Function to produces a Repeated Charecters in a Line
        On Error GoTo ErrorHandler

        Dim I As Integer
        Dim Char1 As String

        Char1 = "-"
        ' Produces Num - 1 dashes, e.g. fnrepeat(5) gives "----"; for Num of 1 or less the loop is
        ' skipped and the result is Nothing.
        For I = 2 To Num
            fnrepeat = fnrepeat + Char1
        Next I
        Exit Function

ErrorHandler:
        ErrorHandler("", "fnrepeat")
    End Function


End Module
