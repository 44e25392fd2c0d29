' Stand-in for the third-party reporting library that part 002 is written on: no registry serves it.
' The document: page settings and layouts, a plain top-to-bottom layout of the body into pages, and
' the painting of a page that the preview, the printer and the exporters share.
Imports System.Drawing.Printing

Namespace C1Preview

    Public Class C1PageSettings
        ' Paper sizes in millimetres, portrait.
        Private Shared ReadOnly Papers As New Dictionary(Of PaperKind, SizeF) From {
            {PaperKind.A3, New SizeF(297, 420)}, {PaperKind.A4, New SizeF(210, 297)}, {PaperKind.A5, New SizeF(148, 210)},
            {PaperKind.B5, New SizeF(182, 257)}, {PaperKind.Letter, New SizeF(215.9, 279.4)}, {PaperKind.Legal, New SizeF(215.9, 355.6)},
            {PaperKind.Executive, New SizeF(184.15, 266.7)}, {PaperKind.Tabloid, New SizeF(279.4, 431.8)}}
        Public Property Color As Boolean = True
        Public Property Landscape As Boolean
        Public Property PaperKind As PaperKind = PaperKind.A4
        Public Property LeftMargin As Unit = New Unit(1, UnitTypeEnum.Inch)
        Public Property TopMargin As Unit = New Unit(1, UnitTypeEnum.Inch)
        Public Property RightMargin As Unit = New Unit(1, UnitTypeEnum.Inch)
        Public Property BottomMargin As Unit = New Unit(1, UnitTypeEnum.Inch)

        Private Function Paper() As SizeF
            Dim size As SizeF
            ' Paper kinds missing from this table fall back to A4 in this stub. The library's page
            ' settings are not limited to these eight sizes.
            If Not Papers.TryGetValue(PaperKind, size) Then size = Papers(PaperKind.A4)
            Return If(Landscape, New SizeF(size.Height, size.Width), size)
        End Function

        ''' <summary>The paper's width for its kind and orientation.</summary>
        Public ReadOnly Property Width() As Unit
            Get
                Return New Unit(Paper().Width, UnitTypeEnum.Millimeter)
            End Get
        End Property

        Friend ReadOnly Property Height() As Unit
            Get
                Return New Unit(Paper().Height, UnitTypeEnum.Millimeter)
            End Get
        End Property

        Friend Function Clone() As C1PageSettings
            Return CType(MemberwiseClone(), C1PageSettings)
        End Function
    End Class

    ''' <summary>
    ''' This class is empty in the stub, and Generate lays out a single column whatever Columns
    ''' holds. The library's column definitions carry a width and spacing, and its layout flows the
    ''' body into as many columns as the layout defines.
    ''' </summary>
    Public Class ColumnDef
    End Class

    Public Class ColumnDefCollection
        Inherits System.Collections.ObjectModel.Collection(Of ColumnDef)

        Public Overloads Function Add() As ColumnDef
            Dim column As New ColumnDef
            MyBase.Add(column)
            Return column
        End Function
    End Class

    Public Class PageLayout
        Public Property PageSettings As New C1PageSettings
        Public Property PageHeader As RenderObject
        Public Property PageFooter As RenderObject
        Public Property Columns As New ColumnDefCollection

        Public Function Clone() As PageLayout
            Dim copy As New PageLayout With {.PageSettings = PageSettings.Clone(), .PageHeader = PageHeader, .PageFooter = PageFooter}
            For Each column As ColumnDef In Columns
                copy.Columns.Add(column)
            Next
            Return copy
        End Function
    End Class

    ''' <summary>
    ''' This stub keeps only a default layout. The library's PageLayouts also holds separate layouts
    ''' for the first page and for even and odd pages.
    ''' </summary>
    Public Class PageLayouts
        Public Property [Default] As New PageLayout
        Public Property PrintHeaderOnFirstPage As Boolean = True
        Public Property PrintFooterOnFirstPage As Boolean = True
    End Class

    ''' <summary>A page layout that comes into force before a render object.</summary>
    Public MustInherit Class LayoutChangeBase
        Public Property PageLayout As PageLayout

        Protected Sub New(ByVal layout As PageLayout)
            PageLayout = layout
        End Sub
    End Class

    ''' <summary>The layout starts a new page.</summary>
    Public Class LayoutChangeNewPage
        Inherits LayoutChangeBase
        Public Property Nested As Boolean

        Public Sub New(ByVal layout As PageLayout)
            MyBase.New(layout)
        End Sub
    End Class

    ''' <summary>The layout comes into force from the next page on, or from this one while it is empty.</summary>
    Public Class LayoutChangeNoBreak
        Inherits LayoutChangeBase

        Public Sub New(ByVal layout As PageLayout)
            MyBase.New(layout)
        End Sub
    End Class

    Public Class OutlineNode
        Public Property Text As String
        Public Property Location As RenderObject

        Public Sub New(ByVal text As String, ByVal location As RenderObject)
            Me.Text = text
            Me.Location = location
        End Sub
    End Class

    Public Class OutlineNodeCollection
        Inherits System.Collections.ObjectModel.Collection(Of OutlineNode)
    End Class

    Friend Class Page
        Public Layout As PageLayout
        Public Width As Double
        Public Height As Double
        Public ReadOnly Fragments As New List(Of RenderFragment)
    End Class

    Public Class C1PrintDocument
        Implements IDisposable
        Private ReadOnly m_Style As New Style
        Private ReadOnly m_Body As RenderArea
        Private ReadOnly m_Outlines As New OutlineNodeCollection
        Private m_PageLayout As PageLayout
        Private m_BusyState As BusyStateEnum
        Private m_Generated As Boolean
        Friend ReadOnly Pages As New List(Of Page)
        ' Layout state while generating, in twips.
        Private m_Pending As PageLayout
        Private m_Y, m_Top, m_Bottom As Double
        Private m_PageUsed As Boolean

        Public Shared Property UsePrinterForDefaultPageSettings As Boolean
        Public Shared Property MeasurementDevice As MeasurementDeviceEnum
        Public Property PageLayouts As New PageLayouts
        Public Property AllowNonReflowableDocs As Boolean
        Public Property TagOpenParen As String = "["
        Public Property TagCloseParen As String = "]"
        Public Property ResolvedUnit As UnitTypeEnum = UnitTypeEnum.Twips
        Public Property DefaultUnit As UnitTypeEnum = UnitTypeEnum.Twips

        Public Event BusyStateChanged(ByVal sender As Object, ByVal e As EventArgs)

        Public Sub New()
            m_Body = New RenderArea(Me)
        End Sub

        Public ReadOnly Property Style() As Style
            Get
                Return m_Style
            End Get
        End Property

        Public ReadOnly Property Body() As RenderArea
            Get
                Return m_Body
            End Get
        End Property

        Public ReadOnly Property Outlines() As OutlineNodeCollection
            Get
                Return m_Outlines
            End Get
        End Property

        ''' <summary>The layout in force: the default one, but for a layout change while generating.</summary>
        Public Property PageLayout() As PageLayout
            Get
                Return If(m_PageLayout, PageLayouts.Default)
            End Get
            Set(ByVal value As PageLayout)
                m_PageLayout = value
            End Set
        End Property

        Public ReadOnly Property BusyState() As BusyStateEnum
            Get
                Return m_BusyState
            End Get
        End Property

        Friend ReadOnly Property IsGenerated() As Boolean
            Get
                Return m_Generated
            End Get
        End Property

        Friend Sub BodyChanged()
            m_Generated = False
        End Sub

        Private Shared Function Twips(ByVal u As Unit) As Double
            Return u.ConvertUnit(UnitTypeEnum.Twips)
        End Function

        ''' <summary>The width between the margins of the layout in force, in twips.</summary>
        Friend ReadOnly Property BodyWidth() As Double
            Get
                With PageLayout.PageSettings
                    Return Twips(.Width) - Twips(.LeftMargin) - Twips(.RightMargin)
                End With
            End Get
        End Property

        Private Sub SetBusy(ByVal state As BusyStateEnum)
            m_BusyState = state
            RaiseEvent BusyStateChanged(Me, EventArgs.Empty)
        End Sub

        Public Sub StartDoc()
            m_Body.Children.Clear()
        End Sub

        Public Sub RenderBlock(ByVal ro As RenderObject)
            m_Body.Children.Add(ro)
        End Sub

        Public Sub EndDoc()
            Generate()
        End Sub

        ''' <summary>Lays the body out into pages, giving every object laid out its fragments.</summary>
        Public Sub Generate()
            SetBusy(BusyStateEnum.Busy)
            Try
                For Each p As Page In Pages
                    For Each f As RenderFragment In p.Fragments
                        If f.RenderObject IsNot Nothing Then f.RenderObject.Fragments.Clear()
                    Next
                Next
                Pages.Clear()
                m_PageLayout = Nothing
                NewPage()
                Flow(m_Body.Children, Twips(PageLayout.PageSettings.LeftMargin), BodyWidth)
                m_Generated = True
            Finally
                m_PageLayout = Nothing
                SetBusy(BusyStateEnum.Ready)
            End Try
        End Sub

        Private Sub NewPage()
            If m_Pending IsNot Nothing Then m_PageLayout = m_Pending
            m_Pending = Nothing
            Dim layout As PageLayout = PageLayout
            Dim ps As C1PageSettings = layout.PageSettings
            Pages.Add(New Page With {.Layout = layout, .Width = Twips(ps.Width), .Height = Twips(ps.Height)})
            m_PageUsed = False
            m_Top = Twips(ps.TopMargin)
            m_Bottom = Twips(ps.Height) - Twips(ps.BottomMargin)
            Dim first As Boolean = Pages.Count = 1
            If layout.PageHeader IsNot Nothing AndAlso (Not first OrElse PageLayouts.PrintHeaderOnFirstPage) Then
                Dim h As Double = layout.PageHeader.Measure(BodyWidth, DefaultUnit).Height
                Place(layout.PageHeader, Twips(ps.LeftMargin), m_Top, BodyWidth, h)
                m_Top += h
            End If
            If layout.PageFooter IsNot Nothing AndAlso (Not first OrElse PageLayouts.PrintFooterOnFirstPage) Then
                Dim h As Double = layout.PageFooter.Measure(BodyWidth, DefaultUnit).Height
                m_Bottom -= h
                Place(layout.PageFooter, Twips(ps.LeftMargin), m_Bottom, BodyWidth, h)
            End If
            m_Y = m_Top
        End Sub

        ''' <summary>Drops the last page while nothing of the body stands on it.</summary>
        Private Sub DropUnusedPage()
            Dim p As Page = Pages(Pages.Count - 1)
            For Each f As RenderFragment In p.Fragments
                f.RenderObject.Fragments.Remove(f)
            Next
            Pages.Remove(p)
        End Sub

        Private Sub Flow(ByVal children As IEnumerable(Of RenderObject), ByVal x As Double, ByVal width As Double)
            For Each ro As RenderObject In children
                Dim change As LayoutChangeBase = ro.LayoutChangeBefore
                ' A layout change starts a new page if it says so; else it waits for the next page,
                ' unless nothing of the body stands on this one yet.
                If change IsNot Nothing Then
                    m_Pending = change.PageLayout
                    Dim renew As Boolean = TypeOf change Is LayoutChangeNewPage OrElse Not m_PageUsed
                    If Not m_PageUsed Then DropUnusedPage()
                    If renew Then NewPage()
                End If
                If ro.BreakBefore = BreakEnum.Page AndAlso m_PageUsed Then NewPage()
                Dim firstPage As Integer = Pages.Count - 1
                Dim top As Double = m_Y
                If TypeOf ro Is RenderTable Then
                    FlowTable(CType(ro, RenderTable), x, width)
                ElseIf TypeOf ro Is RenderArea Then
                    m_Y += ro.Style.Padding.Top.ToTwips(0, 0, DefaultUnit)
                    Flow(CType(ro, RenderArea).Children, x + ro.Style.Padding.Left.ToTwips(0, 0, DefaultUnit), width - ro.PadWidth(DefaultUnit))
                    m_Y += ro.Style.Padding.Bottom.ToTwips(0, 0, DefaultUnit)
                Else
                    ' The stub never splits a plain object across pages. One taller than the space
                    ' left moves whole to a new page, and one taller than a page runs past the
                    ' bottom margin. The library can split such objects across pages as their
                    ' split behaviour allows.
                    Dim h As Double = ro.Measure(width, DefaultUnit).Height
                    If m_Y + h > m_Bottom AndAlso m_PageUsed Then NewPage()
                    Place(ro, x, m_Y, width, h)
                    m_Y += h
                    m_PageUsed = True
                    Continue For
                End If
                ' A table or area gets a fragment on each page it stands on.
                For i As Integer = firstPage To Pages.Count - 1
                    Dim y0 As Double = If(i = firstPage, top, m_Top)
                    Dim y1 As Double = If(i = Pages.Count - 1, m_Y, m_Bottom)
                    AddFragment(ro, ro.Style, New RectangleD(x, y0, width, y1 - y0), i)
                Next
            Next
        End Sub

        Private Sub FlowTable(ByVal t As RenderTable, ByVal x As Double, ByVal width As Double)
            Dim widths As Double() = t.ColumnWidths(width - t.PadWidth(DefaultUnit), DefaultUnit)
            m_Y += t.Style.Padding.Top.ToTwips(0, 0, DefaultUnit) + t.Style.Spacing.Top.ToTwips(0, 0, DefaultUnit)
            For i As Integer = 0 To t.Rows.Count - 1
                Dim h As Double = t.RowHeight(i, widths, DefaultUnit)
                Dim breaks As Boolean = False
                For j As Integer = 0 To widths.Length - 1
                    Dim ro As RenderObject = t.Cells(i, j).RenderObject
                    If ro IsNot Nothing AndAlso ro.BreakBefore = BreakEnum.Page Then breaks = True
                Next
                If (breaks OrElse m_Y + h > m_Bottom) AndAlso m_PageUsed Then NewPage()
                PlaceRow(t, i, x + t.Style.Padding.Left.ToTwips(0, 0, DefaultUnit), m_Y, widths, h)
                m_Y += h
                m_PageUsed = True
            Next
            m_Y += t.Style.Padding.Bottom.ToTwips(0, 0, DefaultUnit) + t.Style.Spacing.Bottom.ToTwips(0, 0, DefaultUnit)
            m_PageUsed = True
        End Sub

        Private Sub PlaceRow(ByVal t As RenderTable, ByVal row As Integer, ByVal x As Double, ByVal y As Double, ByVal widths As Double(), ByVal h As Double)
            Dim j As Integer = 0
            Do While j < widths.Length
                Dim cell As TableCell = t.Cells(row, j)
                Dim w As Double = RenderTable.SpanWidth(widths, j, cell.SpanCols)
                AddFragment(Nothing, cell.Style, New RectangleD(x, y, w, h), Pages.Count - 1)
                If cell.RenderObject IsNot Nothing Then PlaceIn(cell.RenderObject, x, y, w, h)
                x += w
                j += Math.Max(cell.SpanCols, 1)
            Loop
        End Sub

        ''' <summary>Places an object in a box: its own size, or the box's for "100%width"/"100%height", aligned as its style says.</summary>
        Private Sub PlaceIn(ByVal ro As RenderObject, ByVal x As Double, ByVal y As Double, ByVal w As Double, ByVal h As Double)
            Dim size As SizeD = ro.Measure(w, DefaultUnit)
            Dim oh As Double = If(ro.Height.IsAuto, Math.Min(size.Height, h), ro.Height.ToTwips(w, h, DefaultUnit))
            Dim ow As Double = If(ro.Width.IsAuto, w, ro.Width.ToTwips(w, h, DefaultUnit))
            Select Case ro.Style.TextAlignVert
                Case AlignVertEnum.Center
                    y += (h - oh) / 2
                Case AlignVertEnum.Bottom
                    y += h - oh
            End Select
            Place(ro, x + ro.X.ToTwips(w, h, DefaultUnit), y + ro.Y.ToTwips(w, h, DefaultUnit), ow, oh)
        End Sub

        ''' <summary>Places an object and what it holds at the given box on the current page, without breaking it.</summary>
        Private Sub Place(ByVal ro As RenderObject, ByVal x As Double, ByVal y As Double, ByVal w As Double, ByVal h As Double)
            AddFragment(ro, ro.Style, New RectangleD(x, y, w, h), Pages.Count - 1)
            Dim left As Double = x + ro.Style.Padding.Left.ToTwips(0, 0, DefaultUnit)
            Dim inner As Double = w - ro.PadWidth(DefaultUnit)
            Dim top As Double = y + ro.Style.Padding.Top.ToTwips(0, 0, DefaultUnit) + ro.Style.Spacing.Top.ToTwips(0, 0, DefaultUnit)
            If TypeOf ro Is RenderTable Then
                Dim t As RenderTable = CType(ro, RenderTable)
                Dim widths As Double() = t.ColumnWidths(inner, DefaultUnit)
                For i As Integer = 0 To t.Rows.Count - 1
                    Dim rh As Double = t.RowHeight(i, widths, DefaultUnit)
                    PlaceRow(t, i, left, top, widths, rh)
                    top += rh
                Next
            ElseIf TypeOf ro Is RenderArea Then
                For Each child As RenderObject In CType(ro, RenderArea).Children
                    Dim ch As Double = child.Measure(inner, DefaultUnit).Height
                    PlaceIn(child, left, top, inner, ch)
                    top += ch
                Next
            End If
        End Sub

        Private Sub AddFragment(ByVal ro As RenderObject, ByVal style As Style, ByVal bounds As RectangleD, ByVal pageIndex As Integer)
            Dim f As RenderFragment = If(ro Is Nothing, New RenderFragment, ro.NewFragment())
            Dim k As Double = New Unit(1, UnitTypeEnum.Twips).ConvertUnit(ResolvedUnit)
            f.PageIndex = pageIndex
            f.TwipsBounds = bounds
            f.Bounds = New RectangleD(bounds.X * k, bounds.Y * k, bounds.Width * k, bounds.Height * k)
            f.Document = Me
            f.RenderObject = ro
            f.BoxStyle = style
            Pages(pageIndex).Fragments.Add(f)
            If ro IsNot Nothing Then ro.Fragments.Add(f)
        End Sub

        ''' <summary>Converts a rectangle from ResolvedUnit to the given unit; pixels at the DPI given.</summary>
        Public Function FromRU(ByVal rect As RectangleD, ByVal unit As UnitTypeEnum, ByVal dpiX As Single, ByVal dpiY As Single) As RectangleD
            Dim twipsPerRU As Double = New Unit(1, ResolvedUnit).ConvertUnit(UnitTypeEnum.Twips)
            Dim kx, ky As Double
            If unit = UnitTypeEnum.Pixel Then
                kx = twipsPerRU * dpiX / 1440
                ky = twipsPerRU * dpiY / 1440
            Else
                kx = New Unit(twipsPerRU, UnitTypeEnum.Twips).ConvertUnit(unit)
                ky = kx
            End If
            Return New RectangleD(rect.X * kx, rect.Y * ky, rect.Width * kx, rect.Height * ky)
        End Function

        ''' <summary>Paints a page on a Graphics whose world unit is the twip, with the page's corner at 0,0.</summary>
        Friend Sub PaintPage(ByVal g As Graphics, ByVal index As Integer)
            Dim p As Page = Pages(index)
            g.FillRectangle(Brushes.White, 0, 0, CSng(p.Width), CSng(p.Height))
            For Each f As RenderFragment In p.Fragments
                Dim b As RectangleD = f.TwipsBounds
                Dim box As New RectangleF(CSng(b.X), CSng(b.Y), CSng(b.Width), CSng(b.Height))
                Dim back As Color = f.BoxStyle.BackColor
                If back.A > 0 Then
                    Using brush As New SolidBrush(back)
                        g.FillRectangle(brush, box)
                    End Using
                End If
                With f.BoxStyle.Borders
                    DrawBorder(g, .Top, box.Left, box.Top, box.Right, box.Top)
                    DrawBorder(g, .Bottom, box.Left, box.Bottom, box.Right, box.Bottom)
                    DrawBorder(g, .Left, box.Left, box.Top, box.Left, box.Bottom)
                    DrawBorder(g, .Right, box.Right, box.Top, box.Right, box.Bottom)
                End With
                Dim ro As RenderObject = f.RenderObject
                If ro IsNot Nothing Then
                    Dim pad As Offsets = ro.Style.Padding
                    Dim l As Single = CSng(pad.Left.ToTwips(0, 0, DefaultUnit))
                    Dim t As Single = CSng(pad.Top.ToTwips(0, 0, DefaultUnit) + ro.Style.Spacing.Top.ToTwips(0, 0, DefaultUnit))
                    ro.Paint(g, New RectangleF(box.X + l, box.Y + t, box.Width - CSng(ro.PadWidth(DefaultUnit)), box.Height - CSng(ro.PadHeight(DefaultUnit))), DefaultUnit)
                End If
            Next
        End Sub

        Private Sub DrawBorder(ByVal g As Graphics, ByVal line As LineDef, ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single)
            If line Is Nothing Then Return
            Using pen As New Pen(line.Color, CSng(line.Width.ToTwips(0, 0, DefaultUnit)))
                g.DrawLine(pen, x1, y1, x2, y2)
            End Using
        End Sub

        ''' <summary>A page's text in reading order: top to bottom, then left to right.</summary>
        Friend Function PageText(ByVal index As Integer) As String
            Dim texts As New List(Of RenderFragment)
            For Each f As RenderFragment In Pages(index).Fragments
                If f.RenderObject IsNot Nothing AndAlso Not String.IsNullOrEmpty(f.RenderObject.PlainText) Then texts.Add(f)
            Next
            texts.Sort(Function(a, b) If(Math.Round(a.TwipsBounds.Y / 60) = Math.Round(b.TwipsBounds.Y / 60), a.TwipsBounds.X.CompareTo(b.TwipsBounds.X), a.TwipsBounds.Y.CompareTo(b.TwipsBounds.Y)))
            Dim sb As New System.Text.StringBuilder
            Dim lineY As Double = Double.NaN
            For Each f As RenderFragment In texts
                If Not Double.IsNaN(lineY) Then sb.Append(If(Math.Round(f.TwipsBounds.Y / 60) = lineY, " ", vbLf))
                lineY = Math.Round(f.TwipsBounds.Y / 60)
                sb.Append(f.RenderObject.PlainText)
            Next
            Return sb.ToString()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Pages.Clear()
            m_Generated = False
        End Sub
    End Class

End Namespace
