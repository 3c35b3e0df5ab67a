' Plain stand-in for the Infragistics WinForms controls (a commercial suite that can't be had),
' written from the program's calls: the grid's layout, override settings and band.
' Appearance settings are stored and ignored; the switches that change what the grid shows
' (filter action, summary area, row selectors, auto-fit, group-by box) redraw it.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinGrid

    Public Class UltraGridLayout
        Private m_Grid As UltraGrid
        Friend m_Bands As New BandsCollection
        Private m_Override As UltraGridOverride
        Private m_AutoFitStyle As AutoFitStyle
        Private ReadOnly m_GroupByBox As GroupByBox
        Private ReadOnly m_ValueLists As New ValueListsCollection
        Private ReadOnly m_Serializer As New BandsSerializer

        Friend Sub New(ByVal grid As UltraGrid)
            m_Grid = grid
            m_Override = New UltraGridOverride(Me)
            m_GroupByBox = New GroupByBox(Me)
        End Sub

        ''' <summary>Tells the grid that something it shows has changed.</summary>
        Friend Sub Changed()
            If m_Grid IsNot Nothing AndAlso m_Grid.DisplayLayout Is Me Then m_Grid.MarkDirty()
        End Sub

        ''' <summary>A copy that shares the band's columns, rows and summaries but has its own settings (the print layout).</summary>
        Friend Function Clone() As UltraGridLayout
            Dim copy As UltraGridLayout = CType(MemberwiseClone(), UltraGridLayout)
            copy.m_Override = m_Override.Clone(copy)
            copy.m_Bands = New BandsCollection
            For Each b As UltraGridBand In m_Bands.List
                copy.m_Bands.List.Add(b.Clone(copy))
            Next
            Return copy
        End Function

        Public ReadOnly Property Grid As UltraGrid
            Get
                Return m_Grid
            End Get
        End Property

        Public ReadOnly Property ActiveRow As UltraGridRow
            Get
                Return m_Grid.ActiveRow
            End Get
        End Property

        Public Property Appearance As Appearance = New Appearance

        Public Property AutoFitStyle As AutoFitStyle
            Get
                Return m_AutoFitStyle
            End Get
            Set(ByVal value As AutoFitStyle)
                m_AutoFitStyle = value : Changed()
            End Set
        End Property

        Public ReadOnly Property Bands As BandsCollection
            Get
                Return m_Bands
            End Get
        End Property

        Public ReadOnly Property BandsSerializer As BandsSerializer
            Get
                Return m_Serializer
            End Get
        End Property

        Public Property BorderStyle As UIElementBorderStyle
        Public Property InterBandSpacing As Integer
        Public Property MaxColScrollRegions As Integer
        Public Property MaxRowScrollRegions As Integer
        Public Property RowConnectorColor As Color
        Public Property RowConnectorStyle As RowConnectorStyle
        Public Property ScrollBounds As ScrollBounds
        Public Property ScrollStyle As ScrollStyle
        Public Property TabNavigation As TabNavigation
        Public Property UseFixedHeaders As Boolean
        Public Property ViewStyleBand As ViewStyleBand

        Public ReadOnly Property GroupByBox As GroupByBox
            Get
                Return m_GroupByBox
            End Get
        End Property

        Public ReadOnly Property Override As UltraGridOverride
            Get
                Return m_Override
            End Get
        End Property

        Public ReadOnly Property Rows As RowsCollection
            Get
                Return m_Grid.Rows
            End Get
        End Property

        Public ReadOnly Property UIElement As UIElement
            Get
                Return New UIElement(m_Grid, Nothing)
            End Get
        End Property

        Public ReadOnly Property ValueLists As ValueListsCollection
            Get
                Return m_ValueLists
            End Get
        End Property

        ''' <summary>Sets every column back to the width that fits its caption and texts.</summary>
        Public Sub PerformAutoResizeColumns(ByVal sizeHiddenColumns As Boolean, ByVal autoSizeType As PerformAutoSizeType)
            For Each b As UltraGridBand In m_Bands.List
                For Each c As UltraGridColumn In b.Columns.List
                    c.ResetWidth()
                Next
            Next
        End Sub
    End Class

    Public Class GroupByBox
        Private ReadOnly m_Layout As UltraGridLayout
        Private m_Hidden As Boolean

        Friend Sub New(ByVal layout As UltraGridLayout)
            m_Layout = layout
        End Sub

        Public Property Appearance As Appearance = New Appearance

        ''' <summary>When shown, a strip above the headers names the grouped columns.</summary>
        Public Property Hidden As Boolean
            Get
                Return m_Hidden
            End Get
            Set(ByVal value As Boolean)
                m_Hidden = value : m_Layout.Changed()
            End Set
        End Property
    End Class

    Public Class BandsCollection
        Implements IEnumerable
        Friend ReadOnly List As New List(Of UltraGridBand)

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridBand
            Get
                Return List(index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator()
        End Function
    End Class

    ''' <summary>The designer's band list: bands are made from the bound data, so what it adds is ignored.</summary>
    Public Class BandsSerializer
        Public Sub Add(ByVal band As UltraGridBand)
        End Sub
    End Class

    Public Class BandHeader
        Public Property Appearance As Appearance = New Appearance
    End Class

    Public Class UltraGridBand
        Friend Layout As UltraGridLayout
        Private m_Columns As ColumnsCollection
        Private m_Summaries As SummarySettingsCollection
        Private m_Sorted As SortedColumnsCollection
        Private m_Filters As ColumnFiltersCollection
        Private m_Override As UltraGridOverride
        Private ReadOnly m_Header As New BandHeader

        Public Sub New(ByVal key As String, ByVal parentIndex As Integer)
            m_Columns = New ColumnsCollection(Me)
            m_Summaries = New SummarySettingsCollection(Me)
            m_Sorted = New SortedColumnsCollection(Me)
            m_Filters = New ColumnFiltersCollection(Me)
            m_Override = New UltraGridOverride(Nothing)
        End Sub

        Friend Sub New(ByVal layout As UltraGridLayout)
            Me.New("", -1)
            Me.Layout = layout
            m_Override = New UltraGridOverride(layout)
        End Sub

        Friend Function Clone(ByVal layout As UltraGridLayout) As UltraGridBand
            Dim copy As UltraGridBand = CType(MemberwiseClone(), UltraGridBand)
            copy.Layout = layout
            copy.m_Override = m_Override.Clone(layout)
            Return copy
        End Function

        Friend Sub Changed()
            If Layout IsNot Nothing Then Layout.Changed()
        End Sub

        Public ReadOnly Property Columns As ColumnsCollection
            Get
                Return m_Columns
            End Get
        End Property

        Public ReadOnly Property Summaries As SummarySettingsCollection
            Get
                Return m_Summaries
            End Get
        End Property

        Public ReadOnly Property SortedColumns As SortedColumnsCollection
            Get
                Return m_Sorted
            End Get
        End Property

        Public ReadOnly Property ColumnFilters As ColumnFiltersCollection
            Get
                Return m_Filters
            End Get
        End Property

        Public ReadOnly Property Override As UltraGridOverride
            Get
                Return m_Override
            End Get
        End Property

        Public ReadOnly Property Header As BandHeader
            Get
                Return m_Header
            End Get
        End Property

        ''' <summary>Caption of the grand summary footer (shown when SummaryFooterCaptionVisible).</summary>
        Public Property SummaryFooterCaption As String = ""

        ''' <summary>Adds a blank row to the bound list and makes it the active row.</summary>
        Public Function AddNew() As UltraGridRow
            Return Layout.Grid.AddNewRow(Me)
        End Function
    End Class

    ''' <summary>Grid-wide settings; appearance members are stored and ignored.</summary>
    Public Class UltraGridOverride
        Private m_Layout As UltraGridLayout
        Private m_AllowRowFiltering, m_RowSelectors, m_SummaryFooterCaptionVisible As DefaultableBoolean
        Private m_RowFilterAction As RowFilterAction
        Private m_SummaryDisplayArea As SummaryDisplayAreas
        Private m_RowSelectorNumberStyle As RowSelectorNumberStyle
        Private m_RowSelectorWidth As Integer
        Private m_FilterUIType As FilterUIType
        Friend SummaryDisplayAreaSet As Boolean

        Friend Sub New(ByVal layout As UltraGridLayout)
            m_Layout = layout
        End Sub

        Friend Function Clone(ByVal layout As UltraGridLayout) As UltraGridOverride
            Dim copy As UltraGridOverride = CType(MemberwiseClone(), UltraGridOverride)
            copy.m_Layout = layout
            Return copy
        End Function

        Private Sub Changed()
            If m_Layout IsNot Nothing Then m_Layout.Changed()
        End Sub

        Public Property ActiveCellAppearance As Appearance = New Appearance
        Public Property ActiveRowAppearance As Appearance = New Appearance
        Public Property CardAreaAppearance As Appearance = New Appearance
        Public Property CellAppearance As Appearance = New Appearance
        Public Property FilteredInCellAppearance As Appearance = New Appearance
        Public Property GroupByColumnHeaderAppearance As Appearance = New Appearance
        Public Property GroupByRowAppearance As Appearance = New Appearance
        Public Property GroupBySummaryValueAppearance As Appearance = New Appearance
        Public Property HeaderAppearance As Appearance = New Appearance
        Public Property RowAppearance As Appearance = New Appearance
        Public Property RowSelectorAppearance As Appearance = New Appearance
        Public Property SelectedRowAppearance As Appearance = New Appearance
        Public Property SummaryFooterAppearance As Appearance = New Appearance
        Public Property SummaryValueAppearance As Appearance = New Appearance

        Public Property AllowAddNew As AllowAddNew
        Public Property AllowColMoving As AllowColMoving
        Public Property AllowColSizing As AllowColSizing
        Public Property AllowColSwapping As AllowColSwapping
        Public Property AllowDelete As DefaultableBoolean
        Public Property AllowRowSummaries As AllowRowSummaries
        ''' <summary>False makes every cell read-only.</summary>
        Public Property AllowUpdate As DefaultableBoolean
        Public Property BorderStyleRow As UIElementBorderStyle
        Public Property CellClickAction As CellClickAction
        Public Property CellMultiLine As DefaultableBoolean
        Public Property ColumnAutoSizeMode As ColumnAutoSizeMode
        Public Property ColumnSizingArea As ColumnSizingArea
        Public Property FixedHeaderIndicator As FixedHeaderIndicator
        Public Property GroupByRowInitialExpansionState As GroupByRowInitialExpansionState
        Public Property GroupByRowSpacingAfter As Integer
        Public Property GroupByRowSpacingBefore As Integer
        Public Property HeaderClickAction As HeaderClickAction
        Public Property HeaderPlacement As HeaderPlacement
        Public Property HeaderStyle As HeaderStyle
        Public Property RowSelectorHeaderStyle As RowSelectorHeaderStyle
        Public Property RowSelectorStyle As HeaderStyle
        Public Property RowSizing As RowSizing
        Public Property RowSpacingBefore As Integer
        Public Property SelectTypeCell As SelectType
        Public Property SelectTypeCol As SelectType
        Public Property SelectTypeRow As SelectType

        ''' <summary>True shows a filter button in each header that opens the custom filter dialog.</summary>
        Public Property AllowRowFiltering As DefaultableBoolean
            Get
                Return m_AllowRowFiltering
            End Get
            Set(ByVal value As DefaultableBoolean)
                m_AllowRowFiltering = value : Changed()
            End Set
        End Property

        Public Property FilterUIType As FilterUIType
            Get
                Return m_FilterUIType
            End Get
            Set(ByVal value As FilterUIType)
                m_FilterUIType = value : Changed()
            End Set
        End Property

        Public Property RowFilterAction As RowFilterAction
            Get
                Return m_RowFilterAction
            End Get
            Set(ByVal value As RowFilterAction)
                m_RowFilterAction = value : Changed()
            End Set
        End Property

        ''' <summary>True shows a row selector column (numbered when RowSelectorNumberStyle is set).</summary>
        Public Property RowSelectors As DefaultableBoolean
            Get
                Return m_RowSelectors
            End Get
            Set(ByVal value As DefaultableBoolean)
                m_RowSelectors = value : Changed()
            End Set
        End Property

        Public Property RowSelectorNumberStyle As RowSelectorNumberStyle
            Get
                Return m_RowSelectorNumberStyle
            End Get
            Set(ByVal value As RowSelectorNumberStyle)
                m_RowSelectorNumberStyle = value : Changed()
            End Set
        End Property

        Public Property RowSelectorWidth As Integer
            Get
                Return m_RowSelectorWidth
            End Get
            Set(ByVal value As Integer)
                m_RowSelectorWidth = value : Changed()
            End Set
        End Property

        ''' <summary>Where summaries without an area of their own show (Bottom when never set).</summary>
        Public Property SummaryDisplayArea As SummaryDisplayAreas
            Get
                Return m_SummaryDisplayArea
            End Get
            Set(ByVal value As SummaryDisplayAreas)
                m_SummaryDisplayArea = value : SummaryDisplayAreaSet = True : Changed()
            End Set
        End Property

        Public Property SummaryFooterCaptionVisible As DefaultableBoolean
            Get
                Return m_SummaryFooterCaptionVisible
            End Get
            Set(ByVal value As DefaultableBoolean)
                m_SummaryFooterCaptionVisible = value : Changed()
            End Set
        End Property
    End Class

End Namespace
