' Plain stand-in for the Infragistics WinForms controls (a commercial suite that can't be had),
' written from the program's calls: the calc manager with the column formulas the program
' writes ("[KEY]/100000", "([KEY]/SUM([KEY(*)]))*100"), and the designer components it makes
' but does not otherwise use.
Imports System.ComponentModel
Imports System.Globalization

Namespace Infragistics.Win.UltraWinCalcManager

    ''' <summary>Set as a grid's CalcManager, it lets the grid show its columns' Formula results.</summary>
    Public Class UltraCalcManager
        Inherits Component
        Implements ISupportInitialize

        Public Sub New(Optional ByVal container As IContainer = Nothing)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Property ContainingControl As ContainerControl

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>
    ''' Works out formula cells: numbers, + - * / and brackets, [KEY] (this row's value of a column,
    ''' the stored value when the column refers to itself, also inside SUM), and SUM([KEY(*)]) over
    ''' the rows the grid shows. A division by zero gives a blank cell. Results are kept until a
    ''' value changes.
    ''' </summary>
    Friend Class FormulaCalc
        Private ReadOnly m_Grid As UltraGrid
        Private ReadOnly m_Values As New Dictionary(Of UltraGridCell, Object)
        Private ReadOnly m_Sums As New Dictionary(Of UltraGridColumn, Double)
        Private m_Text As String, m_Pos As Integer
        Private m_Row As UltraGridRow, m_Column As UltraGridColumn
        Private m_Depth As Integer

        Friend Sub New(ByVal grid As UltraGrid)
            m_Grid = grid
        End Sub

        Friend Sub Clear()
            m_Values.Clear()
            m_Sums.Clear()
        End Sub

        Friend Function Value(ByVal row As UltraGridRow, ByVal column As UltraGridColumn) As Object
            If row.IsGroupByRow Then Return Nothing
            Dim cell As UltraGridCell = row.CellOf(column)
            Dim result As Object = Nothing
            If m_Values.TryGetValue(cell, result) Then Return result
            If m_Depth > 20 Then Return DBNull.Value
            Dim saveText As String = m_Text, savePos As Integer = m_Pos, saveRow As UltraGridRow = m_Row, saveCol As UltraGridColumn = m_Column
            m_Depth += 1
            Try
                m_Text = column.Formula : m_Pos = 0 : m_Row = row : m_Column = column
                Dim d As Double = Expression()
                result = If(Double.IsNaN(d) OrElse Double.IsInfinity(d), CObj(DBNull.Value), CObj(d))
            Catch ex As Exception
                result = DBNull.Value
            Finally
                m_Depth -= 1
                m_Text = saveText : m_Pos = savePos : m_Row = saveRow : m_Column = saveCol
            End Try
            m_Values(cell) = result
            Return result
        End Function

        Private Function Peek() As Char
            While m_Pos < m_Text.Length AndAlso Char.IsWhiteSpace(m_Text(m_Pos))
                m_Pos += 1
            End While
            Return If(m_Pos < m_Text.Length, m_Text(m_Pos), ChrW(0))
        End Function

        Private Function Expression() As Double
            Dim v As Double = Term()
            While Peek() = "+"c OrElse Peek() = "-"c
                If m_Text(m_Pos) = "+"c Then
                    m_Pos += 1 : v += Term()
                Else
                    m_Pos += 1 : v -= Term()
                End If
            End While
            Return v
        End Function

        Private Function Term() As Double
            Dim v As Double = Factor()
            While Peek() = "*"c OrElse Peek() = "/"c
                If m_Text(m_Pos) = "*"c Then
                    m_Pos += 1 : v *= Factor()
                Else
                    m_Pos += 1 : v /= Factor()
                End If
            End While
            Return v
        End Function

        Private Function Factor() As Double
            Dim c As Char = Peek()
            If c = "-"c Then m_Pos += 1 : Return -Factor()
            If c = "("c Then
                m_Pos += 1
                Dim v As Double = Expression()
                If Peek() = ")"c Then m_Pos += 1
                Return v
            End If
            If c = "["c Then Return RowValue(Reference())
            If Char.IsDigit(c) OrElse c = "."c Then
                Dim start As Integer = m_Pos
                While m_Pos < m_Text.Length AndAlso (Char.IsDigit(m_Text(m_Pos)) OrElse m_Text(m_Pos) = "."c)
                    m_Pos += 1
                End While
                Return Double.Parse(m_Text.Substring(start, m_Pos - start), CultureInfo.InvariantCulture)
            End If
            If Char.IsLetter(c) Then
                Dim start As Integer = m_Pos
                While m_Pos < m_Text.Length AndAlso Char.IsLetter(m_Text(m_Pos))
                    m_Pos += 1
                End While
                Dim name As String = m_Text.Substring(start, m_Pos - start).ToUpperInvariant()
                ' Only SUM is recognised here; any other name throws, and Value then stores a
                ' blank cell, whereas the Infragistics calc engine provides a large library of
                ' formula functions.
                If name <> "SUM" OrElse Peek() <> "("c Then Throw New FormatException("Unknown function " & name)
                m_Pos += 1
                Dim total As Double = 0
                Do
                    If Peek() = "["c AndAlso m_Text.Substring(0, m_Text.IndexOf("]"c, m_Pos)).EndsWith("(*)") Then
                        total += ColumnSum(Reference())
                    Else
                        total += Expression()
                    End If
                    If Peek() = ","c Then m_Pos += 1 Else Exit Do
                Loop
                If Peek() = ")"c Then m_Pos += 1
                Return total
            End If
            Throw New FormatException("Bad formula " & m_Text)
        End Function

        ''' <summary>Reads [KEY] or [KEY(*)] and gives the column.</summary>
        Private Function Reference() As UltraGridColumn
            Dim close As Integer = m_Text.IndexOf("]"c, m_Pos)
            Dim key As String = m_Text.Substring(m_Pos + 1, close - m_Pos - 1)
            m_Pos = close + 1
            If key.EndsWith("(*)") Then key = key.Substring(0, key.Length - 3)
            Return m_Column.Band.Columns(key)
        End Function

        Private Function ToNumber(ByVal v As Object) As Double
            If v Is Nothing OrElse IsDBNull(v) Then Return 0
            Return Convert.ToDouble(v)
        End Function

        Private Function RowValue(ByVal column As UltraGridColumn) As Double
            If column Is m_Column Then Return ToNumber(m_Row.RawValue(column))
            Return ToNumber(m_Row.GetValue(column))
        End Function

        Private Function ColumnSum(ByVal column As UltraGridColumn) As Double
            Dim total As Double = 0
            If m_Sums.TryGetValue(column, total) Then Return total
            Dim self As Boolean = column Is m_Column
            For Each r As UltraGridRow In m_Grid.DataRows
                If m_Grid.IsShown(r) Then total += ToNumber(If(self, r.RawValue(column), r.GetValue(column)))
            Next
            m_Sums(column) = total
            Return total
        End Function
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinDataSource

    Public Class UltraDataSource
        Inherits Component
        Implements ISupportInitialize

        Public Sub New(ByVal container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace

Namespace Infragistics.Win.Misc

    Public Class UltraPopupControlContainer
        Inherits Component

        Public Sub New(ByVal container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub
    End Class

End Namespace

Namespace Infragistics.Win.SupportDialogs.FilterUIProvider

    Public Class UltraGridFilterUIProvider
        Inherits Component

        Public Sub New(ByVal container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub
    End Class

End Namespace
