' Plain stand-in for the Infragistics WinForms controls (a commercial suite that can't be had),
' written from the program's calls: the grid's layout, override settings and band.
' Settings are stored; the switches that change what the grid shows (filter action, summary
' area, row selectors, auto-fit, group-by box) redraw it.

Namespace Infragistics.Win.UltraWinGrid

    Public Class UltraGridLayout
        ''' <summary>Band 0, the only band: made from the bound table on every binding.</summary>
        Friend Band As UltraGridBand
        Private m_Override As UltraGridOverride
        Private m_AutoFitStyle As AutoFitStyle

        Friend Sub New(ByVal grid As UltraGrid)
            Me.Grid = grid
            m_Override = New UltraGridOverride(Me)
            GroupByBox = New GroupByBox(Me)
        End Sub

        ''' <summary>Tells the grid that something it shows has changed.</summary>
        Friend Sub Changed()
            If Grid IsNot Nothing AndAlso Grid.DisplayLayout Is Me Then Grid.MarkDirty()
        End Sub

        ''' <summary>A copy that shares the band's columns, rows and summaries but has its own settings (the print layout).</summary>
        Friend Function Clone() As UltraGridLayout
            Dim copy As UltraGridLayout = CType(MemberwiseClone(), UltraGridLayout)
            copy.m_Override = m_Override.Clone(copy)
            ' The copied band keeps the same Columns, Summaries, SortedColumns and ColumnFilters
            ' objects. Hiding or resizing a column, or changing a summary or filter, on the print
            ' layout therefore also changes the on-screen grid in this stub. In Infragistics, by
            ' contrast, the print layout is a separate copy whose changes affect only the
            ' printout.
            copy.Band = Band.Clone(copy)
            Return copy
        End Function

        Public ReadOnly Property Grid As UltraGrid
        Public ReadOnly Property GroupByBox As GroupByBox
        Public ReadOnly Property BandsSerializer As New BandsSerializer
        Public ReadOnly Property ValueLists As New ValueListsCollection
        Public Property Appearance As Appearance = New Appearance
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

        Public ReadOnly Property ActiveRow As UltraGridRow
            Get
                Return Grid.ActiveRow
            End Get
        End Property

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
                Return New BandsCollection(Band)
            End Get
        End Property

        Public ReadOnly Property Override As UltraGridOverride
            Get
                Return m_Override
            End Get
        End Property

        Public ReadOnly Property Rows As RowsCollection
            Get
                Return Grid.Rows
            End Get
        End Property

        Public ReadOnly Property UIElement As UIElement
            Get
                Return New UIElement(Grid, Nothing)
            End Get
        End Property

        ''' <summary>Sets every column back to the width that fits its caption and texts.</summary>
        Public Sub PerformAutoResizeColumns(ByVal sizeHiddenColumns As Boolean, ByVal autoSizeType As PerformAutoSizeType)
            ' Both arguments are ignored here: every column of the band is reset, hidden ones
            ' included. The real method sizes hidden columns only when sizeHiddenColumns is True,
            ' and it uses autoSizeType to choose which rows it measures.
            For Each c As UltraGridColumn In Band.Columns
                c.ResetWidth()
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

    ''' <summary>The layout's bands: band 0 alone.</summary>
    Public Class BandsCollection
        Private ReadOnly m_Band As UltraGridBand

        Friend Sub New(ByVal band As UltraGridBand)
            m_Band = band
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridBand
            Get
                ' This stub never has a band beyond band 0, so any other index throws. The real
                ' grid adds a band for each child relation of the bound data, where index 1 and up
                ' are valid.
                If index <> 0 Then Throw New ArgumentOutOfRangeException(NameOf(index))
                Return m_Band
            End Get
        End Property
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
        Private m_Override As New UltraGridOverride(Nothing)

        Public Sub New(ByVal key As String, ByVal parentIndex As Integer)
            Columns = New ColumnsCollection(Me)
            Summaries = New SummarySettingsCollection(Me)
            SortedColumns = New SortedColumnsCollection(Me)
            ColumnFilters = New ColumnFiltersCollection(Me)
        End Sub

        Friend Sub New(ByVal layout As UltraGridLayout)
            Me.New("", -1)
            Me.Layout = layout
        End Sub

        ''' <summary>A copy for another layout that shares the columns, summaries, sort and filters.</summary>
        Friend Function Clone(ByVal layout As UltraGridLayout) As UltraGridBand
            Dim copy As UltraGridBand = CType(MemberwiseClone(), UltraGridBand)
            copy.Layout = layout
            copy.m_Override = m_Override.Clone(Nothing)
            Return copy
        End Function

        Friend Sub Changed()
            If Layout IsNot Nothing Then Layout.Changed()
        End Sub

        Public ReadOnly Property Columns As ColumnsCollection
        Public ReadOnly Property Summaries As SummarySettingsCollection
        Public ReadOnly Property SortedColumns As SortedColumnsCollection
        Public ReadOnly Property ColumnFilters As ColumnFiltersCollection
        Public ReadOnly Property Header As New BandHeader
        ''' <summary>Caption of the grand summary footer (shown when SummaryFooterCaptionVisible).</summary>
        Public Property SummaryFooterCaption As String = ""

        ''' <summary>The band's own settings: stored and ignored (the layout's Override rules the grid).</summary>
        Public ReadOnly Property Override As UltraGridOverride
            Get
                Return m_Override
            End Get
        End Property

        ''' <summary>Adds a blank row to the bound list and makes it the active row.</summary>
        Public Function AddNew() As UltraGridRow
            Return Layout.Grid.AddNewRow(Me)
        End Function
    End Class

    ''' <summary>Grid-wide settings; of the appearances the grid draws the active row and cell, filtered-in and summary value colours.</summary>
    Public Class UltraGridOverride
        Private m_Layout As UltraGridLayout
        Private m_AllowRowFiltering, m_RowSelectors, m_SummaryFooterCaptionVisible As DefaultableBoolean
        Private m_RowFilterAction As RowFilterAction
        Private m_SummaryDisplayArea As SummaryDisplayAreas
        Private m_RowSelectorNumberStyle As RowSelectorNumberStyle
        Private m_RowSelectorWidth As Integer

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
        Public Property FilterUIType As FilterUIType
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

        ''' <summary>Where summaries without an area of their own show (Bottom while 0, never set).</summary>
        Public Property SummaryDisplayArea As SummaryDisplayAreas
            Get
                Return m_SummaryDisplayArea
            End Get
            Set(ByVal value As SummaryDisplayAreas)
                m_SummaryDisplayArea = value : Changed()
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
