' Plain stand-in for the Infragistics WinForms controls (a commercial suite that can't be had),
' written from the program's calls: summaries (Sum, Average, Count) and sorted/grouped columns.
Imports System.Collections.ObjectModel

Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>The band's summaries by index or key (any case); a missing key throws.</summary>
    Public Class SummarySettingsCollection
        Inherits KeyedCollection(Of String, SummarySettings)
        Private ReadOnly m_Band As UltraGridBand

        Friend Sub New(ByVal band As UltraGridBand)
            MyBase.New(StringComparer.OrdinalIgnoreCase)
            m_Band = band
        End Sub

        Protected Overrides Function GetKeyForItem(ByVal item As SummarySettings) As String
            Return item.Key
        End Function

        ''' <summary>
        ''' The summaryPosition argument is ignored here, so each summary shows under its source
        ''' column; in Infragistics, SummaryPosition chooses where in the summary footer the value
        ''' is placed.
        ''' </summary>
        Public Overloads Function Add(ByVal key As String, ByVal summaryType As SummaryType, ByVal sourceColumn As UltraGridColumn, ByVal summaryPosition As SummaryPosition) As SummarySettings
            Dim s As New SummarySettings(m_Band, key, summaryType, sourceColumn)
            Add(s)
            m_Band.Changed()
            Return s
        End Function

        Public Function Exists(ByVal key As String) As Boolean
            Return Contains(key)
        End Function

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            MyBase.RemoveItem(index)
            m_Band.Changed()
        End Sub
    End Class

    Public Class SummarySettings
        Private ReadOnly m_Band As UltraGridBand
        Friend ReadOnly Key As String
        Friend ReadOnly SummaryType As SummaryType
        Friend ReadOnly SourceColumn As UltraGridColumn
        Private m_DisplayFormat As String
        Private m_Area As SummaryDisplayAreas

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

        ''' <summary>Where this summary shows; until set (0), the Override's SummaryDisplayArea.</summary>
        Public Property SummaryDisplayArea As SummaryDisplayAreas
            Get
                Return m_Area
            End Get
            Set(ByVal value As SummaryDisplayAreas)
                m_Area = value : m_Band.Changed()
            End Set
        End Property

        ''' <summary>Where this summary shows with the given layout: Bottom when neither sets an area.</summary>
        Friend Function AreaIn(ByVal layout As UltraGridLayout) As SummaryDisplayAreas
            Dim area As SummaryDisplayAreas = If(m_Area <> 0, m_Area, layout.Override.SummaryDisplayArea)
            Return If(area <> 0, area, SummaryDisplayAreas.Bottom)
        End Function

        ''' <summary>The summary over the given rows: Count of the rows, Sum and Average of the numeric values (Double when any is one).</summary>
        Friend Function Compute(ByVal rows As IEnumerable(Of UltraGridRow)) As Object
            If SummaryType = SummaryType.Count Then Return rows.Count()
            Dim values As List(Of Object) = rows.Select(Function(r) r.GetValue(SourceColumn)).Where(Function(v) IsNumeric(v)).ToList()
            Dim n As Integer = If(SummaryType = SummaryType.Average, Math.Max(1, values.Count), 1)
            If values.Any(Function(v) TypeOf v Is Double OrElse TypeOf v Is Single) Then Return values.Sum(Function(v) Convert.ToDouble(v)) / n
            Dim total As Decimal = values.Sum(Function(v) Convert.ToDecimal(v))
            Return If(n = 1, total, total / n)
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
            Return List.Find(Function(s) s.Column Is column)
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
            Return List.Exists(Function(s) String.Equals(s.Column.Key, key, StringComparison.OrdinalIgnoreCase))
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
