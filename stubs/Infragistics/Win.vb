' Plain stand-in for the Infragistics WinForms controls (a commercial suite that can't be had),
' written from the program's calls: the Infragistics.Win appearance types, value lists and
' UI elements. Appearance settings are stored and not drawn, except where a note says so.
Imports System.ComponentModel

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

    ''' <summary>Appearance settings: stored; TextHAlign, ForeColor and BackColor of cells are drawn.</summary>
    Public Class Appearance
        Private m_FontData As FontData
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

        Public ReadOnly Property FontData As FontData
            Get
                If m_FontData Is Nothing Then m_FontData = New FontData
                Return m_FontData
            End Get
        End Property

        ''' <summary>True once any font setting was made through FontData.</summary>
        Public ReadOnly Property HasFontData As Boolean
            Get
                Return m_FontData IsNot Nothing AndAlso m_FontData.IsSet
            End Get
        End Property
    End Class

    Public Class FontData
        Private m_Bold, m_Underline As DefaultableBoolean
        Private m_BoldAsString, m_Name As String
        Private m_Size As Single
        Friend IsSet As Boolean

        Public Property Bold As DefaultableBoolean
            Get
                Return m_Bold
            End Get
            Set(ByVal value As DefaultableBoolean)
                m_Bold = value : IsSet = True
            End Set
        End Property
        Public Property BoldAsString As String
            Get
                Return m_BoldAsString
            End Get
            Set(ByVal value As String)
                m_BoldAsString = value : IsSet = True
            End Set
        End Property
        Public Property Name As String
            Get
                Return m_Name
            End Get
            Set(ByVal value As String)
                m_Name = value : IsSet = True
            End Set
        End Property
        Public Property SizeInPoints As Single
            Get
                Return m_Size
            End Get
            Set(ByVal value As Single)
                m_Size = value : IsSet = True
            End Set
        End Property
        Public Property Underline As DefaultableBoolean
            Get
                Return m_Underline
            End Get
            Set(ByVal value As DefaultableBoolean)
                m_Underline = value : IsSet = True
            End Set
        End Property
    End Class

    ''' <summary>A list of data values with display texts, shown as a drop-down in a cell.</summary>
    Public Class ValueList
        Private ReadOnly m_Items As New ValueListItemsCollection
        Friend Key As String

        Public ReadOnly Property ValueListItems As ValueListItemsCollection
            Get
                Return m_Items
            End Get
        End Property

        ''' <summary>The display text of the item whose data value equals value, or Nothing.</summary>
        Friend Function DisplayTextOf(ByVal value As Object) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
            For Each item As ValueListItem In m_Items.Items
                If item.DataValue IsNot Nothing AndAlso item.DataValue.ToString = value.ToString Then Return item.DisplayText
            Next
            Return Nothing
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

    Public Class ValueListsCollection
        Private ReadOnly m_Lists As New List(Of ValueList)

        Default Public ReadOnly Property Item(ByVal key As String) As ValueList
            Get
                For Each vl As ValueList In m_Lists
                    If String.Equals(vl.Key, key, StringComparison.OrdinalIgnoreCase) Then Return vl
                Next
                Throw New ArgumentException("Key not found: " & key)
            End Get
        End Property

        Public Function Add(ByVal key As String) As ValueList
            If Exists(key) Then Throw New ArgumentException("Key already exists: " & key)
            Dim vl As New ValueList With {.Key = key}
            m_Lists.Add(vl)
            Return vl
        End Function

        Public Function Exists(ByVal key As String) As Boolean
            For Each vl As ValueList In m_Lists
                If String.Equals(vl.Key, key, StringComparison.OrdinalIgnoreCase) Then Return True
            Next
            Return False
        End Function
    End Class

    ''' <summary>A part of a control on the screen; the grid answers ElementFromPoint with these.</summary>
    Public Class UIElement
        Friend ParentElement As UIElement
        Friend Grid As UltraWinGrid.UltraGrid

        Friend Sub New(ByVal grid As UltraWinGrid.UltraGrid, ByVal parent As UIElement)
            Me.Grid = grid
            ParentElement = parent
        End Sub

        ''' <summary>The innermost element at the point (in grid client coordinates), or Nothing outside.</summary>
        Public Function ElementFromPoint(ByVal p As Point) As UIElement
            If Grid Is Nothing OrElse Not Grid.ClientRectangle.Contains(p) Then Return Nothing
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
