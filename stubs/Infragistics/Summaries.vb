' Plain stand-in for the Infragistics WinForms controls (a commercial suite that can't be had),
' written from the program's calls: summaries (Sum, Average, Count) and sorted/grouped columns.

Namespace Infragistics.Win.UltraWinGrid

    Public Class SummarySettingsCollection
        Implements IEnumerable
        Private ReadOnly m_Band As UltraGridBand
        Friend ReadOnly List As New List(Of SummarySettings)

        Friend Sub New(ByVal band As UltraGridBand)
            m_Band = band
        End Sub

        Private Function Find(ByVal key As String) As SummarySettings
            For Each s As SummarySettings In List
                If String.Equals(s.Key, key, StringComparison.OrdinalIgnoreCase) Then Return s
            Next
            Return Nothing
        End Function

        ''' <summary>The summary with this key; a missing key throws.</summary>
        Default Public ReadOnly Property Item(ByVal key As String) As SummarySettings
            Get
                Dim s As SummarySettings = Find(key)
                If s Is Nothing Then Throw New ArgumentException("Key not found: " & key)
                Return s
            End Get
        End Property

        Public Function Add(ByVal key As String, ByVal summaryType As SummaryType, ByVal sourceColumn As UltraGridColumn, ByVal summaryPosition As SummaryPosition) As SummarySettings
            If Find(key) IsNot Nothing Then Throw New ArgumentException("Key already exists: " & key)
            Dim s As New SummarySettings(m_Band, key, summaryType, sourceColumn)
            List.Add(s)
            m_Band.Changed()
            Return s
        End Function

        Public Function Exists(ByVal key As String) As Boolean
            Return Find(key) IsNot Nothing
        End Function

        Public Function IndexOf(ByVal summary As SummarySettings) As Integer
            Return List.IndexOf(summary)
        End Function

        Public Sub RemoveAt(ByVal index As Integer)
            List.RemoveAt(index)
            m_Band.Changed()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator()
        End Function
    End Class

    Public Class SummarySettings
        Private ReadOnly m_Band As UltraGridBand
        Friend ReadOnly Key As String
        Friend ReadOnly SummaryType As SummaryType
        Friend ReadOnly SourceColumn As UltraGridColumn
        Private m_DisplayFormat As String
        Private m_Area As SummaryDisplayAreas
        Private m_AreaSet As Boolean

        Friend Sub New(ByVal band As UltraGridBand, ByVal key As String, ByVal summaryType As SummaryType, ByVal sourceColumn As UltraGridColumn)
            m_Band = band
            Me.Key = key
            Me.SummaryType = summaryType
            Me.SourceColumn = sourceColumn
        End Sub

        ''' <summary>String.Format pattern for the value, e.g. "{0:##.00}"; by default "Sum = {0}" and so on.</summary>
        Public Property DisplayFormat As String
            Get
                If m_DisplayFormat IsNot Nothing Then Return m_DisplayFormat
                Select Case SummaryType
                    Case SummaryType.Average : Return "Avg = {0}"
                    Case SummaryType.Count : Return "Count = {0}"
                    Case Else : Return "Sum = {0}"
                End Select
            End Get
            Set(ByVal value As String)
                m_DisplayFormat = value : m_Band.Changed()
            End Set
        End Property

        ''' <summary>Where this summary shows; until set, the Override's SummaryDisplayArea.</summary>
        Public Property SummaryDisplayArea As SummaryDisplayAreas
            Get
                Return m_Area
            End Get
            Set(ByVal value As SummaryDisplayAreas)
                m_Area = value : m_AreaSet = True : m_Band.Changed()
            End Set
        End Property

        Friend Function AreaIn(ByVal layout As UltraGridLayout) As SummaryDisplayAreas
            If m_AreaSet Then Return m_Area
            If layout.Override.SummaryDisplayAreaSet Then Return layout.Override.SummaryDisplayArea
            Return SummaryDisplayAreas.Bottom
        End Function

        ''' <summary>The summary over the given rows: Sum and Average of the numeric values, Count of the rows.</summary>
        Friend Function Compute(ByVal rows As IEnumerable(Of UltraGridRow)) As Object
            Dim total As Decimal = 0, dtotal As Double = 0, useDouble As Boolean = False
            Dim n As Integer = 0, count As Integer = 0
            For Each r As UltraGridRow In rows
                count += 1
                Dim v As Object = r.GetValue(SourceColumn)
                If v Is Nothing OrElse IsDBNull(v) Then Continue For
                If TypeOf v Is Double OrElse TypeOf v Is Single Then useDouble = True
                Try
                    If useDouble Then
                        dtotal += Convert.ToDouble(v)
                    Else
                        total += Convert.ToDecimal(v)
                    End If
                    n += 1
                Catch ex As Exception
                End Try
            Next
            If useDouble Then dtotal += Convert.ToDouble(total)
            Select Case SummaryType
                Case SummaryType.Count
                    Return count
                Case SummaryType.Average
                    If n = 0 Then Return 0
                    If useDouble Then Return dtotal / n
                    Return total / n
                Case Else
                    If useDouble Then Return dtotal
                    Return total
            End Select
        End Function

        Friend Function FormatValue(ByVal value As Object) As String
            Try
                Return String.Format(DisplayFormat, value)
            Catch ex As FormatException
                Return value.ToString()
            End Try
        End Function
    End Class

    Public Class SortedColumnsCollection
        Private ReadOnly m_Band As UltraGridBand
        Friend ReadOnly List As New List(Of SortedColumn)

        Friend Class SortedColumn
            Friend Column As UltraGridColumn
            Friend Descending As Boolean
            Friend GroupBy As Boolean
        End Class

        Friend Sub New(ByVal band As UltraGridBand)
            m_Band = band
        End Sub

        Friend Function Entry(ByVal column As UltraGridColumn) As SortedColumn
            For Each s As SortedColumn In List
                If s.Column Is column Then Return s
            Next
            Return Nothing
        End Function

        ''' <summary>Sorts by the column (descending when True), or groups by it; group-by columns come first.</summary>
        Public Function Add(ByVal column As UltraGridColumn, ByVal descending As Boolean, Optional ByVal groupBy As Boolean = False) As Integer
            Dim s As SortedColumn = Entry(column)
            If s Is Nothing Then
                s = New SortedColumn With {.Column = column}
            Else
                List.Remove(s)
            End If
            s.Descending = descending
            s.GroupBy = groupBy OrElse s.GroupBy
            If s.GroupBy Then
                Dim i As Integer = 0
                While i < List.Count AndAlso List(i).GroupBy
                    i += 1
                End While
                List.Insert(i, s)
            Else
                List.Add(s)
            End If
            m_Band.Changed()
            Return List.IndexOf(s)
        End Function

        Public Function Contains(ByVal column As UltraGridColumn) As Boolean
            Return Entry(column) IsNot Nothing
        End Function

        Public Function Exists(ByVal key As String) As Boolean
            For Each s As SortedColumn In List
                If String.Equals(s.Column.Key, key, StringComparison.OrdinalIgnoreCase) Then Return True
            Next
            Return False
        End Function

        Public Sub Remove(ByVal column As UltraGridColumn)
            Dim s As SortedColumn = Entry(column)
            If s IsNot Nothing Then
                List.Remove(s)
                m_Band.Changed()
            End If
        End Sub

        Friend Function IsGroupBy(ByVal column As UltraGridColumn) As Boolean
            Dim s As SortedColumn = Entry(column)
            Return s IsNot Nothing AndAlso s.GroupBy
        End Function
    End Class

End Namespace
