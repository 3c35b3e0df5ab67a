' Plain stand-in for the Infragistics WinForms controls (a commercial suite that can't be had),
' written from the program's calls: column filters and the custom row filter dialog.
'
' Filter operators are the integers the program stores (frmSample.FieldFilterData.vb GetFieldFilterData):
' 0 equals, 1 not equals, 2 less than, 3 less or equal, 4 greater than, 5 greater or equal,
' 6 like ("*" and "?" wildcards), 7 equals after trimming (or the value of the column the text
' names), 8 not like, 10 starts with, 11 does not start with, 12 ends with, 13 does not end with,
' 14 is blank. Texts compare without regard to case.

Namespace Infragistics.Win.UltraWinGrid

    Public Class ColumnFiltersCollection
        Implements IEnumerable
        Private ReadOnly m_Band As UltraGridBand
        Private ReadOnly m_Filters As New Dictionary(Of UltraGridColumn, ColumnFilter)

        Friend Sub New(ByVal band As UltraGridBand)
            m_Band = band
        End Sub

        Default Public ReadOnly Property Item(ByVal column As UltraGridColumn) As ColumnFilter
            Get
                Dim f As ColumnFilter = Nothing
                If Not m_Filters.TryGetValue(column, f) Then
                    f = New ColumnFilter(m_Band, column)
                    m_Filters(column) = f
                End If
                Return f
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal key As String) As ColumnFilter
            Get
                Return Me(m_Band.Columns(key))
            End Get
        End Property

        Public Sub ClearAllFilters()
            For Each f As ColumnFilter In m_Filters.Values
                f.FilterConditions.List.Clear()
            Next
            m_Band.Changed()
        End Sub

        Friend ReadOnly Property Active As Boolean
            Get
                Return m_Filters.Values.Any(Function(f) f.FilterConditions.List.Count > 0)
            End Get
        End Property

        ''' <summary>True when the row meets every condition on the band's columns.</summary>
        Friend Function RowPasses(ByVal row As UltraGridRow) As Boolean
            Return m_Filters.Values.Where(Function(f) m_Band.Columns.Contains(f.Column)).All(Function(f) f.FilterConditions.List.All(Function(c) c.Meets(row)))
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_Filters.Values.ToList().GetEnumerator()
        End Function
    End Class

    Public Class ColumnFilter
        Friend ReadOnly Column As UltraGridColumn

        Friend Sub New(ByVal band As UltraGridBand, ByVal column As UltraGridColumn)
            Me.Column = column
            FilterConditions = New FilterConditionsCollection(band, column)
        End Sub

        ''' <summary>All conditions must hold for a row to stay.</summary>
        Public ReadOnly Property FilterConditions As FilterConditionsCollection
    End Class

    Public Class FilterConditionsCollection
        Implements IEnumerable
        Private ReadOnly m_Band As UltraGridBand
        Private ReadOnly m_Column As UltraGridColumn
        Friend ReadOnly List As New List(Of FilterCondition)

        Friend Sub New(ByVal band As UltraGridBand, ByVal column As UltraGridColumn)
            m_Band = band
            m_Column = column
        End Sub

        ''' <summary>
        ''' The operator is a plain Integer here, whereas the real FilterConditionsCollection.Add
        ''' takes a FilterComparisionOperator enum value, so callers in this stub must pass the
        ''' enum's numbers.
        ''' </summary>
        Public Function Add(ByVal comparisionOperator As Integer, ByVal compareValue As Object) As FilterCondition
            Dim c As New FilterCondition(m_Column, comparisionOperator, compareValue)
            List.Add(c)
            m_Band.Changed()
            Return c
        End Function

        Friend Sub Clear()
            List.Clear()
            m_Band.Changed()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator()
        End Function
    End Class

    Public Class FilterCondition
        Friend ReadOnly Column As UltraGridColumn
        Friend ReadOnly Op As Integer
        Friend ReadOnly CompareValue As Object

        Friend Shared ReadOnly OperatorNames As New Dictionary(Of Integer, String) From {
            {0, "Equals"}, {1, "Does not equal"}, {2, "Less than"}, {3, "Less than or equal to"},
            {4, "Greater than"}, {5, "Greater than or equal to"}, {6, "Like"}, {7, "Matches"},
            {8, "Not like"}, {10, "Starts with"}, {11, "Does not start with"}, {12, "Ends with"},
            {13, "Does not end with"}, {14, "Is blank"}}

        Friend Sub New(ByVal column As UltraGridColumn, ByVal op As Integer, ByVal compareValue As Object)
            Me.Column = column
            Me.Op = op
            Me.CompareValue = compareValue
        End Sub

        Public Overrides Function ToString() As String
            Dim name As String = Nothing
            If Not OperatorNames.TryGetValue(Op, name) Then name = "Operator " & Op
            Return Column.Header.Caption & " " & name & " " & If(CompareValue, "").ToString()
        End Function

        Friend Function Meets(ByVal row As UltraGridRow) As Boolean
            Dim v As Object = row.GetValue(Column)
            Dim text As String = row.GetText(Column, Nothing)
            Dim want As String = If(CompareValue Is Nothing OrElse IsDBNull(CompareValue), "", CompareValue.ToString())
            Dim t As String = text.ToUpperInvariant(), w As String = want.ToUpperInvariant()
            Select Case Op
                Case 0 : Return Compare(v, text, want) = 0
                Case 1 : Return Compare(v, text, want) <> 0
                Case 2 : Return Compare(v, text, want) < 0
                Case 3 : Return Compare(v, text, want) <= 0
                Case 4 : Return Compare(v, text, want) > 0
                Case 5 : Return Compare(v, text, want) >= 0
                Case 6 : Return t Like w
                Case 7
                    Dim other As UltraGridColumn = Column.Band.Columns.Find(want.Trim())
                    If other IsNot Nothing Then w = row.GetText(other, Nothing).ToUpperInvariant()
                    Return t.Trim() = w.Trim()
                Case 8 : Return Not t Like w
                Case 10 : Return t.StartsWith(w, StringComparison.Ordinal)
                Case 11 : Return Not t.StartsWith(w, StringComparison.Ordinal)
                Case 12 : Return t.EndsWith(w, StringComparison.Ordinal)
                Case 13 : Return Not t.EndsWith(w, StringComparison.Ordinal)
                Case 14 : Return t.Trim() = ""
            End Select
            Return True
        End Function

        ''' <summary>Compares as numbers or dates when both sides read as one, else as text.</summary>
        Private Shared Function Compare(ByVal v As Object, ByVal text As String, ByVal want As String) As Integer
            Dim d As Double
            If v IsNot Nothing AndAlso Not IsDBNull(v) Then
                If TypeOf v Is Date Then
                    Dim wd As Date
                    If Date.TryParse(want, wd) Then Return CDate(v).CompareTo(wd)
                ElseIf Not TypeOf v Is String AndAlso Not TypeOf v Is Boolean AndAlso Double.TryParse(want, d) Then
                    Try
                        Return Convert.ToDouble(v).CompareTo(d)
                    Catch ex As Exception
                    End Try
                End If
            End If
            Return String.Compare(text, want, StringComparison.CurrentCultureIgnoreCase)
        End Function
    End Class

    ''' <summary>A small dialog: pick a column, an operator and a value; OK filters the grid by it.</summary>
    Public Class CustomRowFiltersDialog
        Inherits Form
        Private ReadOnly m_Grid As UltraGrid
        Private ReadOnly cboColumn As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Left = 90, .Top = 12, .Width = 220}
        Private ReadOnly cboOperator As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Left = 90, .Top = 42, .Width = 220}
        Private ReadOnly txtValue As New TextBox With {.Left = 90, .Top = 72, .Width = 220}

        Public Sub New(ByVal grid As UltraGrid)
            m_Grid = grid
            Text = "Custom Filter"
            FormBorderStyle = FormBorderStyle.FixedDialog
            MinimizeBox = False : MaximizeBox = False
            StartPosition = FormStartPosition.CenterParent
            ClientSize = New Size(325, 145)
            Controls.Add(New Label With {.Text = "Column", .Left = 10, .Top = 15, .Width = 75})
            Controls.Add(New Label With {.Text = "Operator", .Left = 10, .Top = 45, .Width = 75})
            Controls.Add(New Label With {.Text = "Value", .Left = 10, .Top = 75, .Width = 75})
            Controls.Add(cboColumn) : Controls.Add(cboOperator) : Controls.Add(txtValue)
            Dim ok As New Button With {.Text = "OK", .Left = 70, .Top = 108, .Width = 75, .DialogResult = DialogResult.OK}
            Dim clear As New Button With {.Text = "Clear", .Left = 150, .Top = 108, .Width = 75, .DialogResult = DialogResult.Ignore}
            Dim cancel As New Button With {.Text = "Cancel", .Left = 230, .Top = 108, .Width = 75, .DialogResult = DialogResult.Cancel}
            Controls.Add(ok) : Controls.Add(clear) : Controls.Add(cancel)
            AcceptButton = ok : CancelButton = cancel
            For Each name As KeyValuePair(Of Integer, String) In FilterCondition.OperatorNames
                cboOperator.Items.Add(name.Value)
            Next
            cboOperator.SelectedIndex = 0
        End Sub

        ''' <summary>Opens on the filter's column; OK replaces that column's conditions with the one chosen.</summary>
        Public Overloads Function ShowDialog(ByVal columnFilter As ColumnFilter, ByVal rows As RowsCollection) As DialogResult
            Dim cols As List(Of UltraGridColumn) = m_Grid.VisibleColumns(m_Grid.DisplayLayout)
            If Not cols.Contains(columnFilter.Column) Then cols.Insert(0, columnFilter.Column)
            For Each c As UltraGridColumn In cols
                cboColumn.Items.Add(c.Header.Caption)
            Next
            cboColumn.SelectedIndex = cols.IndexOf(columnFilter.Column)
            Dim current As FilterCondition = columnFilter.FilterConditions.List.FirstOrDefault()
            If current IsNot Nothing Then
                cboOperator.SelectedItem = FilterCondition.OperatorNames(current.Op)
                txtValue.Text = If(current.CompareValue, "").ToString()
            End If
            Dim result As DialogResult = ShowDialog(m_Grid.FindForm())
            If result = DialogResult.OK OrElse result = DialogResult.Ignore Then
                Dim target As ColumnFilter = rows.ColumnFilters(cols(cboColumn.SelectedIndex))
                ' Only one condition can be built in this stub, and it always replaces the
                ' column's existing ones; the real Infragistics custom filter dialog lets the user
                ' enter several conditions joined by And or Or.
                target.FilterConditions.Clear()
                If result = DialogResult.OK Then
                    Dim op As Integer = FilterCondition.OperatorNames.First(Function(p) p.Value = CStr(cboOperator.SelectedItem)).Key
                    target.FilterConditions.Add(op, txtValue.Text)
                End If
                m_Grid.RaiseAfterRowFilterChanged()
            End If
            Return result
        End Function
    End Class

End Namespace
