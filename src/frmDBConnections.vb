' Lets the user pick a SQL Server and one of its databases, then builds the shared connection
' string ConStr from those choices and the login stored in application settings. Leaving the
' server box fills the database list by querying master. Connect stores the chosen catalog in
' ConStr and then calls ConnectDB, so ConStr is set before ConnectDB runs. On success it shows
' MdiFrm and hides this form.
Imports System.Data.SqlClient
Public Class frmDBConnections
    Private Sub LoadDatabases()
        ' Connects to master because the list of databases is read from there, whatever catalog is
        ' chosen later; this overwrites ConStr, which Connect rebuilds afterwards.
        ConStr = "data source=" & txtServer.Text & ";Initial Catalog=master;User Id=" & ConfigurationManager.AppSettings("DatabaseUser") & ";Password=" & ConfigurationManager.AppSettings("DatabasePassword")
        Try
            Using Cn As New SqlClient.SqlConnection(ConStr)
                Using rCmd
                    Cn.Open()
                    rCmd = New SqlClient.SqlCommand("Select name from sysdatabases", Cn)
                    rCmd.CommandType = CommandType.Text
                    rDr = rCmd.ExecuteReader
                    ' Cleared before filling so that leaving the server box again for another
                    ' server does not mix database names from two servers.
                    cmbDatabase.Items.Clear()
                    ' The outer loop walks every result set the reader returns and the inner one
                    ' every row; column 0 holds the database name.
                    Do
                        Do While rDr.Read()
                            cmbDatabase.Items.Add(rDr.Item(0))
                        Loop
                    Loop While rDr.NextResult()
                End Using
            End Using
        Catch ex As Exception
            ' A failure before the clear, such as an unreachable server, leaves the previous list
            ' in place; the message is shown and nothing is rethrown.
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub txtServer_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtServer.LostFocus
        LoadDatabases()
    End Sub
    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click
        ConStr = ""
        ' Unlike the master string, this one adds MultipleActiveResultSets, so more than one
        ' reader can stay open on a single connection.
        ConStr = "data source=" & txtServer.Text & ";Initial Catalog=" & cmbDatabase.Text & ";User Id=" & ConfigurationManager.AppSettings("DatabaseUser") & ";Password=" & ConfigurationManager.AppSettings("DatabasePassword") & ";MultipleActiveResultSets=True"
        If ConnectDB() = False Then
            MsgBox("Database connection problem", MsgBoxStyle.Critical)
            Exit Sub
        Else
            MdiFrm.Show()
            ' Hides rather than closes; Cancel is the path that closes this form.
            Me.Hide()
        End If
    End Sub
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

End Class
