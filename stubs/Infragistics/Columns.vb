' Plain stand-in for the Infragistics WinForms controls (a commercial suite that can't be had),
' written from the program's calls: the band's columns and their headers.
Imports System.Collections.ObjectModel

Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>The band's columns by index or key (any case); a missing key throws.</summary>
    Public Class ColumnsCollection
        Inherits KeyedCollection(Of String, UltraGridColumn)
        Private ReadOnly m_Band As UltraGridBand
        ''' <summary>Columns in the order they are shown (hidden ones included).</summary>
        Friend ReadOnly Order As New List(Of UltraGridColumn)

        Friend Sub New(ByVal band As UltraGridBand)
            MyBase.New(StringComparer.OrdinalIgnoreCase)
            m_Band = band
        End Sub

        Protected Overrides Function GetKeyForItem(ByVal item As UltraGridColumn) As String
            Return item.Key
        End Function

        ''' <summary>The column with this key, or Nothing.</summary>
        Friend Function Find(ByVal key As String) As UltraGridColumn
            Return If(key IsNot Nothing AndAlso Contains(key), Me(key), Nothing)
        End Function

        Friend Function AddColumn(ByVal key As String, ByVal dataColumn As DataColumn) As UltraGridColumn
            Dim c As New UltraGridColumn(m_Band, key, dataColumn)
            Add(c)
            Order.Add(c)
            m_Band.Changed()
            Return c
        End Function

        ''' <summary>Adds an unbound column at the end; its cells hold their own values (or its Formula's).</summary>
        Public Overloads Function Add(ByVal key As String) As UltraGridColumn
            Return AddColumn(key, Nothing)
        End Function

        Public Function Exists(ByVal key As String) As Boolean
            Return Find(key) IsNot Nothing
        End Function

        ''' <summary>Remove(key) also takes the column out of the shown order and the sort.</summary>
        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            Dim c As UltraGridColumn = Me(index)
            MyBase.RemoveItem(index)
            Order.Remove(c)
            m_Band.SortedColumns.Remove(c)
            m_Band.Changed()
        End Sub

        ''' <summary>Walks the columns by index, so columns added during the walk are visited too.</summary>
        Public Shadows Function GetEnumerator() As ColumnEnumerator
            Return New ColumnEnumerator(Me)
        End Function
    End Class

    Public Class ColumnEnumerator
        Private ReadOnly m_Columns As ColumnsCollection
        Private m_Index As Integer = -1

        Friend Sub New(ByVal columns As ColumnsCollection)
            m_Columns = columns
        End Sub

        Public ReadOnly Property Current As UltraGridColumn
            Get
                Return m_Columns(m_Index)
            End Get
        End Property

        Public Function MoveNext() As Boolean
            m_Index += 1
            Return m_Index < m_Columns.Count
        End Function
    End Class

    Public Class UltraGridColumn
        Friend ReadOnly DataColumn As DataColumn
        Private m_Hidden As Boolean
        Private m_Width As Integer
        Private m_Format As String = ""
        Private m_Formula As String = ""
        Private m_DataType As Type
        Friend AutoWidth As Integer

        Friend Sub New(ByVal band As UltraGridBand, ByVal key As String, ByVal dataColumn As DataColumn)
            Me.Band = band
            Me.Key = key
            Me.DataColumn = dataColumn
            Header = New ColumnHeader(Me)
        End Sub

        Public ReadOnly Property Band As UltraGridBand
        Public ReadOnly Property Key As String
        Public ReadOnly Property Header As ColumnHeader

        Public ReadOnly Property Index As Integer
            Get
                Return Band.Columns.IndexOf(Me)
            End Get
        End Property

        Public Property Hidden As Boolean
            Get
                Return m_Hidden
            End Get
            Set(ByVal value As Boolean)
                m_Hidden = value : Band.Changed()
            End Set
        End Property

        ''' <summary>Width in pixels; until set, the width that fits the caption and texts.</summary>
        Public Property Width As Integer
            Get
                If m_Width > 0 Then Return m_Width
                If AutoWidth = 0 AndAlso Band.Layout IsNot Nothing Then AutoWidth = Band.Layout.Grid.MeasureColumn(Me)
                Return If(AutoWidth > 0, AutoWidth, 100)
            End Get
            Set(ByVal value As Integer)
                m_Width = Math.Max(0, value) : Band.Changed()
            End Set
        End Property

        Public Sub ResetWidth()
            m_Width = 0 : AutoWidth = 0 : Band.Changed()
        End Sub

        ''' <summary>AllowEdit (default), NoEdit (read-only) or Disabled (cannot become the active cell by a click).</summary>
        Public Property CellActivation As Activation
        Public Property CellAppearance As Appearance = New Appearance
        Public Property ExcludeFromColumnChooser As ExcludeFromColumnChooser
        Public Property AllowGroupBy As DefaultableBoolean
        Public Property AllowRowSummaries As AllowRowSummaries
        Public Property MaxLength As Integer
        Public Property MaxValue As Object
        Public Property Style As ColumnStyle
        Public Property Tag As Object

        ''' <summary>Bound columns have their DataColumn's type; unbound ones String until set.</summary>
        Public Property DataType As Type
            Get
                If DataColumn IsNot Nothing Then Return DataColumn.DataType
                Return If(m_DataType, GetType(String))
            End Get
            Set(ByVal value As Type)
                m_DataType = value
            End Set
        End Property

        ''' <summary>.NET format string for the cell texts (dates and numbers).</summary>
        Public Property Format As String
            Get
                Return m_Format
            End Get
            Set(ByVal value As String)
                m_Format = If(value, "") : Band.Changed()
            End Set
        End Property

        ''' <summary>Calc formula; when the grid has a CalcManager the cells show its result.</summary>
        Public Property Formula As String
            Get
                Return m_Formula
            End Get
            Set(ByVal value As String)
                m_Formula = If(value, "") : Band.Changed()
            End Set
        End Property

        Public ReadOnly Property IsGroupByColumn As Boolean
            Get
                Return Band.SortedColumns.IsGroupBy(Me)
            End Get
        End Property

        Friend ReadOnly Property IsCheckBox As Boolean
            Get
                Return Style = ColumnStyle.CheckBox OrElse (Style = ColumnStyle.Default AndAlso DataType Is GetType(Boolean))
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Key
        End Function
    End Class

    Public Class ColumnHeader
        Private m_Caption As String

        Friend Sub New(ByVal column As UltraGridColumn)
            Me.Column = column
        End Sub

        Public ReadOnly Property Column As UltraGridColumn
        Public Property Appearance As Appearance = New Appearance
        Public Property CheckBoxAlignment As HeaderCheckBoxAlignment
        ''' <summary>Always shows a check box in the header that ticks or clears the whole column.</summary>
        Public Property CheckBoxVisibility As HeaderCheckBoxVisibility
        Public Property Tag As Object

        ''' <summary>Header text; the column key until set.</summary>
        Public Property Caption As String
            Get
                Return If(m_Caption, Column.Key)
            End Get
            Set(ByVal value As String)
                m_Caption = value : Column.Band.Changed()
            End Set
        End Property

        ''' <summary>Place among the band's columns; setting it moves the column there.</summary>
        Public Property VisiblePosition As Integer
            Get
                Return Column.Band.Columns.Order.IndexOf(Column)
            End Get
            Set(ByVal value As Integer)
                Dim order As List(Of UltraGridColumn) = Column.Band.Columns.Order
                order.Remove(Column)
                order.Insert(Math.Max(0, Math.Min(value, order.Count)), Column)
                Column.Band.Changed()
            End Set
        End Property

        Public ReadOnly Property VisiblePositionWithinBand As Integer
            Get
                Return VisiblePosition
            End Get
        End Property
    End Class

    ''' <summary>The header part of the grid under a point (UIElement.ElementFromPoint).</summary>
    Public Class HeaderUIElement
        Inherits UIElement

        Friend Sub New(ByVal grid As UltraGrid, ByVal parent As UIElement, ByVal header As ColumnHeader)
            MyBase.New(grid, parent)
            SelectableItem = header
        End Sub

        Public ReadOnly Property SelectableItem As ColumnHeader
    End Class

End Namespace
