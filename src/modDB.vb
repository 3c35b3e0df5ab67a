''' <summary>
''' The database the user logged in to: ConStr is the SqlClient connection string the login form
''' builds, Con the ADODB connection over the same database, and the shared SqlClient objects the
''' forms reuse.
''' </summary>
Module modDB

    Public ConStr As String = ""
    Public Con As New ADODB.Connection
    Public Cn As New SqlClient.SqlConnection
    Public rCmd As New SqlClient.SqlCommand
    Public rDr As SqlClient.SqlDataReader
    Public rDa As SqlClient.SqlDataAdapter
    Public rDs As DataSet
    Public my_ReportId As Long
    ''' <summary>
    ''' The program's SQL is written for SQL Server; dates are quoted as its string literals.
    ''' </summary>
    Public UseMSSQLDB As Boolean = True
    Public datequalifier As String = "'"

    ''' <summary>
    ''' Opens Con on the database ConStr names, through the SQL Server OLE DB provider. False when
    ''' the server or the database cannot be reached.
    ''' </summary>
    Public Function ConnectDB() As Boolean
        Try
            If Con.State <> ADODB.ObjectStateEnum.adStateClosed Then Con.Close()
            Con.Open("Provider=SQLOLEDB;" & ConStr)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs one statement on the open database; an error goes to the caller.
    ''' </summary>
    Public Sub ExecuteQry(ByVal sqlQry As String)
        Con.Execute(sqlQry)
    End Sub

End Module
