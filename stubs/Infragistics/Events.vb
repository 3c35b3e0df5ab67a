' Plain stand-in for the Infragistics WinForms controls (a commercial suite that can't be had),
' written from the program's calls: the arguments of the grid events the program handles.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinGrid

    Public Class InitializeLayoutEventArgs
        Inherits EventArgs
        Private ReadOnly m_Layout As UltraGridLayout

        Friend Sub New(ByVal layout As UltraGridLayout)
            m_Layout = layout
        End Sub

        Public ReadOnly Property Layout As UltraGridLayout
            Get
                Return m_Layout
            End Get
        End Property
    End Class

    Public Class InitializeRowEventArgs
        Inherits EventArgs
        Private ReadOnly m_Row As UltraGridRow

        Friend Sub New(ByVal row As UltraGridRow)
            m_Row = row
        End Sub

        Public ReadOnly Property Row As UltraGridRow
            Get
                Return m_Row
            End Get
        End Property
    End Class

    Public Class CancelableCellEventArgs
        Inherits CancelEventArgs
        Private ReadOnly m_Cell As UltraGridCell

        Friend Sub New(ByVal cell As UltraGridCell)
            m_Cell = cell
        End Sub

        Public ReadOnly Property Cell As UltraGridCell
            Get
                Return m_Cell
            End Get
        End Property
    End Class

    Public Class ClickCellEventArgs
        Inherits EventArgs
        Private ReadOnly m_Cell As UltraGridCell

        Friend Sub New(ByVal cell As UltraGridCell)
            m_Cell = cell
        End Sub

        Public ReadOnly Property Cell As UltraGridCell
            Get
                Return m_Cell
            End Get
        End Property
    End Class

    Public Class BeforeExitEditModeEventArgs
        Inherits EventArgs
    End Class

    Public Class AfterRowFilterChangedEventArgs
        Inherits EventArgs
    End Class

    Public Class BeforeColumnChooserDisplayedEventArgs
        Inherits EventArgs
        Private ReadOnly m_Dialog As ColumnChooserDialog

        Friend Sub New(ByVal dialog As ColumnChooserDialog)
            m_Dialog = dialog
        End Sub

        Public ReadOnly Property Dialog As ColumnChooserDialog
            Get
                Return m_Dialog
            End Get
        End Property
    End Class

End Namespace
