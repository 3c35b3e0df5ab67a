' Plain stand-in for the Infragistics WinForms controls (a commercial suite that can't be had),
' written from the program's calls: the grid control. It binds a DataTable, DataView or DataSet
' (first table), builds band 0 from it on every DataSource assignment, raises InitializeLayout
' and InitializeRow, and draws the rows with plain WinForms: headers, sorted and grouped rows,
' filtered rows, summaries, row selectors, check boxes and a text or list editor for a cell.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinGrid

    Friend Enum GridLineKind
        Data
        GroupBy
        Summary
        SummaryCaption
    End Enum

    ''' <summary>One line of the grid as shown: a row, a group-by row, a summary line or a summary caption.</summary>
    Friend Class GridLine
        Friend Kind As GridLineKind
        Friend Row As UltraGridRow
        Friend Caption As String
        ''' <summary>1-based place of a data row among the rows shown with it.</summary>
        Friend Number As Integer
        Friend Rows As List(Of UltraGridRow)
        Friend Summaries As Dictionary(Of UltraGridColumn, SummarySettings)
        Private m_Texts As Dictionary(Of UltraGridColumn, String)
        Private m_Version As Integer = -1

        Friend Function SummaryText(ByVal column As UltraGridColumn, ByVal version As Integer) As String
            If m_Version <> version Then m_Texts = New Dictionary(Of UltraGridColumn, String) : m_Version = version
            Dim s As SummarySettings = Nothing
            If Not Summaries.TryGetValue(column, s) Then Return ""
            Dim t As String = Nothing
            If Not m_Texts.TryGetValue(column, t) Then
                t = s.FormatValue(s.Compute(Rows))
                m_Texts(column) = t
            End If
            Return t
        End Function
    End Class

    Public Class UltraGrid
        Inherits Control
        Implements ISupportInitialize

        Public Event InitializeLayout(ByVal sender As Object, ByVal e As InitializeLayoutEventArgs)
        Public Event InitializeRow(ByVal sender As Object, ByVal e As InitializeRowEventArgs)
        Public Event BeforeCellActivate(ByVal sender As Object, ByVal e As CancelableCellEventArgs)
        Public Event BeforeExitEditMode(ByVal sender As Object, ByVal e As BeforeExitEditModeEventArgs)
        Public Event ClickCell(ByVal sender As Object, ByVal e As ClickCellEventArgs)
        Public Event AfterRowFilterChanged(ByVal sender As Object, ByVal e As AfterRowFilterChangedEventArgs)
        Public Event BeforeColumnChooserDisplayed(ByVal sender As Object, ByVal e As BeforeColumnChooserDisplayedEventArgs)

        Private Enum HitKind
            None
            Header
            HeaderCheck
            HeaderFilter
            HeaderSizer
            Selector
            Line
        End Enum

        Private ReadOnly m_Layout As UltraGridLayout
        Private m_DataSource As Object
        Private m_View As DataView
        ''' <summary>Every bound row in list order.</summary>
        Friend ReadOnly DataRows As New List(Of UltraGridRow)
        Friend ReadOnly Calc As FormulaCalc
        Private m_Rows As RowsCollection
        Private m_Dirty As Boolean = True
        Private m_Version As Integer
        Private m_Lines As New List(Of GridLine)
        Private m_FixedLines As New List(Of GridLine)
        Private ReadOnly m_Expanded As New Dictionary(Of String, Boolean)
        Private m_ActiveRow As UltraGridRow
        Private m_ActiveCell As UltraGridCell
        Private m_EditCell As UltraGridCell
        Private m_EditOriginal As String
        Private m_Editor As Control
        Private ReadOnly m_TextEditor As CellTextBox
        Private ReadOnly m_ListEditor As CellComboBox
        Private ReadOnly m_VScroll As New VScrollBar
        Private ReadOnly m_HScroll As New HScrollBar
        Private m_TopLine, m_LeftPx As Integer
        Private m_Measuring As Boolean
        Private m_DownCell As UltraGridCell
        Private m_Sizing As UltraGridColumn
        Private m_SizingX, m_SizingWidth As Integer
        ' Measures of the last layout pass.
        Private m_RowH, m_HeadH, m_BoxH, m_SelW, m_BodyH, m_Capacity, m_FixedTop As Integer
        Private m_Cols As New List(Of UltraGridColumn)
        Private m_ColX As New List(Of Integer)
        Private m_ColW As New List(Of Integer)
        Private m_HeaderFont As Font

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or
                     ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
            BackColor = SystemColors.Window
            TabStop = True
            m_Layout = New UltraGridLayout(Me)
            Calc = New FormulaCalc(Me)
            m_TextEditor = New CellTextBox With {.Owner = Me, .Visible = False, .BorderStyle = Windows.Forms.BorderStyle.None}
            m_ListEditor = New CellComboBox With {.Owner = Me, .Visible = False, .DropDownStyle = ComboBoxStyle.DropDownList}
            m_VScroll.Visible = False
            m_HScroll.Visible = False
            AddHandler m_VScroll.ValueChanged, AddressOf ScrollChanged
            AddHandler m_HScroll.ValueChanged, AddressOf ScrollChanged
            Controls.Add(m_VScroll)
            Controls.Add(m_HScroll)
            Controls.Add(m_TextEditor)
            Controls.Add(m_ListEditor)
            Bind()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Public ReadOnly Property DisplayLayout As UltraGridLayout
            Get
                Return m_Layout
            End Get
        End Property

        ''' <summary>Lets the grid work out its columns' Formula values.</summary>
        Public Property CalcManager As UltraWinCalcManager.UltraCalcManager

        ''' <summary>A DataTable, DataView or DataSet (its first table); Nothing empties the grid.</summary>
        Public Property DataSource As Object
            Get
                Return m_DataSource
            End Get
            Set(ByVal value As Object)
                m_DataSource = value
                Bind()
            End Set
        End Property

        ''' <summary>Binds the DataSource again (after rows were added to it).</summary>
        Public Sub DataBind()
            Bind()
        End Sub

        ''' <summary>The top-level rows after sorting and grouping (group-by rows when grouped).</summary>
        Public ReadOnly Property Rows As RowsCollection
            Get
                EnsureRows()
                Return m_Rows
            End Get
        End Property

#Region "Binding and rows"

        Private Sub Bind()
            ExitEdit(False)
            m_ActiveRow = Nothing
            m_ActiveCell = Nothing
            m_TopLine = 0
            m_LeftPx = 0
            m_Expanded.Clear()
            DataRows.Clear()
            Dim band As New UltraGridBand(m_Layout)
            m_Layout.Band = band
            m_View = Nothing
            If TypeOf m_DataSource Is DataView Then
                m_View = CType(m_DataSource, DataView)
            ElseIf TypeOf m_DataSource Is DataTable Then
                m_View = CType(m_DataSource, DataTable).DefaultView
            ElseIf TypeOf m_DataSource Is DataSet AndAlso CType(m_DataSource, DataSet).Tables.Count > 0 Then
                m_View = CType(m_DataSource, DataSet).Tables(0).DefaultView
            End If
            If m_View IsNot Nothing Then
                For Each dc As DataColumn In m_View.Table.Columns
                    band.Columns.AddColumn(dc.ColumnName, dc)
                Next
                For i As Integer = 0 To m_View.Count - 1
                    DataRows.Add(New UltraGridRow(Me, band, m_View(i).Row, i))
                Next
            End If
            MarkDirty()
            If m_View Is Nothing Then Return
            RaiseEvent InitializeLayout(Me, New InitializeLayoutEventArgs(m_Layout))
            For Each r As UltraGridRow In DataRows.ToArray()
                RaiseEvent InitializeRow(Me, New InitializeRowEventArgs(r))
            Next
            MarkDirty()
        End Sub

        Friend Function AddNewRow(ByVal band As UltraGridBand) As UltraGridRow
            If m_View Is Nothing Then Return Nothing
            Dim drv As DataRowView = m_View.AddNew()
            drv.EndEdit()
            Dim r As New UltraGridRow(Me, band, drv.Row, DataRows.Count)
            DataRows.Add(r)
            MarkDirty()
            RaiseEvent InitializeRow(Me, New InitializeRowEventArgs(r))
            ActiveRow = r
            Return r
        End Function

        ''' <summary>Something that changes which rows show or how: rows are sorted, grouped and filtered again.</summary>
        Friend Sub MarkDirty()
            m_Dirty = True
            ValuesChanged()
        End Sub

        ''' <summary>A cell value changed: formulas and summaries are worked out again.</summary>
        Friend Sub ValuesChanged()
            m_Version += 1
            Calc.Clear()
            Invalidate()
        End Sub

        Friend Sub EnsureRows()
            If Not m_Dirty Then Return
            m_Dirty = False
            Dim band As UltraGridBand = m_Layout.Band
            For Each r As UltraGridRow In DataRows
                r.FilteredOut = Not band.ColumnFilters.RowPasses(r)
            Next
            Dim keys As New List(Of SortedColumnsCollection.SortedColumn)(band.SortedColumns.List)
            Dim sorted As List(Of UltraGridRow) = DataRows
            If keys.Count > 0 Then sorted = DataRows.OrderBy(Function(r) r, New RowComparer(keys)).ToList()
            Dim groupCols As List(Of UltraGridColumn) = keys.Where(Function(k) k.GroupBy).Select(Function(k) k.Column).ToList()
            Dim top As List(Of UltraGridRow) = If(groupCols.Count > 0, MakeGroups(band, sorted, groupCols, 0, ""), New List(Of UltraGridRow)(sorted))
            m_Rows = New RowsCollection(band, top)
            If m_ActiveRow IsNot Nothing AndAlso m_ActiveRow.IsGroupByRow Then m_ActiveRow = Nothing
            m_Lines = GetLines(m_Layout, False)
            m_FixedLines = New List(Of GridLine)
            AddSummaryLines(m_FixedLines, m_Layout, ShownDataRows(), SummaryDisplayAreas.BottomFixed, Nothing)
        End Sub

        Private Function MakeGroups(ByVal band As UltraGridBand, ByVal rows As List(Of UltraGridRow), ByVal cols As List(Of UltraGridColumn), ByVal level As Integer, ByVal path As String) As List(Of UltraGridRow)
            Dim result As New List(Of UltraGridRow)
            Dim col As UltraGridColumn = cols(level)
            Dim group As UltraGridGroupByRow = Nothing
            For Each r As UltraGridRow In rows
                Dim v As Object = r.GetValue(col)
                If group Is Nothing OrElse CompareValues(group.Value, v) <> 0 Then
                    group = New UltraGridGroupByRow(Me, band) With {.Column = col, .Value = v, .ValueText = r.GetText(col, Nothing), .Level = level}
                    result.Add(group)
                End If
                group.DataRows.Add(r)
            Next
            For Each g As UltraGridGroupByRow In result
                Dim key As String = path & "|" & g.ValueText
                g.ExpandKey = key
                If Not m_Expanded.TryGetValue(key, g.Expanded) Then
                    g.Expanded = (m_Layout.Override.GroupByRowInitialExpansionState = GroupByRowInitialExpansionState.Expanded)
                End If
                Dim children As List(Of UltraGridRow) = If(level + 1 < cols.Count, MakeGroups(band, g.DataRows, cols, level + 1, key), New List(Of UltraGridRow)(g.DataRows))
                g.ChildRows = New RowsCollection(band, children)
            Next
            Return result
        End Function

        Private Class RowComparer
            Implements IComparer(Of UltraGridRow)
            Private ReadOnly m_Keys As List(Of SortedColumnsCollection.SortedColumn)

            Friend Sub New(ByVal keys As List(Of SortedColumnsCollection.SortedColumn))
                m_Keys = keys
            End Sub

            Public Function Compare(ByVal a As UltraGridRow, ByVal b As UltraGridRow) As Integer Implements IComparer(Of UltraGridRow).Compare
                For Each k As SortedColumnsCollection.SortedColumn In m_Keys
                    Dim c As Integer = CompareValues(a.GetValue(k.Column), b.GetValue(k.Column))
                    If c <> 0 Then Return If(k.Descending, -c, c)
                Next
                Return 0
            End Function
        End Class

        Friend Shared Function CompareValues(ByVal a As Object, ByVal b As Object) As Integer
            Dim aNull As Boolean = a Is Nothing OrElse IsDBNull(a), bNull As Boolean = b Is Nothing OrElse IsDBNull(b)
            If aNull OrElse bNull Then Return If(aNull, If(bNull, 0, -1), 1)
            If TypeOf a Is String OrElse TypeOf b Is String Then Return String.Compare(a.ToString(), b.ToString(), StringComparison.CurrentCultureIgnoreCase)
            If TypeOf a Is IComparable AndAlso a.GetType() Is b.GetType() Then Return CType(a, IComparable).CompareTo(b)
            Try
                Return Convert.ToDecimal(a).CompareTo(Convert.ToDecimal(b))
            Catch ex As Exception
                Return String.Compare(a.ToString(), b.ToString(), StringComparison.CurrentCultureIgnoreCase)
            End Try
        End Function

        ''' <summary>False for a row a filter leaves out (unless the filter only colours rows) and for a group with no such rows.</summary>
        Friend Function IsShown(ByVal row As UltraGridRow) As Boolean
            If row.IsGroupByRow Then
                For Each r As UltraGridRow In CType(row, UltraGridGroupByRow).DataRows
                    If IsShown(r) Then Return True
                Next
                Return False
            End If
            ' Every RowFilterAction but AppearancesOnly hides the row here, DisableFilteredOutRows
            ' included, whereas in Infragistics that action keeps the row shown but disabled.
            Return Not (row.FilteredOut AndAlso m_Layout.Override.RowFilterAction <> RowFilterAction.AppearancesOnly)
        End Function

        Private Function ShownDataRows() As List(Of UltraGridRow)
            Return DataRows.Where(Function(r) IsShown(r)).ToList()
        End Function

        ''' <summary>
        ''' The child argument is ignored, so ChildRow.Last also gives the first shown top-level
        ''' row, unlike Infragistics, which gives the last one.
        ''' </summary>
        Public Function GetRow(ByVal child As ChildRow) As UltraGridRow
            EnsureRows()
            Return m_Rows.FirstOrDefault(Function(r) IsShown(r))
        End Function

#End Region

#Region "What the grid shows (also read by the exporters and printing)"

        ''' <summary>The columns shown, in their order.</summary>
        Friend Function VisibleColumns(ByVal layout As UltraGridLayout) As List(Of UltraGridColumn)
            Return layout.Band.Columns.Order.Where(Function(c) Not c.Hidden).ToList()
        End Function

        ''' <summary>
        ''' The lines as shown with the given layout's summary settings: data rows, group-by rows
        ''' (Caption), their footers and the bottom summaries; withFixed adds the fixed bottom ones.
        ''' </summary>
        Friend Function GetLines(ByVal layout As UltraGridLayout, ByVal withFixed As Boolean) As List(Of GridLine)
            EnsureRows()
            Dim lines As New List(Of GridLine)
            AddRowLines(lines, layout, m_Rows)
            Dim shown As List(Of UltraGridRow) = ShownDataRows()
            AddSummaryLines(lines, layout, shown, SummaryDisplayAreas.Bottom, Nothing)
            If withFixed Then AddSummaryLines(lines, layout, shown, SummaryDisplayAreas.BottomFixed, Nothing)
            Return lines
        End Function

        ''' <summary>The texts of a line under the given columns (cell texts or summary texts; empty for other lines).</summary>
        Friend Function CellTexts(ByVal line As GridLine, ByVal cols As List(Of UltraGridColumn)) As String()
            Dim texts(cols.Count - 1) As String
            For i As Integer = 0 To cols.Count - 1
                Select Case line.Kind
                    Case GridLineKind.Data : texts(i) = line.Row.CellOf(cols(i)).Text
                    Case GridLineKind.Summary : texts(i) = line.SummaryText(cols(i), m_Version)
                    Case Else : texts(i) = ""
                End Select
            Next
            Return texts
        End Function

        Private Sub AddRowLines(ByVal lines As List(Of GridLine), ByVal layout As UltraGridLayout, ByVal rows As RowsCollection)
            Dim number As Integer = 0
            For Each r As UltraGridRow In rows
                If Not IsShown(r) Then Continue For
                If r.IsGroupByRow Then
                    Dim g As UltraGridGroupByRow = CType(r, UltraGridGroupByRow)
                    lines.Add(New GridLine With {.Kind = GridLineKind.GroupBy, .Row = g, .Caption = g.Description()})
                    If g.Expanded Then
                        AddRowLines(lines, layout, g.ChildRows)
                        AddSummaryLines(lines, layout, g.DataRows.Where(Function(x) IsShown(x)).ToList(), SummaryDisplayAreas.GroupByRowsFooter, g)
                    End If
                Else
                    number += 1
                    lines.Add(New GridLine With {.Kind = GridLineKind.Data, .Row = r, .Number = number})
                End If
            Next
        End Sub

        ''' <summary>Summary lines for one area; a summary in both Bottom and BottomFixed shows in the fixed one.</summary>
        Private Sub AddSummaryLines(ByVal lines As List(Of GridLine), ByVal layout As UltraGridLayout, ByVal rows As List(Of UltraGridRow), ByVal area As SummaryDisplayAreas, ByVal group As UltraGridGroupByRow)
            Dim band As UltraGridBand = layout.Band
            Dim stacks As New Dictionary(Of UltraGridColumn, List(Of SummarySettings))
            Dim depth As Integer = 0
            For Each s As SummarySettings In band.Summaries
                Dim a As SummaryDisplayAreas = s.AreaIn(layout)
                If (a And area) = 0 Then Continue For
                If area = SummaryDisplayAreas.Bottom AndAlso (a And SummaryDisplayAreas.BottomFixed) <> 0 Then Continue For
                If Not band.Columns.Contains(s.SourceColumn) Then Continue For
                If Not stacks.ContainsKey(s.SourceColumn) Then stacks(s.SourceColumn) = New List(Of SummarySettings)
                stacks(s.SourceColumn).Add(s)
                depth = Math.Max(depth, stacks(s.SourceColumn).Count)
            Next
            If depth = 0 Then Return
            If layout.Override.SummaryFooterCaptionVisible = DefaultableBoolean.True Then
                Dim caption As String
                If group IsNot Nothing Then
                    caption = "Summaries for " & group.Column.Header.Caption & ": " & group.ValueText
                Else
                    caption = If(band.SummaryFooterCaption <> "", band.SummaryFooterCaption, "Grand Summaries")
                End If
                lines.Add(New GridLine With {.Kind = GridLineKind.SummaryCaption, .Caption = caption})
            End If
            For k As Integer = 0 To depth - 1
                Dim line As New GridLine With {.Kind = GridLineKind.Summary, .Rows = rows, .Summaries = New Dictionary(Of UltraGridColumn, SummarySettings)}
                For Each pair As KeyValuePair(Of UltraGridColumn, List(Of SummarySettings)) In stacks
                    If k < pair.Value.Count Then line.Summaries(pair.Key) = pair.Value(k)
                Next
                lines.Add(line)
            Next
        End Sub

#End Region

#Region "Active row, active cell, editing and actions"

        Public Property ActiveRow As UltraGridRow
            Get
                Return m_ActiveRow
            End Get
            Set(ByVal value As UltraGridRow)
                If value Is m_ActiveRow Then Return
                ExitEdit(True)
                m_ActiveRow = value
                If m_ActiveCell IsNot Nothing AndAlso m_ActiveCell.Row IsNot value Then m_ActiveCell = Nothing
                EnsureVisible(value, Nothing)
                Invalidate()
            End Set
        End Property

        ''' <summary>Setting it ends any edit, raises BeforeCellActivate (which may cancel) and makes its row active.</summary>
        Public Property ActiveCell As UltraGridCell
            Get
                Return m_ActiveCell
            End Get
            Set(ByVal value As UltraGridCell)
                If value Is m_ActiveCell Then Return
                ExitEdit(True)
                If value IsNot Nothing Then
                    Dim e As New CancelableCellEventArgs(value)
                    RaiseEvent BeforeCellActivate(Me, e)
                    If e.Cancel Then Return
                End If
                m_ActiveCell = value
                If value IsNot Nothing Then
                    m_ActiveRow = value.Row
                    EnsureVisible(value.Row, value.Column)
                End If
                Invalidate()
            End Set
        End Property

        Public Function PerformAction(ByVal action As UltraGridAction, Optional ByVal shift As Boolean = False, Optional ByVal control As Boolean = False) As Boolean
            EnsureRows()
            Select Case action
                Case UltraGridAction.EnterEditMode
                    Return BeginEdit(Nothing)
                Case UltraGridAction.ExitEditMode
                    If m_EditCell Is Nothing Then Return False
                    ExitEdit(True)
                    Return True
                Case UltraGridAction.AboveRow
                    Return MoveRow(-1)
                Case UltraGridAction.BelowRow
                    Return MoveRow(1)
                Case UltraGridAction.FirstCellInRow
                    If m_ActiveRow Is Nothing OrElse m_ActiveRow.IsGroupByRow Then Return False
                    For Each c As UltraGridColumn In VisibleColumns(m_Layout)
                        If c.CellActivation <> Activation.Disabled Then
                            ActiveCell = m_ActiveRow.CellOf(c)
                            Return m_ActiveCell IsNot Nothing AndAlso m_ActiveCell.Column Is c
                        End If
                    Next
                    Return False
                ' Any other action only scrolls the active row and cell into view and returns True
                ' here, whereas Infragistics carries out the action, such as moving to the next
                ' cell.
                Case Else
                    If m_ActiveRow Is Nothing Then Return False
                    EnsureVisible(m_ActiveRow, If(m_ActiveCell Is Nothing, Nothing, m_ActiveCell.Column))
                    Return True
            End Select
        End Function

        ''' <summary>Moves the active row to the next or previous line that is a row; the active column stays.</summary>
        Private Function MoveRow(ByVal delta As Integer) As Boolean
            ExitEdit(True)
            Dim stops As List(Of UltraGridRow) = m_Lines.Where(Function(l) l.Kind = GridLineKind.Data OrElse l.Kind = GridLineKind.GroupBy).Select(Function(l) l.Row).ToList()
            If stops.Count = 0 Then Return False
            Dim i As Integer = If(m_ActiveRow Is Nothing, -1, stops.IndexOf(m_ActiveRow))
            Dim target As UltraGridRow
            If i < 0 Then
                target = If(delta > 0, stops(0), stops(stops.Count - 1))
            ElseIf i + delta < 0 OrElse i + delta >= stops.Count Then
                Return False
            Else
                target = stops(i + delta)
            End If
            Dim col As UltraGridColumn = If(m_ActiveCell Is Nothing, Nothing, m_ActiveCell.Column)
            ActiveRow = target
            If col IsNot Nothing AndAlso Not target.IsGroupByRow Then ActiveCell = target.CellOf(col)
            Return True
        End Function

        Private Sub MoveCell(ByVal delta As Integer)
            If m_ActiveRow Is Nothing OrElse m_ActiveRow.IsGroupByRow Then Return
            Dim cols As List(Of UltraGridColumn) = VisibleColumns(m_Layout).Where(Function(c) c.CellActivation <> Activation.Disabled).ToList()
            If cols.Count = 0 Then Return
            Dim i As Integer = If(m_ActiveCell Is Nothing, -1, cols.IndexOf(m_ActiveCell.Column))
            i = Math.Max(0, Math.Min(cols.Count - 1, If(i < 0, 0, i + delta)))
            ActiveCell = m_ActiveRow.CellOf(cols(i))
        End Sub

        Private Function CanEdit(ByVal cell As UltraGridCell) As Boolean
            If cell Is Nothing OrElse cell.Row.IsGroupByRow Then Return False
            If cell.Column.CellActivation <> Activation.AllowEdit Then Return False
            If m_Layout.Override.AllowUpdate = DefaultableBoolean.False Then Return False
            If cell.Column.Formula <> "" AndAlso CalcManager IsNot Nothing Then Return False
            Return cell.Column.DataColumn Is Nothing OrElse Not cell.Column.DataColumn.ReadOnly
        End Function

        ''' <summary>Puts the active cell into edit mode: a text box, a list for a value-list cell, or a check box toggled by click or Space.</summary>
        Private Function BeginEdit(ByVal typed As String) As Boolean
            If m_EditCell IsNot Nothing Then Return True
            Dim cell As UltraGridCell = m_ActiveCell
            If Not CanEdit(cell) Then Return False
            m_EditCell = cell
            EnsureVisible(cell.Row, cell.Column)
            If cell.Column.IsCheckBox Then
                m_Editor = Nothing
                Invalidate()
                Return True
            End If
            Dim v As Object = cell.Value
            If cell.ValueList IsNot Nothing AndAlso cell.ValueList.ValueListItems.Items.Count > 0 Then
                m_ListEditor.Items.Clear()
                For Each item As ValueListItem In cell.ValueList.ValueListItems.Items
                    m_ListEditor.Items.Add(item)
                Next
                m_ListEditor.SelectedIndex = -1
                Dim shown As String = cell.Text
                For i As Integer = 0 To m_ListEditor.Items.Count - 1
                    If CType(m_ListEditor.Items(i), ValueListItem).DisplayText = shown Then m_ListEditor.SelectedIndex = i
                Next
                m_EditOriginal = shown
                m_Editor = m_ListEditor
            Else
                m_EditOriginal = If(v Is Nothing OrElse IsDBNull(v), "", v.ToString())
                m_TextEditor.MaxLength = If(cell.Column.MaxLength > 0, cell.Column.MaxLength, 32767)
                m_TextEditor.Text = If(typed, m_EditOriginal)
                m_Editor = m_TextEditor
            End If
            m_Editor.Font = Font
            PlaceEditor()
            m_Editor.Visible = True
            m_Editor.Focus()
            If m_Editor Is m_TextEditor Then
                If typed IsNot Nothing Then m_TextEditor.SelectionStart = m_TextEditor.TextLength Else m_TextEditor.SelectAll()
            End If
            Return True
        End Function

        ''' <summary>Ends edit mode: the edited text is written to the cell, then BeforeExitEditMode is raised.</summary>
        Private Sub ExitEdit(ByVal commit As Boolean)
            If m_EditCell Is Nothing Then Return
            Dim cell As UltraGridCell = m_EditCell
            If commit AndAlso m_Editor IsNot Nothing Then
                Try
                    If m_Editor Is m_ListEditor Then
                        If m_ListEditor.SelectedIndex >= 0 AndAlso m_ListEditor.Text <> m_EditOriginal Then
                            cell.Value = CType(m_ListEditor.SelectedItem, ValueListItem).DataValue
                        End If
                    ElseIf m_TextEditor.Text <> m_EditOriginal Then
                        cell.Value = m_TextEditor.Text
                    End If
                Catch ex As Exception
                    MessageBox.Show("Unable to update the data value: " & ex.Message, "Data Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Try
            End If
            ' A Cancel set by a handler is never read, so edit mode always ends after the value
            ' was already written, unlike Infragistics, where cancelling BeforeExitEditMode keeps
            ' the cell in edit mode.
            If commit Then RaiseEvent BeforeExitEditMode(Me, New BeforeExitEditModeEventArgs)
            m_EditCell = Nothing
            If m_Editor IsNot Nothing Then
                Dim hadFocus As Boolean = m_Editor.ContainsFocus
                m_Editor.Visible = False
                m_Editor = Nothing
                If hadFocus Then Focus()
            End If
            Invalidate()
        End Sub

        Private Sub ToggleCheck(ByVal cell As UltraGridCell)
            cell.Value = Not IsChecked(cell.Value)
        End Sub

        Private Shared Function IsChecked(ByVal v As Object) As Boolean
            If v Is Nothing OrElse IsDBNull(v) Then Return False
            Try
                Return CBool(v)
            Catch ex As Exception
                Return False
            End Try
        End Function

        Private Sub PlaceEditor()
            If m_Editor Is Nothing OrElse m_EditCell Is Nothing Then Return
            Measure()
            Dim r As Rectangle = CellBounds(m_EditCell.Row, m_EditCell.Column)
            If r.IsEmpty Then
                m_Editor.Bounds = New Rectangle(-1000, -1000, 10, 10)
            ElseIf m_Editor Is m_TextEditor Then
                m_Editor.Bounds = New Rectangle(r.X + 2, r.Y + 3, r.Width - 4, r.Height - 5)
            Else
                m_Editor.Bounds = New Rectangle(r.X, r.Y, r.Width, r.Height)
            End If
        End Sub

        ''' <summary>Text box editor: Escape cancels the edit; Enter, Tab and the up/down arrows go to the grid's KeyDown.</summary>
        Private Class CellTextBox
            Inherits TextBox
            Friend Owner As UltraGrid

            Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
                Select Case keyData And Keys.KeyCode
                    Case Keys.Enter, Keys.Up, Keys.Down, Keys.Tab, Keys.Escape
                        Return True
                End Select
                Return MyBase.IsInputKey(keyData)
            End Function

            Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
                If Owner.EditorKey(e) Then Return
                MyBase.OnKeyDown(e)
            End Sub
        End Class

        ''' <summary>List editor for value-list cells: Escape cancels the edit; Enter and Tab go to the grid's KeyDown, and the arrows too while it is closed.</summary>
        Private Class CellComboBox
            Inherits ComboBox
            Friend Owner As UltraGrid

            Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
                Select Case keyData And Keys.KeyCode
                    Case Keys.Enter, Keys.Tab, Keys.Escape
                        Return True
                End Select
                Return MyBase.IsInputKey(keyData)
            End Function

            Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
                If (e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down) AndAlso (DroppedDown OrElse e.Alt) Then
                    MyBase.OnKeyDown(e)
                ElseIf Not Owner.EditorKey(e) Then
                    MyBase.OnKeyDown(e)
                End If
            End Sub
        End Class

        ''' <summary>Keys an editor hands to the grid; True when the grid took them.</summary>
        Private Function EditorKey(ByVal e As KeyEventArgs) As Boolean
            Select Case e.KeyCode
                Case Keys.Escape
                    ExitEdit(False)
                    e.Handled = True
                    Return True
                Case Keys.Enter, Keys.Tab, Keys.Up, Keys.Down
                    OnKeyDown(e)
                    e.Handled = True
                    Return True
            End Select
            Return False
        End Function

#End Region

#Region "Keyboard and mouse"

        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.Enter, Keys.Home, Keys.End, Keys.PageUp, Keys.PageDown, Keys.Space, Keys.Delete
                    Return True
                Case Keys.Tab
                    Return m_Layout.TabNavigation <> TabNavigation.NextControl
            End Select
            Return MyBase.IsInputKey(keyData)
        End Function

        ''' <summary>Raises KeyDown first; keys the handlers leave unhandled move the active row or cell.</summary>
        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.Handled Then Return
            EnsureRows()
            e.Handled = True
            Select Case e.KeyCode
                Case Keys.Up : MoveRow(-1)
                Case Keys.Down : MoveRow(1)
                Case Keys.PageUp : MoveRow(-Math.Min(Math.Max(1, m_Capacity - 1), Math.Max(1, m_Lines.FindIndex(Function(l) l.Row Is m_ActiveRow))))
                Case Keys.PageDown : MoveRow(Math.Max(1, m_Capacity - 1))
                Case Keys.Left : ExitEdit(True) : MoveCell(-1)
                Case Keys.Right : ExitEdit(True) : MoveCell(1)
                Case Keys.Tab : ExitEdit(True) : MoveCell(If(e.Shift, -1, 1))
                Case Keys.Home : ExitEdit(True) : ActiveRow = GetRow(ChildRow.First)
                Case Keys.F2 : BeginEdit(Nothing)
                Case Keys.Enter : ExitEdit(True)
                Case Keys.Space
                    If m_ActiveCell IsNot Nothing AndAlso m_ActiveCell.Column.IsCheckBox AndAlso CanEdit(m_ActiveCell) Then
                        BeginEdit(Nothing)
                        ToggleCheck(m_ActiveCell)
                    Else
                        e.Handled = False
                    End If
                Case Else : e.Handled = False
            End Select
        End Sub

        ''' <summary>Typing into an editable cell starts editing it.</summary>
        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            MyBase.OnKeyPress(e)
            If e.Handled OrElse m_EditCell IsNot Nothing OrElse Char.IsControl(e.KeyChar) OrElse e.KeyChar = " "c Then Return
            If m_ActiveCell IsNot Nothing AndAlso Not m_ActiveCell.Column.IsCheckBox AndAlso m_ActiveCell.ValueList Is Nothing Then
                If BeginEdit(e.KeyChar.ToString()) Then e.Handled = True
            End If
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            If m_ActiveRow Is Nothing Then ActiveRow = GetRow(ChildRow.First)
            Invalidate()
        End Sub

        ''' <summary>Focus leaving the grid (and its editor) ends edit mode, keeping the edited value.</summary>
        Protected Overrides Sub OnLeave(ByVal e As EventArgs)
            ExitEdit(True)
            MyBase.OnLeave(e)
        End Sub

        Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
            MyBase.OnLostFocus(e)
            Invalidate()
        End Sub

        ''' <summary>A left click makes the row (and the cell, unless it is Disabled) active before MouseDown is raised.</summary>
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            If Not ContainsFocus Then Focus()
            m_DownCell = Nothing
            If e.Button = MouseButtons.Left Then
                Dim col As UltraGridColumn = Nothing, li As Integer
                Select Case HitTest(e.Location, col, li)
                    Case HitKind.HeaderSizer
                        m_Sizing = col : m_SizingX = e.X : m_SizingWidth = col.Width
                    Case HitKind.HeaderCheck
                        ToggleColumn(col)
                    Case HitKind.HeaderFilter
                        ExitEdit(True)
                        Dim dialog As New CustomRowFiltersDialog(Me)
                        dialog.ShowDialog(Rows.ColumnFilters(col), Rows)
                        dialog.Dispose()
                    Case HitKind.Header
                        ' Only SortMulti sorts on a header click here; with SortSingle a click
                        ' does nothing, whereas in Infragistics it sorts by the clicked column.
                        If m_Layout.Override.HeaderClickAction = HeaderClickAction.SortMulti Then SortByHeader(col, ModifierKeys = Keys.Control)
                    Case HitKind.Selector
                        ActiveRow = m_Lines(li).Row
                    Case HitKind.Line
                        ClickLine(m_Lines(li), col, e)
                End Select
            End If
            MyBase.OnMouseDown(e)
        End Sub

        Private Sub ClickLine(ByVal line As GridLine, ByVal col As UltraGridColumn, ByVal e As MouseEventArgs)
            If line.Kind = GridLineKind.GroupBy Then
                ActiveRow = line.Row
                If e.X <= 1 + m_SelW + CType(line.Row, UltraGridGroupByRow).Level * 16 + 16 Then ToggleGroup(CType(line.Row, UltraGridGroupByRow))
            ElseIf line.Kind = GridLineKind.Data AndAlso col IsNot Nothing Then
                Dim cell As UltraGridCell = line.Row.CellOf(col)
                If cell Is m_EditCell Then Return
                ActiveRow = line.Row
                If col.CellActivation <> Activation.Disabled AndAlso m_Layout.Override.CellClickAction <> CellClickAction.RowSelect Then
                    ActiveCell = cell
                    If m_ActiveCell Is cell AndAlso CanEdit(cell) Then
                        If col.IsCheckBox Then
                            BeginEdit(Nothing)
                            ToggleCheck(cell)
                        ElseIf m_Layout.Override.CellClickAction <> CellClickAction.CellSelect Then
                            BeginEdit(Nothing)
                        End If
                    End If
                End If
                m_DownCell = cell
            End If
        End Sub

        ''' <summary>The [+]/[-] box or a double click opens or closes a group.</summary>
        Private Sub ToggleGroup(ByVal g As UltraGridGroupByRow)
            g.Expanded = Not g.Expanded
            m_Expanded(g.ExpandKey) = g.Expanded
            MarkDirty()
        End Sub

        Protected Overrides Sub OnMouseDoubleClick(ByVal e As MouseEventArgs)
            Dim col As UltraGridColumn = Nothing, li As Integer
            If e.Button = MouseButtons.Left AndAlso HitTest(e.Location, col, li) = HitKind.Line AndAlso m_Lines(li).Kind = GridLineKind.GroupBy Then
                ToggleGroup(CType(m_Lines(li).Row, UltraGridGroupByRow))
            End If
            MyBase.OnMouseDoubleClick(e)
        End Sub

        ''' <summary>ClickCell is raised when a left click ends on the cell it began on.</summary>
        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            m_Sizing = Nothing
            If e.Button = MouseButtons.Left AndAlso m_DownCell IsNot Nothing Then
                Dim col As UltraGridColumn = Nothing, li As Integer
                If HitTest(e.Location, col, li) = HitKind.Line AndAlso m_Lines(li).Row Is m_DownCell.Row AndAlso col Is m_DownCell.Column Then
                    RaiseEvent ClickCell(Me, New ClickCellEventArgs)
                End If
            End If
            m_DownCell = Nothing
            MyBase.OnMouseUp(e)
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If m_Sizing IsNot Nothing Then
                m_Sizing.Width = Math.Max(16, m_SizingWidth + e.X - m_SizingX)
                Return
            End If
            Dim col As UltraGridColumn = Nothing, li As Integer
            Dim kind As HitKind = HitTest(e.Location, col, li)
            If kind = HitKind.HeaderSizer Then
                Cursor = Cursors.VSplit
            ElseIf kind = HitKind.Line AndAlso col IsNot Nothing AndAlso m_Lines(li).Kind = GridLineKind.Data AndAlso col.CellAppearance.Cursor IsNot Nothing Then
                Cursor = col.CellAppearance.Cursor
            Else
                Cursor = Cursors.Default
            End If
        End Sub

        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            ScrollTo(m_TopLine - Math.Sign(e.Delta) * 3)
        End Sub

        Private Sub SortByHeader(ByVal col As UltraGridColumn, ByVal keepOthers As Boolean)
            ExitEdit(True)
            Dim sorted As SortedColumnsCollection = m_Layout.Band.SortedColumns
            Dim entry As SortedColumnsCollection.SortedColumn = sorted.Entry(col)
            If Not keepOthers Then
                For Each s As SortedColumnsCollection.SortedColumn In sorted.List.ToArray()
                    If s IsNot entry AndAlso Not s.GroupBy Then sorted.Remove(s.Column)
                Next
            End If
            sorted.Add(col, entry IsNot Nothing AndAlso Not entry.Descending, entry IsNot Nothing AndAlso entry.GroupBy)
        End Sub

        ''' <summary>The header check box ticks every shown cell of the column, or clears them all when all are ticked.</summary>
        Private Sub ToggleColumn(ByVal col As UltraGridColumn)
            If col.CellActivation <> Activation.AllowEdit OrElse m_Layout.Override.AllowUpdate = DefaultableBoolean.False Then Return
            ExitEdit(True)
            Dim shown As List(Of UltraGridRow) = ShownDataRows()
            Dim all As Boolean = shown.All(Function(r) IsChecked(r.GetValue(col)))
            For Each r As UltraGridRow In shown
                r.SetValue(col, Not all)
            Next
        End Sub

        ''' <summary>Shows a dialog of check boxes that show or hide the columns.</summary>
        Public Sub ShowColumnChooser()
            Dim dialog As New ColumnChooserDialog(Me)
            dialog.DesktopLocation = PointToScreen(Point.Empty)
            RaiseEvent BeforeColumnChooserDisplayed(Me, New BeforeColumnChooserDisplayedEventArgs(dialog))
            Dim owner As Form = FindForm()
            If owner IsNot Nothing AndAlso owner.IsMdiChild Then owner = owner.MdiParent
            dialog.Show(owner)
        End Sub

        Friend Sub RaiseAfterRowFilterChanged()
            RaiseEvent AfterRowFilterChanged(Me, New AfterRowFilterChangedEventArgs)
        End Sub

#End Region

#Region "Layout and painting"

        Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
            MyBase.OnFontChanged(e)
            m_HeaderFont = Nothing
            For Each c As UltraGridColumn In m_Layout.Band.Columns
                c.AutoWidth = 0
            Next
            MarkDirty()
        End Sub

        Private ReadOnly Property HeaderFont As Font
            Get
                If m_HeaderFont Is Nothing Then m_HeaderFont = New Font(Font, FontStyle.Bold)
                Return m_HeaderFont
            End Get
        End Property

        ''' <summary>The width that fits the caption and the texts of the first rows.</summary>
        Friend Function MeasureColumn(ByVal col As UltraGridColumn) As Integer
            Dim w As Integer = TextRenderer.MeasureText(col.Header.Caption, HeaderFont).Width + 14
            Dim n As Integer = 0
            For Each r As UltraGridRow In DataRows
                n += 1
                If n > 100 Then Exit For
                w = Math.Max(w, TextRenderer.MeasureText(r.GetText(col, Nothing), Font).Width + 10)
            Next
            Return Math.Min(Math.Max(w, 30), 400)
        End Function

        Private Sub Measure()
            EnsureRows()
            Dim fh As Integer = Font.Height
            m_RowH = fh + 6
            m_HeadH = fh + 10
            m_BoxH = If(m_Layout.GroupByBox.Hidden OrElse m_Layout.ViewStyleBand <> ViewStyleBand.OutlookGroupBy, 0, fh + 14)
            m_SelW = 0
            If m_Layout.Override.RowSelectors = DefaultableBoolean.True Then
                m_SelW = Math.Max(m_Layout.Override.RowSelectorWidth, 14)
                If m_Layout.Override.RowSelectorNumberStyle <> RowSelectorNumberStyle.None Then
                    m_SelW = Math.Max(m_SelW, TextRenderer.MeasureText(CStr(DataRows.Count), Font).Width + 12)
                End If
            End If
            m_Cols = VisibleColumns(m_Layout)
            m_ColW = m_Cols.Select(Function(c) c.Width).ToList()
            Dim sbw As Integer = SystemInformation.VerticalScrollBarWidth, sbh As Integer = SystemInformation.HorizontalScrollBarHeight
            Dim fixedH As Integer = m_FixedLines.Count * m_RowH
            Dim availW As Integer = ClientSize.Width - m_SelW - 2
            Dim availH As Integer = ClientSize.Height - m_BoxH - m_HeadH - fixedH - 2
            Dim needV As Boolean = m_Lines.Count * m_RowH > availH
            If needV Then availW -= sbw
            If m_Layout.AutoFitStyle = AutoFitStyle.ResizeAllColumns AndAlso m_ColW.Count > 0 AndAlso availW > 0 Then
                Dim total As Integer = m_ColW.Sum()
                Dim used As Integer = 0
                For i As Integer = 0 To m_ColW.Count - 1
                    m_ColW(i) = If(i = m_ColW.Count - 1, availW - used, Math.Max(8, CInt(m_ColW(i) * CDbl(availW) / Math.Max(1, total))))
                    used += m_ColW(i)
                Next
            End If
            m_ColX = New List(Of Integer)
            Dim x As Integer = 0
            For Each w As Integer In m_ColW
                m_ColX.Add(x)
                x += w
            Next
            Dim needH As Boolean = x > availW
            If needH Then
                availH -= sbh
                If Not needV AndAlso m_Lines.Count * m_RowH > availH Then needV = True : availW -= sbw
            End If
            m_BodyH = Math.Max(0, availH)
            m_Capacity = Math.Max(1, m_BodyH \ m_RowH)
            m_FixedTop = m_BoxH + m_HeadH + 1 + m_BodyH
            m_TopLine = Math.Max(0, Math.Min(m_TopLine, m_Lines.Count - m_Capacity))
            m_LeftPx = Math.Max(0, Math.Min(m_LeftPx, x - availW))
            m_Measuring = True
            m_VScroll.Visible = needV
            If needV Then
                m_VScroll.Bounds = New Rectangle(ClientSize.Width - sbw - 1, 1, sbw, ClientSize.Height - 2 - If(needH, sbh, 0))
                m_VScroll.Maximum = Math.Max(0, m_Lines.Count - 1)
                m_VScroll.LargeChange = m_Capacity
                m_VScroll.Value = Math.Min(m_TopLine, m_VScroll.Maximum)
            End If
            m_HScroll.Visible = needH
            If needH Then
                m_HScroll.Bounds = New Rectangle(1, ClientSize.Height - sbh - 1, ClientSize.Width - 2 - If(needV, sbw, 0), sbh)
                m_HScroll.Maximum = Math.Max(0, x)
                m_HScroll.LargeChange = Math.Max(1, availW)
                m_HScroll.SmallChange = 20
                m_HScroll.Value = Math.Min(m_LeftPx, m_HScroll.Maximum)
            End If
            m_Measuring = False
        End Sub

        Private Sub ScrollChanged(ByVal sender As Object, ByVal e As EventArgs)
            If m_Measuring Then Return
            m_TopLine = m_VScroll.Value
            m_LeftPx = m_HScroll.Value
            PlaceEditor()
            Invalidate()
        End Sub

        Private Sub ScrollTo(ByVal topLine As Integer)
            m_TopLine = Math.Max(0, Math.Min(topLine, m_Lines.Count - m_Capacity))
            PlaceEditor()
            Invalidate()
        End Sub

        Private Sub EnsureVisible(ByVal row As UltraGridRow, ByVal col As UltraGridColumn)
            If row Is Nothing Then Return
            Measure()
            Dim i As Integer = m_Lines.FindIndex(Function(l) l.Row Is row)
            If i >= 0 Then
                If i < m_TopLine Then m_TopLine = i
                If i >= m_TopLine + m_Capacity Then m_TopLine = i - m_Capacity + 1
            End If
            Dim ci As Integer = m_Cols.IndexOf(col)
            If ci >= 0 Then
                Dim viewW As Integer = ClientSize.Width - m_SelW - If(m_VScroll.Visible, m_VScroll.Width, 0)
                If m_ColX(ci) < m_LeftPx Then m_LeftPx = m_ColX(ci)
                If m_ColX(ci) + m_ColW(ci) > m_LeftPx + viewW Then m_LeftPx = Math.Max(0, m_ColX(ci) + m_ColW(ci) - viewW)
            End If
            PlaceEditor()
        End Sub

        Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
            MyBase.OnLayout(e)
            PlaceEditor()
        End Sub

        Private Function BodyTop() As Integer
            Return m_BoxH + m_HeadH + 1
        End Function

        ''' <summary>Where a shown cell is on the screen, or an empty rectangle.</summary>
        Private Function CellBounds(ByVal row As UltraGridRow, ByVal col As UltraGridColumn) As Rectangle
            Dim li As Integer = m_Lines.FindIndex(Function(l) l.Row Is row)
            Dim ci As Integer = m_Cols.IndexOf(col)
            If li < m_TopLine OrElse li >= m_TopLine + m_Capacity OrElse ci < 0 Then Return Rectangle.Empty
            Return New Rectangle(1 + m_SelW + m_ColX(ci) - m_LeftPx, BodyTop() + (li - m_TopLine) * m_RowH, m_ColW(ci), m_RowH)
        End Function

        Private Function ColumnAt(ByVal x As Integer, ByRef offset As Integer) As UltraGridColumn
            Dim gx As Integer = x - 1 - m_SelW + m_LeftPx
            For i As Integer = 0 To m_Cols.Count - 1
                If gx >= m_ColX(i) AndAlso gx < m_ColX(i) + m_ColW(i) Then
                    offset = gx - m_ColX(i)
                    Return m_Cols(i)
                End If
            Next
            Return Nothing
        End Function

        Private Function HitTest(ByVal p As Point, ByRef col As UltraGridColumn, ByRef line As Integer) As HitKind
            Measure()
            col = Nothing
            line = -1
            If Not ClientRectangle.Contains(p) OrElse p.Y < m_BoxH Then Return HitKind.None
            Dim offset As Integer
            If p.Y < m_BoxH + m_HeadH Then
                If p.X < 1 + m_SelW Then Return HitKind.None
                col = ColumnAt(p.X, offset)
                If col Is Nothing Then Return HitKind.None
                Dim w As Integer = m_ColW(m_Cols.IndexOf(col))
                If offset >= w - 4 AndAlso m_Layout.Override.AllowColSizing <> AllowColSizing.None Then Return HitKind.HeaderSizer
                If ShowsFilterButton() AndAlso offset >= w - 16 Then Return HitKind.HeaderFilter
                If col.Header.CheckBoxVisibility = HeaderCheckBoxVisibility.Always AndAlso offset < 20 Then Return HitKind.HeaderCheck
                Return HitKind.Header
            End If
            line = m_TopLine + (p.Y - BodyTop()) \ m_RowH
            If p.Y < BodyTop() OrElse p.Y >= m_FixedTop OrElse line < 0 OrElse line >= m_Lines.Count Then Return HitKind.None
            If p.X < 1 + m_SelW Then Return If(m_Lines(line).Kind = GridLineKind.Data, HitKind.Selector, HitKind.None)
            col = ColumnAt(p.X, offset)
            Return HitKind.Line
        End Function

        ''' <summary>The column header under a point, or Nothing (the UIElement hit test).</summary>
        Friend Function HeaderAt(ByVal p As Point) As ColumnHeader
            Dim col As UltraGridColumn = Nothing, li As Integer
            Select Case HitTest(p, col, li)
                Case HitKind.Header, HitKind.HeaderCheck, HitKind.HeaderFilter, HitKind.HeaderSizer
                    Return col.Header
            End Select
            Return Nothing
        End Function

        Private Function ShowsFilterButton() As Boolean
            Return m_Layout.Override.AllowRowFiltering = DefaultableBoolean.True
        End Function

        Private Shared Function Pick(ByVal c As Color, ByVal fallback As Color) As Color
            Return If(c.IsEmpty OrElse c.A = 0, fallback, c)
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Measure()
            Dim g As Graphics = e.Graphics
            g.Clear(BackColor)
            Dim grid As Color = Color.FromArgb(214, 214, 214)
            Dim viewRight As Integer = ClientSize.Width - 1 - If(m_VScroll.Visible, m_VScroll.Width, 0)
            Using gridPen As New Pen(grid)
                ' Group-by box: the grouped columns, or a hint.
                If m_BoxH > 0 Then
                    Dim box As New Rectangle(1, 1, ClientSize.Width - 2, m_BoxH - 1)
                    g.FillRectangle(SystemBrushes.ControlDark, box)
                    Dim grouped As String = String.Join("  >  ", m_Layout.Band.SortedColumns.List.Where(Function(s) s.GroupBy).Select(Function(s) s.Column.Header.Caption).ToArray())
                    ' Headers cannot be dragged into this box here; it only lists the grouped
                    ' columns, whereas in Infragistics dropping a header on it groups by that
                    ' column.
                    TextRenderer.DrawText(g, If(grouped = "", "Drag a column header here to group by that column", "Grouped by: " & grouped), Font, box, Color.White, TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.EndEllipsis)
                End If
                ' Headers.
                Dim headTop As Integer = m_BoxH + 1
                If m_SelW > 0 Then ControlPaint.DrawButton(g, New Rectangle(1, headTop, m_SelW, m_HeadH), ButtonState.Normal)
                g.SetClip(New Rectangle(1 + m_SelW, 0, Math.Max(0, viewRight - m_SelW), ClientSize.Height))
                For i As Integer = 0 To m_Cols.Count - 1
                    DrawHeader(g, m_Cols(i), New Rectangle(1 + m_SelW + m_ColX(i) - m_LeftPx, headTop, m_ColW(i), m_HeadH))
                Next
                g.ResetClip()
                ' Lines.
                Dim y As Integer = BodyTop()
                Dim filtering As Boolean = m_Layout.Override.RowFilterAction = RowFilterAction.AppearancesOnly AndAlso m_Layout.Band.ColumnFilters.Active
                For li As Integer = m_TopLine To Math.Min(m_Lines.Count - 1, m_TopLine + m_Capacity)
                    If y >= m_FixedTop Then Exit For
                    DrawLine(g, m_Lines(li), y, viewRight, gridPen, filtering, m_FixedTop)
                    y += m_RowH
                Next
                y = m_FixedTop
                For Each l As GridLine In m_FixedLines
                    DrawLine(g, l, y, viewRight, gridPen, False, ClientSize.Height)
                    y += m_RowH
                Next
            End Using
            ControlPaint.DrawBorder(g, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
            If Focused AndAlso m_ActiveRow Is Nothing AndAlso m_Lines.Count = 0 Then ControlPaint.DrawFocusRectangle(g, New Rectangle(2, 2, ClientSize.Width - 4, ClientSize.Height - 4))
            MyBase.OnPaint(e)
        End Sub

        Private Sub DrawHeader(ByVal g As Graphics, ByVal col As UltraGridColumn, ByVal r As Rectangle)
            ControlPaint.DrawButton(g, r, ButtonState.Normal)
            Dim textRect As Rectangle = Rectangle.Inflate(r, -4, 0)
            If col.Header.CheckBoxVisibility = HeaderCheckBoxVisibility.Always Then
                Dim all As Boolean = DataRows.Count > 0 AndAlso ShownDataRows().All(Function(x) IsChecked(x.GetValue(col)))
                ControlPaint.DrawCheckBox(g, New Rectangle(r.X + 4, r.Y + (r.Height - 13) \ 2, 13, 13), If(all, ButtonState.Checked, ButtonState.Normal) Or ButtonState.Flat)
                textRect = New Rectangle(r.X + 20, r.Y, r.Width - 24, r.Height)
            End If
            Dim sortEntry As SortedColumnsCollection.SortedColumn = col.Band.SortedColumns.Entry(col)
            If ShowsFilterButton() Then
                textRect.Width -= 14
                Dim active As Boolean = col.Band.ColumnFilters(col).FilterConditions.List.Count > 0
                Dim fx As Integer = r.Right - 14, fy As Integer = r.Y + r.Height \ 2 - 3
                Dim funnel As Point() = {New Point(fx, fy), New Point(fx + 9, fy), New Point(fx + 5, fy + 5), New Point(fx + 5, fy + 8), New Point(fx + 4, fy + 8), New Point(fx + 4, fy + 5)}
                g.FillPolygon(If(active, Brushes.Blue, Brushes.DimGray), funnel)
            End If
            If sortEntry IsNot Nothing Then
                textRect.Width -= 10
                Dim sx As Integer = textRect.Right + 1, sy As Integer = r.Y + r.Height \ 2
                Dim tri As Point() = If(sortEntry.Descending,
                    {New Point(sx, sy - 2), New Point(sx + 7, sy - 2), New Point(sx + 3, sy + 2)},
                    {New Point(sx, sy + 2), New Point(sx + 7, sy + 2), New Point(sx + 3, sy - 2)})
                g.FillPolygon(Brushes.DimGray, tri)
            End If
            TextRenderer.DrawText(g, col.Header.Caption, HeaderFont, textRect, SystemColors.ControlText, TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPrefix)
        End Sub

        Private Sub DrawLine(ByVal g As Graphics, ByVal line As GridLine, ByVal y As Integer, ByVal viewRight As Integer, ByVal gridPen As Pen, ByVal filtering As Boolean, ByVal clipBottom As Integer)
            Dim ov As UltraGridOverride = m_Layout.Override
            Dim full As New Rectangle(1, y, viewRight, Math.Min(m_RowH, clipBottom - y))
            g.SetClip(full)
            Select Case line.Kind
                Case GridLineKind.GroupBy
                    Dim grp As UltraGridGroupByRow = CType(line.Row, UltraGridGroupByRow)
                    Dim back As Color = If(line.Row Is m_ActiveRow AndAlso Focused, SystemColors.Highlight, Color.FromArgb(232, 232, 232))
                    Using b As New SolidBrush(back)
                        g.FillRectangle(b, full)
                    End Using
                    Dim gx As Integer = 1 + m_SelW + grp.Level * 16 + 4
                    Dim glyph As New Rectangle(gx, y + (m_RowH - 9) \ 2, 9, 9)
                    g.FillRectangle(Brushes.White, glyph)
                    g.DrawRectangle(Pens.Gray, glyph)
                    g.DrawLine(Pens.Black, glyph.X + 2, glyph.Y + 4, glyph.X + 6, glyph.Y + 4)
                    If Not grp.Expanded Then g.DrawLine(Pens.Black, glyph.X + 4, glyph.Y + 2, glyph.X + 4, glyph.Y + 6)
                    TextRenderer.DrawText(g, line.Caption, HeaderFont, New Rectangle(gx + 14, y, viewRight - gx - 14, m_RowH), If(line.Row Is m_ActiveRow AndAlso Focused, SystemColors.HighlightText, Color.Black), TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.NoPrefix)
                    g.DrawLine(gridPen, 1, y + m_RowH - 1, viewRight, y + m_RowH - 1)
                    g.ResetClip()
                    Return
                Case GridLineKind.SummaryCaption
                    g.FillRectangle(Brushes.LightSteelBlue, full)
                    TextRenderer.DrawText(g, line.Caption, HeaderFont, New Rectangle(1 + m_SelW + 4, y, viewRight, m_RowH), Color.Black, TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.NoPrefix)
                    g.ResetClip()
                    Return
            End Select
            Dim isSummary As Boolean = line.Kind = GridLineKind.Summary
            Dim rowActive As Boolean = Not isSummary AndAlso line.Row Is m_ActiveRow
            If m_SelW > 0 Then
                Dim sel As New Rectangle(1, y, m_SelW, m_RowH)
                ControlPaint.DrawButton(g, sel, ButtonState.Normal)
                If Not isSummary Then
                    Dim number As String = ""
                    If ov.RowSelectorNumberStyle = RowSelectorNumberStyle.RowIndex Then number = CStr(line.Number)
                    If ov.RowSelectorNumberStyle = RowSelectorNumberStyle.ListIndex Then number = CStr(line.Row.ListIndex + 1)
                    If rowActive AndAlso number = "" Then number = ChrW(9658)
                    TextRenderer.DrawText(g, number, Font, sel, Color.Black, TextFormatFlags.VerticalCenter Or TextFormatFlags.HorizontalCenter)
                End If
            End If
            g.SetClip(Rectangle.Intersect(full, New Rectangle(1 + m_SelW, y, Math.Max(0, viewRight - m_SelW), m_RowH)))
            Dim filteredIn As Boolean = filtering AndAlso Not isSummary AndAlso Not line.Row.FilteredOut
            For i As Integer = 0 To m_Cols.Count - 1
                Dim col As UltraGridColumn = m_Cols(i)
                Dim r As New Rectangle(1 + m_SelW + m_ColX(i) - m_LeftPx, y, m_ColW(i), m_RowH)
                If r.Right < 0 OrElse r.Left > viewRight Then Continue For
                Dim back As Color = SystemColors.Window
                Dim fore As Color = Pick(col.CellAppearance.ForeColor, Color.Black)
                If isSummary Then
                    back = Pick(ov.SummaryValueAppearance.BackColor, Color.FromArgb(236, 240, 250))
                    fore = Color.Black
                ElseIf rowActive Then
                    back = Pick(ov.ActiveRowAppearance.BackColor, Color.FromArgb(204, 228, 247))
                    If m_ActiveCell IsNot Nothing AndAlso m_ActiveCell.Column Is col Then back = Pick(ov.ActiveCellAppearance.BackColor, Color.FromArgb(153, 201, 239))
                ElseIf filteredIn Then
                    back = Pick(ov.FilteredInCellAppearance.BackColor, back)
                    fore = Pick(ov.FilteredInCellAppearance.ForeColor, fore)
                End If
                Using b As New SolidBrush(back)
                    g.FillRectangle(b, r)
                End Using
                If isSummary Then
                    TextRenderer.DrawText(g, line.SummaryText(col, m_Version), HeaderFont, Rectangle.Inflate(r, -3, 0), fore, TextFormatFlags.VerticalCenter Or TextFormatFlags.Right Or TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPrefix)
                ElseIf col.IsCheckBox Then
                    If Not (line.Row.CellOf(col) Is m_EditCell AndAlso m_Editor IsNot Nothing) Then
                        Dim box As New Rectangle(r.X + (r.Width - 13) \ 2, r.Y + (r.Height - 13) \ 2, 13, 13)
                        ControlPaint.DrawCheckBox(g, box, If(IsChecked(line.Row.GetValue(col)), ButtonState.Checked, ButtonState.Normal) Or ButtonState.Flat)
                    End If
                Else
                    Dim flags As TextFormatFlags = TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPrefix Or TextFormatFlags.SingleLine
                    Select Case col.CellAppearance.TextHAlign
                        Case HAlign.Right : flags = flags Or TextFormatFlags.Right
                        Case HAlign.Center : flags = flags Or TextFormatFlags.HorizontalCenter
                    End Select
                    Dim f As Font = Font
                    If col.CellAppearance.HasFontData AndAlso col.CellAppearance.FontData.Underline = DefaultableBoolean.True Then f = New Font(Font, FontStyle.Underline)
                    TextRenderer.DrawText(g, line.Row.CellOf(col).Text, f, Rectangle.Inflate(r, -3, 0), fore, flags)
                    If f IsNot Font Then f.Dispose()
                End If
                g.DrawLine(gridPen, r.Right - 1, r.Y, r.Right - 1, r.Bottom - 1)
                g.DrawLine(gridPen, r.X, r.Bottom - 1, r.Right - 1, r.Bottom - 1)
            Next
            g.ResetClip()
        End Sub

#End Region

    End Class

End Namespace
