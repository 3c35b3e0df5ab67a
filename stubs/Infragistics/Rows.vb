' Plain stand-in for the Infragistics WinForms controls (a commercial suite that can't be had),
' written from the program's calls: rows, group-by rows and cells. A bound cell reads and
' writes its DataRow; an unbound cell keeps its own value or shows its column's formula.
Imports System.Collections.ObjectModel

Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>Rows in the order shown: the grid's top-level rows, or a group-by row's child rows.</summary>
    Public Class RowsCollection
        Inherits ReadOnlyCollection(Of UltraGridRow)
        Private ReadOnly m_Band As UltraGridBand

        Friend Sub New(ByVal band As UltraGridBand, ByVal rows As List(Of UltraGridRow))
            MyBase.New(rows)
            m_Band = band
            For i As Integer = 0 To rows.Count - 1
                rows(i).m_Index = i
                rows(i).ParentRows = Me
            Next
        End Sub

        Public ReadOnly Property ColumnFilters As ColumnFiltersCollection
            Get
                Return m_Band.ColumnFilters
            End Get
        End Property
    End Class

    Public Class UltraGridRow
        Friend ReadOnly Grid As UltraGrid
        Friend ReadOnly Band As UltraGridBand
        Friend ReadOnly DataRow As DataRow
        Friend m_Index As Integer
        Friend ParentRows As RowsCollection
        Friend FilteredOut As Boolean
        Private ReadOnly m_Unbound As New Dictionary(Of UltraGridColumn, Object)
        Private ReadOnly m_CellList As New Dictionary(Of UltraGridColumn, UltraGridCell)
        Private m_Cells As CellsCollection

        Friend Sub New(ByVal grid As UltraGrid, ByVal band As UltraGridBand, ByVal dataRow As DataRow, ByVal listIndex As Integer)
            Me.Grid = grid
            Me.Band = band
            Me.DataRow = dataRow
            Me.ListIndex = listIndex
        End Sub

        ''' <summary>Position in the bound list.</summary>
        Public ReadOnly Property ListIndex As Integer

        ''' <summary>Position in the rows collection that holds it (after sorting and grouping).</summary>
        Public ReadOnly Property Index As Integer
            Get
                Return m_Index
            End Get
        End Property

        Public Overridable ReadOnly Property IsGroupByRow As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overridable ReadOnly Property Cells As CellsCollection
            Get
                If m_Cells Is Nothing Then m_Cells = New CellsCollection(Me)
                Return m_Cells
            End Get
        End Property

        Friend Function CellOf(ByVal column As UltraGridColumn) As UltraGridCell
            Dim cell As UltraGridCell = Nothing
            If Not m_CellList.TryGetValue(column, cell) Then
                cell = New UltraGridCell(Me, column)
                m_CellList(column) = cell
            End If
            Return cell
        End Function

        ''' <summary>The next or previous row shown in the same collection, or Nothing past the end.</summary>
        Public Function GetSibling(ByVal sibling As SiblingRow) As UltraGridRow
            Grid.EnsureRows()
            If ParentRows Is Nothing Then Return Nothing
            ' Any value other than Previous steps forward here, so SiblingRow.First and
            ' SiblingRow.Last give the next shown row, unlike Infragistics, where they give the
            ' first and last sibling.
            Dim stepBy As Integer = If(sibling = SiblingRow.Previous, -1, 1)
            Dim i As Integer = m_Index + stepBy
            While i >= 0 AndAlso i < ParentRows.Count
                If Grid.IsShown(ParentRows(i)) Then Return ParentRows(i)
                i += stepBy
            End While
            Return Nothing
        End Function

        ''' <summary>The stored value, without the column's formula.</summary>
        Friend Function RawValue(ByVal column As UltraGridColumn) As Object
            If column.DataColumn IsNot Nothing AndAlso DataRow IsNot Nothing Then
                If DataRow.RowState = DataRowState.Deleted OrElse DataRow.RowState = DataRowState.Detached Then Return Nothing
                Return DataRow(column.DataColumn)
            End If
            Dim v As Object = Nothing
            If m_Unbound.TryGetValue(column, v) Then Return v
            If column.DataType Is GetType(Boolean) Then Return False
            Return Nothing
        End Function

        Friend Function GetValue(ByVal column As UltraGridColumn) As Object
            If column.Formula <> "" AndAlso Grid.CalcManager IsNot Nothing Then Return Grid.Calc.Value(Me, column)
            Return RawValue(column)
        End Function

        Friend Sub SetValue(ByVal column As UltraGridColumn, ByVal value As Object)
            If column.DataColumn IsNot Nothing AndAlso DataRow IsNot Nothing Then
                If value Is Nothing OrElse (TypeOf value Is String AndAlso CStr(value) = "" AndAlso column.DataType IsNot GetType(String)) Then value = DBNull.Value
                DataRow(column.DataColumn) = value
            Else
                If value IsNot Nothing AndAlso Not IsDBNull(value) AndAlso column.DataType IsNot GetType(String) AndAlso TypeOf value Is IConvertible Then
                    Try
                        value = Convert.ChangeType(value, column.DataType)
                    Catch ex As Exception
                    End Try
                End If
                m_Unbound(column) = value
            End If
            Grid.ValuesChanged()
        End Sub

        Friend Function GetText(ByVal column As UltraGridColumn, ByVal list As ValueList) As String
            Dim v As Object = GetValue(column)
            If v Is Nothing OrElse IsDBNull(v) Then Return ""
            If list IsNot Nothing Then
                Dim t As String = list.DisplayTextOf(v)
                If t IsNot Nothing Then Return t
            End If
            If column.Format <> "" AndAlso TypeOf v Is IFormattable AndAlso Not TypeOf v Is Boolean Then
                Try
                    Return CType(v, IFormattable).ToString(column.Format, Nothing)
                Catch ex As FormatException
                End Try
            End If
            If TypeOf v Is Date AndAlso CDate(v).TimeOfDay = TimeSpan.Zero Then Return CDate(v).ToShortDateString()
            Return v.ToString()
        End Function
    End Class

    ''' <summary>A row that heads the rows sharing one value of a group-by column.</summary>
    Public Class UltraGridGroupByRow
        Inherits UltraGridRow
        Friend Column As UltraGridColumn
        Friend Value As Object
        Friend ValueText As String
        Friend Level As Integer
        Friend Expanded As Boolean
        Friend ExpandKey As String
        Friend ChildRows As RowsCollection
        ''' <summary>All data rows under this group (any depth).</summary>
        Friend ReadOnly DataRows As New List(Of UltraGridRow)

        Friend Sub New(ByVal grid As UltraGrid, ByVal band As UltraGridBand)
            MyBase.New(grid, band, Nothing, -1)
        End Sub

        Public Overrides ReadOnly Property IsGroupByRow As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property Cells As CellsCollection
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Rows As RowsCollection
            Get
                Return ChildRows
            End Get
        End Property

        Friend Function Description() As String
            Dim n As Integer = DataRows.Where(Function(r) Grid.IsShown(r)).Count()
            Return Column.Header.Caption & " : " & ValueText & " (" & n & If(n = 1, " item)", " items)")
        End Function
    End Class

    Public Class CellsCollection
        Private ReadOnly m_Row As UltraGridRow

        Friend Sub New(ByVal row As UltraGridRow)
            m_Row = row
        End Sub

        Default Public ReadOnly Property Item(ByVal key As String) As UltraGridCell
            Get
                Return m_Row.CellOf(m_Row.Band.Columns(key))
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridCell
            Get
                Return m_Row.CellOf(m_Row.Band.Columns(index))
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal column As UltraGridColumn) As UltraGridCell
            Get
                Return m_Row.CellOf(column)
            End Get
        End Property
    End Class

    Public Class UltraGridCell
        Private m_ValueList As ValueList

        Friend Sub New(ByVal row As UltraGridRow, ByVal column As UltraGridColumn)
            Me.Row = row
            Me.Column = column
        End Sub

        Public ReadOnly Property Row As UltraGridRow
        Public ReadOnly Property Column As UltraGridColumn
        Public Property Tag As Object

        ''' <summary>The drop-down list of this cell; Text shows the display text of the matching item.</summary>
        Public Property ValueList As ValueList
            Get
                Return m_ValueList
            End Get
            Set(ByVal value As ValueList)
                m_ValueList = value : Row.Grid.Invalidate()
            End Set
        End Property

        ''' <summary>The value (DBNull for a null field); setting it writes to the bound row.</summary>
        Public Property Value As Object
            Get
                Return Row.GetValue(Column)
            End Get
            Set(ByVal value As Object)
                Row.SetValue(Column, value)
            End Set
        End Property

        ''' <summary>The text as shown: formatted, value-list text, "True"/"False", "" for null.</summary>
        Public ReadOnly Property Text As String
            Get
                Return Row.GetText(Column, m_ValueList)
            End Get
        End Property

        Public ReadOnly Property Width As Integer
            Get
                Return Column.Width
            End Get
        End Property

        ''' <summary>Makes this the active cell (BeforeCellActivate may cancel it).</summary>
        Public Function Activate() As Boolean
            Row.Grid.ActiveCell = Me
            Return Row.Grid.ActiveCell Is Me
        End Function
    End Class

End Namespace
