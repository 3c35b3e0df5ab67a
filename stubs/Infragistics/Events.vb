' Plain stand-in for the Infragistics WinForms controls (a commercial suite that can't be had),
' written from the program's calls: the arguments of the grid events the program handles.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinGrid

    Public Class InitializeLayoutEventArgs
        Inherits EventArgs

        Friend Sub New(ByVal layout As UltraGridLayout)
            Me.Layout = layout
        End Sub

        Public ReadOnly Property Layout As UltraGridLayout
    End Class

    Public Class InitializeRowEventArgs
        Inherits EventArgs

        Friend Sub New(ByVal row As UltraGridRow)
            Me.Row = row
        End Sub

        Public ReadOnly Property Row As UltraGridRow
    End Class

    Public Class CancelableCellEventArgs
        Inherits CancelEventArgs

        Friend Sub New(ByVal cell As UltraGridCell)
            Me.Cell = cell
        End Sub

        Public ReadOnly Property Cell As UltraGridCell
    End Class

    Public Class ClickCellEventArgs
        Inherits EventArgs
    End Class

    Public Class BeforeExitEditModeEventArgs
        Inherits EventArgs
    End Class

    Public Class AfterRowFilterChangedEventArgs
        Inherits EventArgs
    End Class

    Public Class BeforeColumnChooserDisplayedEventArgs
        Inherits EventArgs

        Friend Sub New(ByVal dialog As ColumnChooserDialog)
            Me.Dialog = dialog
        End Sub

        Public ReadOnly Property Dialog As ColumnChooserDialog
    End Class

End Namespace
