' Plain stand-in for the Infragistics WinForms controls (a commercial suite that can't be had),
' written from the program's calls: the grid's enumerations, with only the members it uses.

Namespace Infragistics.Win.UltraWinGrid

    Public Enum Activation
        AllowEdit = 0
        NoEdit = 1
        Disabled = 2
    End Enum

    Public Enum AllowAddNew
        [Default] = 0
        No = 1
    End Enum

    Public Enum AllowColMoving
        [Default] = 0
        NotAllowed = 1
    End Enum

    Public Enum AllowColSizing
        [Default] = 0
        None = 1
    End Enum

    Public Enum AllowColSwapping
        [Default] = 0
        NotAllowed = 1
    End Enum

    Public Enum AllowRowSummaries
        [Default] = 0
        [False] = 1
    End Enum

    Public Enum AutoFitStyle
        None = 0
        ResizeAllColumns = 1
    End Enum

    Public Enum CellClickAction
        [Default] = 0
        CellSelect = 1
        EditAndSelectText = 2
        RowSelect = 3
    End Enum

    Public Enum ChildRow
        First = 0
    End Enum

    Public Enum ColumnAutoSizeMode
        [Default] = 0
        VisibleRows = 1
    End Enum

    Public Enum ColumnSizingArea
        [Default] = 0
        EntireColumn = 1
    End Enum

    Public Enum ColumnDisplayOrder
        [Default] = 0
        SameAsGrid = 1
    End Enum

    Public Enum ColumnStyle
        [Default] = 0
        Edit = 1
        CheckBox = 2
        DropDownList = 3
    End Enum

    Public Enum ExcludeFromColumnChooser
        [Default] = 0
        [True] = 1
    End Enum

    Public Enum FilterUIType
        [Default] = 0
        HeaderIcons = 1
        FilterRow = 2
    End Enum

    Public Enum FixedHeaderIndicator
        [Default] = 0
        None = 1
    End Enum

    ''' <summary>Group-by rows start collapsed unless Expanded is set.</summary>
    Public Enum GroupByRowInitialExpansionState
        [Default] = 0
        Expanded = 1
    End Enum

    Public Enum HeaderCheckBoxAlignment
        [Default] = 0
        Center = 1
        Right = 2
    End Enum

    Public Enum HeaderCheckBoxVisibility
        [Default] = 0
        Always = 1
    End Enum

    Public Enum HeaderClickAction
        [Default] = 0
        SortMulti = 1
    End Enum

    Public Enum HeaderPlacement
        [Default] = 0
        FixedOnTop = 1
    End Enum

    Public Enum PerformAutoSizeType
        None = 0
    End Enum

    Public Enum RowConnectorStyle
        [Default] = 0
        Solid = 1
    End Enum

    ''' <summary>Default and HideFilteredOutRows hide rows a filter leaves out; AppearancesOnly only colours the rows it keeps.</summary>
    Public Enum RowFilterAction
        [Default] = 0
        HideFilteredOutRows = 1
        AppearancesOnly = 2
    End Enum

    Public Enum RowSelectorHeaderStyle
        [Default] = 0
        SeparateElement = 1
    End Enum

    Public Enum RowSelectorNumberStyle
        None = 0
        RowIndex = 1
        ListIndex = 2
    End Enum

    Public Enum RowSizing
        [Default] = 0
        AutoFree = 1
    End Enum

    Public Enum ScrollBounds
        [Default] = 0
        ScrollToFill = 1
    End Enum

    Public Enum ScrollStyle
        [Default] = 0
        Immediate = 1
    End Enum

    Public Enum SelectType
        [Default] = 0
        None = 1
        Extended = 2
    End Enum

    Public Enum SiblingRow
        [Next] = 0
        Previous = 1
    End Enum

    ''' <summary>Where summaries show; the program combines them with Or.</summary>
    <Flags> Public Enum SummaryDisplayAreas
        Bottom = 1
        BottomFixed = 2
        GroupByRowsFooter = 4
    End Enum

    Public Enum SummaryPosition
        UseSummaryPositionColumn = 0
    End Enum

    Public Enum SummaryType
        Sum = 0
        Average = 1
        Count = 2
    End Enum

    Public Enum TabNavigation
        NextCell = 0
        NextControl = 1
    End Enum

    ''' <summary>
    ''' Actions for PerformAction. The program also passes CType(24, UltraGridAction) right after it
    ''' made a found cell active; the grid answers that (and any other number) by bringing the active
    ''' cell into view.
    ''' </summary>
    Public Enum UltraGridAction
        AboveRow = 1
        BelowRow = 2
        EnterEditMode = 3
        ExitEditMode = 4
        FirstCellInRow = 5
    End Enum

    Public Enum ViewStyleBand
        [Default] = 0
        OutlookGroupBy = 1
    End Enum

End Namespace
