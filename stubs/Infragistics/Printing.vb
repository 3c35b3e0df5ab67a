' Plain stand-in for the Infragistics WinForms controls (a commercial suite that can't be had),
' written from the program's calls: the print document, the print preview of a grid and the
' settings the InitializePrintPreview handler makes. PrintPreview raises InitializePrintPreview
' with a print layout of its own, then shows WinForms' PrintPreviewDialog over the print document,
' which draws the grid's lines (GridSheet, also used by the exporters) under the header, the page
' header and above the footer. Like any print preview it needs a printer (Mono: a CUPS queue).
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports Infragistics.Win.UltraWinGrid

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGrid
        Public Event InitializePrintPreview(ByVal sender As Object, ByVal e As CancelablePrintPreviewEventArgs)

        ''' <summary>Raises InitializePrintPreview with a copy of the layout to print, then previews the grid printed with that layout.</summary>
        Public Sub PrintPreview(ByVal layout As UltraGridLayout, ByVal document As Printing.UltraPrintDocument)
            Dim e As New CancelablePrintPreviewEventArgs(layout.Clone(), document)
            RaiseEvent InitializePrintPreview(Me, e)
            If e.Cancel Then Return
            document.Sheet = New GridSheet(Me, e.PrintLayout)
            document.PageLayout = e.DefaultLogicalPageLayoutInfo
            Using dlg As New PrintPreviewDialog
                Dim settings As PrintPreviewSettings = e.PrintPreviewSettings
                If settings.DialogCaption <> "" Then dlg.Text = settings.DialogCaption
                If settings.DialogWidth > 0 AndAlso settings.DialogHeight > 0 Then dlg.Size = New Size(settings.DialogWidth, settings.DialogHeight)
                If settings.Zoom > 0 Then dlg.PrintPreviewControl.AutoZoom = False : dlg.PrintPreviewControl.Zoom = settings.Zoom
                dlg.Document = document
                dlg.ShowDialog()
            End Using
        End Sub
    End Class

    ''' <summary>Draws text and rules on a page; places and sizes are in points.</summary>
    Friend Interface ISheetSurface
        Sub Text(ByVal text As String, ByVal box As RectangleF, ByVal size As Single, ByVal bold As Boolean, ByVal align As HAlign, ByVal color As Color)
        Sub Rule(ByVal x1 As Single, ByVal y As Single, ByVal x2 As Single)
    End Interface

    ''' <summary>
    ''' The grid as the exporters and the print document put it out: the captions of the visible
    ''' columns and the lines shown with a layout (a group-by row or summary caption has one text).
    ''' </summary>
    Friend Class GridSheet
        Friend ReadOnly Captions As String()
        Friend ReadOnly Widths As Single()
        Friend ReadOnly Aligns As HAlign()
        Friend ReadOnly Numeric As Boolean()
        Friend ReadOnly Kinds As New List(Of GridLineKind)
        Friend ReadOnly Texts As New List(Of String())

        Friend Sub New(ByVal grid As UltraGrid, ByVal layout As UltraGridLayout)
            Dim cols As List(Of UltraGridColumn) = grid.VisibleColumns(layout)
            Captions = cols.Select(Function(c) c.Header.Caption).ToArray()
            Widths = cols.Select(Function(c) c.Width * 0.75F).ToArray()
            Aligns = cols.Select(Function(c) c.CellAppearance.TextHAlign).ToArray()
            Numeric = cols.Select(Function(c) Type.GetTypeCode(c.DataType) >= TypeCode.SByte AndAlso Type.GetTypeCode(c.DataType) <= TypeCode.Decimal).ToArray()
            For Each line As GridLine In grid.GetLines(layout, True)
                Kinds.Add(line.Kind)
                Texts.Add(If(line.Caption IsNot Nothing, {line.Caption}, grid.CellTexts(line, cols)))
            Next
        End Sub

        ''' <summary>
        ''' Draws the captions and the lines from first on that fit into area (at least one), the
        ''' columns scaled down to the area's width; returns the first line left over.
        ''' </summary>
        Friend Function DrawPage(ByVal surface As ISheetSurface, ByVal area As RectangleF, ByVal first As Integer) As Integer
            Dim scale As Single = Math.Min(1, area.Width / Math.Max(1, Widths.Sum()))
            Dim size As Single = Math.Max(4, 8.25F * scale), h As Single = size * 1.6F
            Dim y As Single = area.Top
            DrawCells(surface, Captions, area.Left, y, h, scale, size, True, HAlign.Default)
            y += h
            surface.Rule(area.Left, y, area.Left + Widths.Sum() * scale)
            Dim i As Integer = first
            Do While i < Texts.Count AndAlso (i = first OrElse y + h <= area.Bottom)
                Select Case Kinds(i)
                    Case GridLineKind.Data : DrawCells(surface, Texts(i), area.Left, y, h, scale, size, False, HAlign.Default)
                    Case GridLineKind.Summary : DrawCells(surface, Texts(i), area.Left, y, h, scale, size, True, HAlign.Right)
                    Case Else : surface.Text(Texts(i)(0), New RectangleF(area.Left, y, area.Width, h), size, True, HAlign.Default, Color.Black)
                End Select
                y += h
                i += 1
            Loop
            Return i
        End Function

        Private Sub DrawCells(ByVal surface As ISheetSurface, ByVal texts As String(), ByVal x As Single, ByVal y As Single, ByVal h As Single, ByVal scale As Single, ByVal size As Single, ByVal bold As Boolean, ByVal align As HAlign)
            For c As Integer = 0 To texts.Length - 1
                Dim w As Single = Widths(c) * scale
                surface.Text(texts(c), New RectangleF(x + 2, y, w - 4, h), size, bold, If(align = HAlign.Default, Aligns(c), align), Color.Black)
                x += w
            Next
        End Sub
    End Class

    Public Class CancelablePrintPreviewEventArgs
        Inherits CancelEventArgs

        Friend Sub New(ByVal layout As UltraGridLayout, ByVal document As PrintDocument)
            PrintLayout = layout
            Me.PrintDocument = document
        End Sub

        Public ReadOnly Property PrintLayout As UltraGridLayout
        Public ReadOnly Property PrintDocument As PrintDocument
        Public ReadOnly Property DefaultLogicalPageLayoutInfo As New LogicalPageLayoutInfo
        Public ReadOnly Property PrintPreviewSettings As New PrintPreviewSettings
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

    ''' <summary>A print document with a header, a footer and page settings; prints the grid's lines set by PrintPreview.</summary>
    Public Class UltraPrintDocument
        Inherits PrintDocument
        Private m_PageNumber, m_NextLine As Integer
        Friend Sheet As GridSheet
        Friend PageLayout As LogicalPageLayoutInfo

        Public Sub New(ByVal container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Property Appearance As Appearance = New Appearance
        Public Property PrintColorStyle As ColorRenderMode
        Public ReadOnly Property Header As New PageSection
        Public ReadOnly Property Footer As New PageSection
        Public ReadOnly Property Page As New PageArea
        Public ReadOnly Property PageBody As New PageArea

        Protected Overrides Sub OnBeginPrint(ByVal e As PrintEventArgs)
            m_PageNumber = 0 : m_NextLine = 0
            MyBase.OnBeginPrint(e)
        End Sub

        ''' <summary>Draws the header (with a rule under it), the page header, the grid's lines that fit and the footer.</summary>
        Protected Overrides Sub OnPrintPage(ByVal e As PrintPageEventArgs)
            MyBase.OnPrintPage(e)
            m_PageNumber += 1
            Dim surface As New GraphicsSurface(e.Graphics, If(PageBody.Appearance.FontData.Name, "Microsoft Sans Serif"))
            Dim m As Rectangle = e.MarginBounds
            Dim area As New RectangleF((m.Left + Page.Padding.Left) * 0.72F, (m.Top + Page.Padding.Top) * 0.72F, (m.Width - Page.Padding.Left - Page.Padding.Right) * 0.72F, (m.Height - Page.Padding.Top - Page.Padding.Bottom) * 0.72F)
            Dim h As Single = 14
            DrawSection(surface, Header, New RectangleF(area.Left, area.Top, area.Width, h))
            If (Header.BorderSides And Border3DSide.Bottom) <> 0 Then surface.Rule(area.Left, area.Top + h, area.Right)
            DrawSection(surface, Footer, New RectangleF(area.Left, area.Bottom - h, area.Width, h))
            area = New RectangleF(area.Left, area.Top + h + PageBody.Margins.Top, area.Width, area.Height - 2 * h - PageBody.Margins.Top - PageBody.Margins.Bottom)
            If PageLayout IsNot Nothing AndAlso PageLayout.PageHeader <> "" Then
                Dim a As Appearance = PageLayout.PageHeaderAppearance
                Dim ph As Single = Math.Max(PageLayout.PageHeaderHeight * 0.72F, 16)
                surface.Text(PageLayout.PageHeader, New RectangleF(area.Left, area.Top, area.Width, ph), If(a.FontData.SizeInPoints > 0, a.FontData.SizeInPoints, 10), a.FontData.Bold = DefaultableBoolean.True, a.TextHAlign, If(a.ForeColor.IsEmpty, Color.Black, a.ForeColor))
                area = New RectangleF(area.Left, area.Top + ph, area.Width, area.Height - ph)
            End If
            If Sheet IsNot Nothing Then m_NextLine = Sheet.DrawPage(surface, area, m_NextLine)
            e.HasMorePages = Sheet IsNot Nothing AndAlso m_NextLine < Sheet.Texts.Count
        End Sub

        ''' <summary>The left, centre and right texts with their tokens filled in; left and right swap on even pages if asked.</summary>
        Private Sub DrawSection(ByVal surface As ISheetSurface, ByVal section As PageSection, ByVal box As RectangleF)
            Dim swap As Boolean = section.ReverseTextOnEvenPages AndAlso m_PageNumber Mod 2 = 0
            surface.Text(Expand(If(swap, section.TextRight, section.TextLeft)), box, 8, False, HAlign.Default, Color.Black)
            surface.Text(Expand(section.TextCenter), box, 8, False, HAlign.Center, Color.Black)
            surface.Text(Expand(If(swap, section.TextLeft, section.TextRight)), box, 8, False, HAlign.Right, Color.Black)
        End Sub

        Private Function Expand(ByVal text As String) As String
            Return text.Replace("[User Name]", Environment.UserName).Replace("[Date Printed]", Date.Now.ToShortDateString()).Replace("[Time Printed]", Date.Now.ToShortTimeString()).Replace("[Page #]", CStr(m_PageNumber))
        End Function
    End Class

    ''' <summary>Draws on a print page; the page's units are hundredths of an inch.</summary>
    Friend Class GraphicsSurface
        Implements ISheetSurface
        Private ReadOnly m_Graphics As Graphics
        Private ReadOnly m_FontName As String

        Friend Sub New(ByVal g As Graphics, ByVal fontName As String)
            m_Graphics = g
            m_FontName = fontName
        End Sub

        Public Sub Text(ByVal text As String, ByVal box As RectangleF, ByVal size As Single, ByVal bold As Boolean, ByVal align As HAlign, ByVal color As Color) Implements ISheetSurface.Text
            If text = "" Then Return
            Using f As New Font(m_FontName, size, If(bold, FontStyle.Bold, FontStyle.Regular), GraphicsUnit.Point), b As New SolidBrush(color), sf As New StringFormat(StringFormatFlags.NoWrap)
                sf.LineAlignment = StringAlignment.Center
                sf.Alignment = If(align = HAlign.Right, StringAlignment.Far, If(align = HAlign.Center, StringAlignment.Center, StringAlignment.Near))
                sf.Trimming = StringTrimming.EllipsisCharacter
                m_Graphics.DrawString(text, f, b, New RectangleF(box.X / 0.72F, box.Y / 0.72F, box.Width / 0.72F, box.Height / 0.72F), sf)
            End Using
        End Sub

        Public Sub Rule(ByVal x1 As Single, ByVal y As Single, ByVal x2 As Single) Implements ISheetSurface.Rule
            m_Graphics.DrawLine(Pens.Black, x1 / 0.72F, y / 0.72F, x2 / 0.72F, y / 0.72F)
        End Sub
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
        Public Property Appearance As Appearance = New Appearance
        Public Property BorderStyle As UIElementBorderStyle
        Public ReadOnly Property Margins As New Spacing
        Public ReadOnly Property Padding As New Spacing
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
