' Replacement for the ADODB COM library (there is no COM here), written from the program's calls:
' a Recordset that reads the first result set of its source through System.Data.SqlClient into a
' DataTable, walks it with a row position, and writes an AddNew row back with a parameterised INSERT.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Namespace ADODB

    Public Class Recordset

        Private m_Source As String
        Private m_Connection As Connection
        Private m_Fields As Fields
        Friend Table As DataTable
        Friend Position As Integer
        Private m_NewRow As DataRow
        Friend SetFields As New List(Of Integer)

        ''' <summary>
        ''' The location is ignored; this stub always reads every row into the DataTable.
        ''' </summary>
        Public WriteOnly Property CursorLocation() As CursorLocationEnum
            Set(ByVal value As CursorLocationEnum)
            End Set
        End Property

        ''' <summary>
        ''' Ignored here, unlike ADO, which pages the rows by it.
        ''' </summary>
        Public WriteOnly Property PageSize() As Integer
            Set(ByVal value As Integer)
            End Set
        End Property

        ' 1 is the first row.
        Public WriteOnly Property AbsolutePosition() As Integer
            Set(ByVal value As Integer)
                ' No range check here, where ADO rejects a position outside the rows.
                Position = value - 1
            End Set
        End Property

        Public ReadOnly Property State() As Integer
            Get
                If Table Is Nothing Then Return ObjectStateEnum.adStateClosed
                Return ObjectStateEnum.adStateOpen
            End Get
        End Property

        Public ReadOnly Property Fields() As Fields
            Get
                Return m_Fields
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As Field
            Get
                Return m_Fields(Index)
            End Get
        End Property

        Public ReadOnly Property RecordCount() As Integer
            Get
                ' Always the row count here, whereas ADO gives -1 for a forward-only cursor.
                Return Table.Rows.Count
            End Get
        End Property

        Public ReadOnly Property EOF() As Boolean
            Get
                Return Position >= Table.Rows.Count
            End Get
        End Property

        Public ReadOnly Property BOF() As Boolean
            Get
                Return Position < 0 OrElse Table.Rows.Count = 0
            End Get
        End Property

        ' Runs the source (SQL text; a batch gives its first result set) and keeps its rows.
        Public Sub Open(ByVal Source As Object, ByVal ActiveConnection As Connection, Optional ByVal CursorType As CursorTypeEnum = CursorTypeEnum.adOpenForwardOnly, _
                        Optional ByVal LockType As LockTypeEnum = LockTypeEnum.adLockReadOnly, Optional ByVal Options As Integer = 0)
            ' CursorType, LockType and Options are ignored, so a read-only open still allows
            ' AddNew, unlike ADO.
            m_Source = CStr(Source)
            m_Connection = ActiveConnection
            Dim tbl As New DataTable
            Dim flds As New Fields
            Using cmd As New SqlCommand(m_Source, ActiveConnection.SqlCon)
                Using rdr As SqlDataReader = cmd.ExecuteReader()
                    Do While rdr.FieldCount = 0 AndAlso rdr.NextResult()
                    Loop
                    If rdr.FieldCount > 0 Then
                        Dim schema As DataTable = rdr.GetSchemaTable()
                        For i As Integer = 0 To rdr.FieldCount - 1
                            tbl.Columns.Add("F" & i, GetType(Object))
                            flds.Add(New Field(Me, i, rdr.GetName(i), rdr.GetDataTypeName(i), schema.Rows(i)("NumericScale")))
                        Next
                        Dim values(rdr.FieldCount - 1) As Object
                        Do While rdr.Read()
                            rdr.GetValues(values)
                            tbl.Rows.Add(values)
                        Loop
                    End If
                End Using
            End Using
            Table = tbl
            m_Fields = flds
            Position = 0
            m_NewRow = Nothing
        End Sub

        Public Sub MoveFirst()
            Position = 0
        End Sub

        Public Sub MoveNext()
            If Position < Table.Rows.Count Then Position += 1
        End Sub

        ' Criteria "COLUMN = 'value'", searching forward; Start 1 searches from the first row. Ends on
        ' the first match, or at EOF when there is none.
        Public Sub Find(ByVal Criteria As String, Optional ByVal SkipRecords As Integer = 0, _
                        Optional ByVal SearchDirection As SearchDirectionEnum = SearchDirectionEnum.adSearchForward, Optional ByVal Start As Object = Nothing)
            ' Only the "=" form is understood, compared as case-insensitive text, and
            ' SearchDirection is ignored, where ADO also takes other operators and a backward
            ' search.
            Dim eq As Integer = InStr(Criteria, "=")
            Dim fld As Field = m_Fields(Trim(Left(Criteria, eq - 1)))
            Dim wanted As String = Trim(Mid(Criteria, eq + 1))
            If wanted.StartsWith("'") AndAlso wanted.EndsWith("'") AndAlso wanted.Length > 1 Then
                wanted = Replace(wanted.Substring(1, wanted.Length - 2), "''", "'")
            End If
            If Val(Start) = 1 Then Position = 0
            Position += SkipRecords
            Do While Position < Table.Rows.Count
                If String.Equals(fld.ToString, wanted, StringComparison.OrdinalIgnoreCase) Then Exit Sub
                Position += 1
            Loop
        End Sub

        ' Adds an empty row and moves to it; Update inserts the fields set on it.
        Public Sub AddNew()
            m_NewRow = Table.NewRow()
            Table.Rows.Add(m_NewRow)
            Position = Table.Rows.Count - 1
            SetFields.Clear()
        End Sub

        ' Writes the AddNew row into the table the source selects from.
        Public Sub Update()
            If m_NewRow Is Nothing Then Exit Sub
            Dim tableName As String = Regex.Match(m_Source, "\bfrom\s+([^\s,;()]+)", RegexOptions.IgnoreCase).Groups(1).Value
            Dim names As New List(Of String)
            Dim params As New List(Of String)
            Using cmd As New SqlCommand()
                For Each i As Integer In SetFields
                    names.Add("[" & m_Fields(i).Name & "]")
                    params.Add("@p" & i)
                    cmd.Parameters.AddWithValue("@p" & i, m_NewRow(i))
                Next
                cmd.CommandText = "INSERT INTO " & tableName & " (" & String.Join(", ", names) & ") VALUES (" & String.Join(", ", params) & ")"
                cmd.Connection = m_Connection.SqlCon
                cmd.ExecuteNonQuery()
            End Using
            m_NewRow = Nothing
        End Sub

        Public Sub Close()
            Table = Nothing
            m_Fields = Nothing
        End Sub

    End Class

End Namespace
