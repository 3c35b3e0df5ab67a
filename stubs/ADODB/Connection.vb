' Replacement for the ADODB COM library (there is no COM here), written from the program's calls:
' a Connection over System.Data.SqlClient. The connection string keeps its "Provider=..." part
' (callers test it for "SQL"); that part is dropped before the string goes to SqlClient.
Imports System.Data.SqlClient

Namespace ADODB

    Public Class Connection

        Private m_ConnectionString As String = ""
        Friend SqlCon As SqlConnection

        Public Property ConnectionString() As String
            Get
                Return m_ConnectionString
            End Get
            Set(ByVal value As String)
                m_ConnectionString = value
            End Set
        End Property

        Public ReadOnly Property State() As Integer
            Get
                If SqlCon IsNot Nothing AndAlso SqlCon.State = ConnectionState.Open Then Return ObjectStateEnum.adStateOpen
                Return ObjectStateEnum.adStateClosed
            End Get
        End Property

        Public Sub Open(Optional ByVal ConnectionString As String = "")
            If ConnectionString <> "" Then m_ConnectionString = ConnectionString
            Close()
            Dim builder As New Common.DbConnectionStringBuilder
            builder.ConnectionString = m_ConnectionString
            builder.Remove("Provider")
            SqlCon = New SqlConnection(builder.ConnectionString)
            SqlCon.Open()
        End Sub

        Public Sub Execute(ByVal CommandText As String)
            Using cmd As New SqlCommand(CommandText, SqlCon)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Public Function OpenSchema(ByVal Schema As SchemaEnum) As Recordset
            Dim rs As New Recordset
            rs.Open("SELECT TABLE_CATALOG, TABLE_SCHEMA, TABLE_NAME, TABLE_TYPE FROM INFORMATION_SCHEMA.TABLES", Me)
            Return rs
        End Function

        Public Sub Close()
            If SqlCon IsNot Nothing Then SqlCon.Close()
            SqlCon = Nothing
        End Sub

    End Class

End Namespace
