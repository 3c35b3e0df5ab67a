' Plain stand-in for the Infragistics WinForms controls (a commercial suite that can't be had),
' written from the program's calls: the print document, the print preview of a grid and the
' settings the InitializePrintPreview handler makes. Compile surface only for now: PrintPreview
' raises InitializePrintPreview with a print layout of its own and shows nothing yet.
' What a printer needs to read from the grid: grid.VisibleColumns(layout) and
' grid.GetLines(layout, True) with grid.CellTexts(line, columns) (UltraGrid.vb).
Imports System.ComponentModel
Imports System.Drawing.Printing

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGrid
        Public Event InitializePrintPreview(ByVal sender As Object, ByVal e As CancelablePrintPreviewEventArgs)

        ''' <summary>Raises InitializePrintPreview with a copy of the layout to print.</summary>
        Public Sub PrintPreview(ByVal layout As UltraGridLayout, ByVal document As Printing.UltraPrintDocument)
            Dim e As New CancelablePrintPreviewEventArgs(layout.Clone(), document)
            RaiseEvent InitializePrintPreview(Me, e)
        End Sub
    End Class

    Public Class CancelablePrintPreviewEventArgs
        Inherits CancelEventArgs
        Private ReadOnly m_Layout As UltraGridLayout
        Private ReadOnly m_Document As PrintDocument
        Private ReadOnly m_PageInfo As New LogicalPageLayoutInfo
        Private ReadOnly m_Settings As New PrintPreviewSettings

        Friend Sub New(ByVal layout As UltraGridLayout, ByVal document As PrintDocument)
            m_Layout = layout
            m_Document = document
        End Sub

        Public ReadOnly Property PrintLayout As UltraGridLayout
            Get
                Return m_Layout
            End Get
        End Property

        Public ReadOnly Property PrintDocument As PrintDocument
            Get
                Return m_Document
            End Get
        End Property

        Public ReadOnly Property DefaultLogicalPageLayoutInfo As LogicalPageLayoutInfo
            Get
                Return m_PageInfo
            End Get
        End Property

        Public ReadOnly Property PrintPreviewSettings As PrintPreviewSettings
            Get
                Return m_Settings
            End Get
        End Property
    End Class

    Public Class LogicalPageLayoutInfo
        Public Property FitWidthToPages As Integer
        Public Property PageHeader As String = ""
        Public Property PageHeaderAppearance As Appearance = New Appearance
        Public Property PageHeaderHeight As Integer
    End Class

    Public Class PrintPreviewSettings
        Public Property DialogCaption As String = ""
        Public Property DialogHeight As Integer
        Public Property DialogWidth As Integer
        Public Property Zoom As Double
    End Class

End Namespace

Namespace Infragistics.Win.Printing

    ''' <summary>A print document with a header, a footer and page settings.</summary>
    Public Class UltraPrintDocument
        Inherits PrintDocument
        Private ReadOnly m_Header As New PageSection
        Private ReadOnly m_Footer As New PageSection
        Private ReadOnly m_Page As New PageArea
        Private ReadOnly m_PageBody As New PageArea

        Public Sub New(ByVal container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Property Appearance As Appearance = New Appearance
        Public Property PrintColorStyle As ColorRenderMode

        Public ReadOnly Property Header As PageSection
            Get
                Return m_Header
            End Get
        End Property

        Public ReadOnly Property Footer As PageSection
            Get
                Return m_Footer
            End Get
        End Property

        Public ReadOnly Property Page As PageArea
            Get
                Return m_Page
            End Get
        End Property

        Public ReadOnly Property PageBody As PageArea
            Get
                Return m_PageBody
            End Get
        End Property
    End Class

    ''' <summary>Page header or footer: texts at the left, centre and right ("[Page #]" and the like are tokens).</summary>
    Public Class PageSection
        Public Property BorderSides As Border3DSide
        Public Property BorderStyle As UIElementBorderStyle
        Public Property ReverseTextOnEvenPages As Boolean
        Public Property TextCenter As String = ""
        Public Property TextLeft As String = ""
        Public Property TextRight As String = ""
    End Class

    Public Class PageArea
        Private ReadOnly m_Margins As New Spacing
        Private ReadOnly m_Padding As New Spacing

        Public Property Appearance As Appearance = New Appearance
        Public Property BorderStyle As UIElementBorderStyle

        Public ReadOnly Property Margins As Spacing
            Get
                Return m_Margins
            End Get
        End Property

        Public ReadOnly Property Padding As Spacing
            Get
                Return m_Padding
            End Get
        End Property
    End Class

    Public Class Spacing
        Public Property Left As Integer
        Public Property Right As Integer
        Public Property Top As Integer
        Public Property Bottom As Integer
    End Class

    Public Class UltraPrintPreviewDialog
        Inherits Component

        Public Sub New(ByVal container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Property Name As String
    End Class

End Namespace
