' Plain stand-in for the Infragistics WinForms controls (a commercial suite that can't be had),
' written from the program's calls: the Infragistics.Win appearance types, value lists and
' UI elements. Appearance settings are stored; the grid and printing draw with a few of them.
Imports System.Collections.ObjectModel

Namespace Infragistics.Win

    Public Enum DefaultableBoolean
        [Default] = 0
        [True] = 1
        [False] = 2
    End Enum

    Public Enum Alpha
        [Default] = 0
        Transparent = 1
        UseAlphaLevel = 2
    End Enum

    Public Enum GradientStyle
        [Default] = 0
        Vertical = 1
        ForwardDiagonal = 2
    End Enum

    Public Enum HAlign
        [Default] = 0
        Center = 2
        Right = 3
    End Enum

    Public Enum VAlign
        [Default] = 0
        Middle = 2
    End Enum

    Public Enum HeaderStyle
        [Default] = 0
        Standard = 1
        WindowsXPCommand = 2
        WindowsVista = 3
        Office2007 = 4
    End Enum

    Public Enum UIElementBorderStyle
        [Default] = 0
        None = 1
        Raised = 2
    End Enum

    Public Enum ColorRenderMode
        [Default] = 0
        Color = 1
    End Enum

    ''' <summary>Appearance settings: stored; what the grid and the print page draw with is read where they draw.</summary>
    Public Class Appearance
        Public Property BackColor As Color = Color.Empty
        Public Property BackColor2 As Color = Color.Empty
        Public Property BackGradientStyle As GradientStyle
        Public Property BorderAlpha As Alpha
        Public Property BorderColor As Color = Color.Empty
        Public Property BorderColor2 As Color = Color.Empty
        Public Property Cursor As Cursor
        Public Property ForeColor As Color = Color.Empty
        Public Property StyleLibraryName As String = ""
        Public Property TextHAlign As HAlign
        Public Property TextHAlignAsString As String = ""
        Public Property TextVAlign As VAlign
        Public Property TextVAlignAsString As String = ""
        Public Property ThemedElementAlpha As Alpha

        Public ReadOnly Property FontData As New FontData

        ''' <summary>True when any FontData setting differs from its default.</summary>
        Public ReadOnly Property HasFontData As Boolean
            Get
                Return FontData.IsSet
            End Get
        End Property
    End Class

    Public Class FontData
        Public Property Bold As DefaultableBoolean
        Public Property BoldAsString As String
        Public Property Name As String
        Public Property SizeInPoints As Single
        Public Property Underline As DefaultableBoolean

        Friend ReadOnly Property IsSet As Boolean
            Get
                Return Bold <> DefaultableBoolean.Default OrElse Underline <> DefaultableBoolean.Default OrElse BoldAsString IsNot Nothing OrElse Name IsNot Nothing OrElse SizeInPoints <> 0
            End Get
        End Property
    End Class

    ''' <summary>A list of data values with display texts, shown as a drop-down in a cell.</summary>
    Public Class ValueList
        Friend Key As String

        Public ReadOnly Property ValueListItems As New ValueListItemsCollection

        ''' <summary>The display text of the item whose data value equals value, or Nothing.</summary>
        Friend Function DisplayTextOf(ByVal value As Object) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
            Dim found As ValueListItem = ValueListItems.Items.Find(Function(item) item.DataValue IsNot Nothing AndAlso item.DataValue.ToString = value.ToString)
            Return If(found Is Nothing, Nothing, found.DisplayText)
        End Function
    End Class

    Public Class ValueListItemsCollection
        Friend ReadOnly Items As New List(Of ValueListItem)

        Public Function Insert(ByVal index As Integer, ByVal dataValue As Object, ByVal displayText As String) As ValueListItem
            Dim item As New ValueListItem With {.DataValue = dataValue, .DisplayText = displayText}
            Items.Insert(Math.Max(0, Math.Min(index, Items.Count)), item)
            Return item
        End Function
    End Class

    Public Class ValueListItem
        Friend DataValue As Object
        Friend DisplayText As String

        Public Overrides Function ToString() As String
            Return DisplayText
        End Function
    End Class

    ''' <summary>The layout's value lists by key (any case); a missing key throws.</summary>
    Public Class ValueListsCollection
        Inherits KeyedCollection(Of String, ValueList)

        Friend Sub New()
            MyBase.New(StringComparer.OrdinalIgnoreCase)
        End Sub

        Protected Overrides Function GetKeyForItem(ByVal item As ValueList) As String
            Return item.Key
        End Function

        Public Overloads Function Add(ByVal key As String) As ValueList
            Dim vl As New ValueList With {.Key = key}
            Add(vl)
            Return vl
        End Function

        Public Function Exists(ByVal key As String) As Boolean
            Return Contains(key)
        End Function
    End Class

    ''' <summary>A part of a control on the screen; the grid answers ElementFromPoint with these.</summary>
    Public Class UIElement
        Friend ReadOnly ParentElement As UIElement
        Friend ReadOnly Grid As UltraWinGrid.UltraGrid

        Friend Sub New(ByVal grid As UltraWinGrid.UltraGrid, ByVal parent As UIElement)
            Me.Grid = grid
            ParentElement = parent
        End Sub

        ''' <summary>The innermost element at the point (in grid client coordinates), or Nothing outside.</summary>
        Public Function ElementFromPoint(ByVal p As Point) As UIElement
            If Not Grid.ClientRectangle.Contains(p) Then Return Nothing
            Dim header As UltraWinGrid.ColumnHeader = Grid.HeaderAt(p)
            If header IsNot Nothing Then Return New UltraWinGrid.HeaderUIElement(Grid, Me, header)
            Return Me
        End Function

        ''' <summary>This element or the nearest parent of exactly the given type.</summary>
        Public Function GetAncestor(ByVal type As Type) As UIElement
            Dim el As UIElement = Me
            While el IsNot Nothing
                If el.GetType Is type Then Return el
                el = el.ParentElement
            End While
            Return Nothing
        End Function
    End Class

End Namespace
