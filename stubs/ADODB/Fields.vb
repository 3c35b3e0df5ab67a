' Replacement for the ADODB COM library (there is no COM here), written from the program's calls:
' a Recordset's Fields (by position or by name, any case) and the Field, which reads the Recordset's
' current row and also stands for its own value (RepMod uses rs(i) as a value).
Namespace ADODB

    Public Class Fields

        Private m_List As New List(Of Field)

        Friend Sub Add(ByVal fld As Field)
            m_List.Add(fld)
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return m_List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As Field
            Get
                If TypeOf Index Is String Then
                    For Each fld As Field In m_List
                        If String.Equals(fld.Name, Index, StringComparison.OrdinalIgnoreCase) Then Return fld
                    Next
                    Throw New ArgumentException("Item cannot be found in the collection corresponding to the requested name: " & Index)
                End If
                Return m_List(CInt(Index))
            End Get
        End Property

    End Class

    Public Class Field
        Implements IConvertible

        Private m_Recordset As Recordset
        Private m_Ordinal As Integer
        Private m_Name As String
        Private m_Type As Integer
        Private m_NumericScale As Integer

        Friend Sub New(ByVal rs As Recordset, ByVal ordinal As Integer, ByVal name As String, ByVal sqlType As String, ByVal scale As Object)
            m_Recordset = rs
            m_Ordinal = ordinal
            m_Name = name
            ' ADO DataTypeEnum numbers of the SQL Server types.
            Select Case LCase(sqlType)
                Case "smallint" : m_Type = 2
                Case "int" : m_Type = 3
                Case "real" : m_Type = 4
                Case "float" : m_Type = 5
                Case "money", "smallmoney" : m_Type = 6
                Case "bit" : m_Type = 11
                Case "tinyint" : m_Type = 17
                Case "bigint" : m_Type = 20
                Case "decimal", "numeric" : m_Type = 131
                Case "datetime", "smalldatetime" : m_Type = 135
                Case "char" : m_Type = 129
                Case "varchar" : m_Type = 200
                Case "text" : m_Type = 201
                Case "nchar" : m_Type = 130
                Case "nvarchar" : m_Type = 202
                Case "ntext" : m_Type = 203
                Case "uniqueidentifier" : m_Type = 72
                ' Any other SQL type, such as varbinary, is reported as 202 (adVarWChar) here,
                ' where ADO gives it its own type number.
                Case Else : m_Type = 202
            End Select
            If m_Type = 131 AndAlso IsNumeric(scale) Then m_NumericScale = CInt(scale)
            If m_Type = 6 Then m_NumericScale = 4
            If m_Type = 4 Or m_Type = 5 Then m_NumericScale = 255
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return m_Name
            End Get
        End Property

        ' ADO DataTypeEnum number.
        Public ReadOnly Property Type() As Integer
            Get
                Return m_Type
            End Get
        End Property

        Public ReadOnly Property NumericScale() As Integer
            Get
                Return m_NumericScale
            End Get
        End Property

        ' DBNull for NULL. Set on the AddNew row.
        Public Property Value() As Object
            Get
                If m_Recordset.EOF Or m_Recordset.BOF Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.")
                Return m_Recordset.Table.Rows(m_Recordset.Position)(m_Ordinal)
            End Get
            Set(ByVal value As Object)
                ' This accepts a value on any row and changes only the DataTable, while ADO
                ' refuses a write on a read-only recordset; only an AddNew row ever reaches the
                ' database.
                If m_Recordset.EOF Or m_Recordset.BOF Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.")
                If value Is Nothing Then value = DBNull.Value
                m_Recordset.Table.Rows(m_Recordset.Position)(m_Ordinal) = value
                If Not m_Recordset.SetFields.Contains(m_Ordinal) Then m_Recordset.SetFields.Add(m_Ordinal)
            End Set
        End Property

        ' The value's text; "" for NULL.
        Public Overrides Function ToString() As String
            ' A NULL field gives "" here, whereas converting ADO's DBNull value to a String fails.
            If IsDBNull(Value) Then Return ""
            Return CStr(Value)
        End Function

        Public Shared Widening Operator CType(ByVal fld As Field) As String
            Return fld.ToString
        End Operator

        ' RepMod adds fields to its totals through Object (late bound).
        Public Shared Operator +(ByVal total As Object, ByVal fld As Field) As Object
            Return total + fld.Value
        End Operator

        ' The Field converts as its value does; NULL as its text "".
        Private Function GetTypeCode() As TypeCode Implements IConvertible.GetTypeCode
            If IsDBNull(Value) Then Return TypeCode.String
            Return Convert.GetTypeCode(Value)
        End Function
        Private Function ToBoolean(ByVal provider As IFormatProvider) As Boolean Implements IConvertible.ToBoolean
            Return Convert.ToBoolean(Value, provider)
        End Function
        Private Function ToByte(ByVal provider As IFormatProvider) As Byte Implements IConvertible.ToByte
            Return Convert.ToByte(Value, provider)
        End Function
        Private Function ToChar(ByVal provider As IFormatProvider) As Char Implements IConvertible.ToChar
            Return Convert.ToChar(Value, provider)
        End Function
        Private Function ToDateTime(ByVal provider As IFormatProvider) As Date Implements IConvertible.ToDateTime
            Return Convert.ToDateTime(Value, provider)
        End Function
        Private Function ToDecimal(ByVal provider As IFormatProvider) As Decimal Implements IConvertible.ToDecimal
            Return Convert.ToDecimal(Value, provider)
        End Function
        Private Function ToDouble(ByVal provider As IFormatProvider) As Double Implements IConvertible.ToDouble
            Return Convert.ToDouble(Value, provider)
        End Function
        Private Function ToInt16(ByVal provider As IFormatProvider) As Short Implements IConvertible.ToInt16
            Return Convert.ToInt16(Value, provider)
        End Function
        Private Function ToInt32(ByVal provider As IFormatProvider) As Integer Implements IConvertible.ToInt32
            Return Convert.ToInt32(Value, provider)
        End Function
        Private Function ToInt64(ByVal provider As IFormatProvider) As Long Implements IConvertible.ToInt64
            Return Convert.ToInt64(Value, provider)
        End Function
        Private Function ToSByte(ByVal provider As IFormatProvider) As SByte Implements IConvertible.ToSByte
            Return Convert.ToSByte(Value, provider)
        End Function
        Private Function ToSingle(ByVal provider As IFormatProvider) As Single Implements IConvertible.ToSingle
            Return Convert.ToSingle(Value, provider)
        End Function
        Private Function ToStringIConvertible(ByVal provider As IFormatProvider) As String Implements IConvertible.ToString
            Return ToString()
        End Function
        Private Function ToType(ByVal conversionType As System.Type, ByVal provider As IFormatProvider) As Object Implements IConvertible.ToType
            Return Convert.ChangeType(Value, conversionType, provider)
        End Function
        Private Function ToUInt16(ByVal provider As IFormatProvider) As UShort Implements IConvertible.ToUInt16
            Return Convert.ToUInt16(Value, provider)
        End Function
        Private Function ToUInt32(ByVal provider As IFormatProvider) As UInteger Implements IConvertible.ToUInt32
            Return Convert.ToUInt32(Value, provider)
        End Function
        Private Function ToUInt64(ByVal provider As IFormatProvider) As ULong Implements IConvertible.ToUInt64
            Return Convert.ToUInt64(Value, provider)
        End Function

    End Class

End Namespace
