' Plain stand-in for the Infragistics WinForms controls (a commercial suite that can't be had),
' written from the program's calls: the column chooser (a list of check boxes that show or
' hide the grid's columns).

Namespace Infragistics.Win.UltraWinGrid

    Public Class ColumnChooserDialog
        Inherits Form

        Friend Sub New(ByVal grid As UltraGrid)
            Text = "Column Chooser"
            FormBorderStyle = FormBorderStyle.SizableToolWindow
            StartPosition = FormStartPosition.Manual
            ShowInTaskbar = False
            Size = New Size(180, 260)
            ColumnChooserControl = New UltraGridColumnChooser(grid) With {.Dock = DockStyle.Fill}
            Controls.Add(ColumnChooserControl)
        End Sub

        Public ReadOnly Property ColumnChooserControl As UltraGridColumnChooser
    End Class

    Public Class UltraGridColumnChooser
        Inherits Control
        Private ReadOnly m_List As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True, .IntegralHeight = False}
        Private ReadOnly m_Columns As New List(Of UltraGridColumn)

        Friend Sub New(ByVal grid As UltraGrid)
            Controls.Add(m_List)
            For Each c As UltraGridColumn In grid.DisplayLayout.Band.Columns.Order
                If c.ExcludeFromColumnChooser <> ExcludeFromColumnChooser.True Then
                    m_Columns.Add(c)
                    m_List.Items.Add(c.Header.Caption, Not c.Hidden)
                End If
            Next
            AddHandler m_List.ItemCheck, AddressOf ItemCheck
        End Sub

        Private Sub ItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs)
            m_Columns(e.Index).Hidden = (e.NewValue <> CheckState.Checked)
        End Sub

        ''' <summary>
        ''' Neither property is read here: the list always keeps the grid's shown order and its own
        ''' look, whereas in Infragistics these properties change the chooser's order and
        ''' appearance.
        ''' </summary>
        Public Property ColumnDisplayOrder As ColumnDisplayOrder
        Public Property SyncLookWithSourceGrid As Boolean
        Public ReadOnly Property DisplayLayout As New UltraGridLayout(Nothing)
    End Class

End Namespace
