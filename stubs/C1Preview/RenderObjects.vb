' Stand-in for the third-party reporting library that part 002 is written on: no registry serves it.
' Render objects hold what they are given; the document lays them out and paints them (C1PrintDocument.vb).

Namespace C1Preview

    Public Class RenderObject
        Private m_Style As New Style
        Private m_Fragments As New RenderFragmentCollection
        ''' <summary>What holds this object: a RenderObject, a TableCell or a document's Body.</summary>
        Friend Container As Object
        Public Property UserData As Object
        Public Property BreakBefore As BreakEnum
        Public Property LayoutChangeBefore As LayoutChangeBase
        Public Property X As Unit
        Public Property Y As Unit
        Public Property Width As Unit
        Public Property Height As Unit

        Public Sub New()
            m_Style.Up = Function() New Style() {ContainerStyle()}
        End Sub

        Private Function ContainerStyle() As Style
            If TypeOf Container Is TableCell Then Return CType(Container, TableCell).Style
            If TypeOf Container Is RenderObject Then Return CType(Container, RenderObject).Style
            If TypeOf Container Is C1PrintDocument Then Return CType(Container, C1PrintDocument).Style
            Return Nothing
        End Function

        Public ReadOnly Property Style() As Style
            Get
                Return m_Style
            End Get
        End Property

        Public ReadOnly Property Fragments() As RenderFragmentCollection
            Get
                Return m_Fragments
            End Get
        End Property

        ''' <summary>The document whose body holds this object, if any.</summary>
        Public ReadOnly Property Document() As C1PrintDocument
            Get
                Dim up As Object = Container
                Do While up IsNot Nothing
                    If TypeOf up Is C1PrintDocument Then Return CType(up, C1PrintDocument)
                    up = If(TypeOf up Is TableCell, CType(up, TableCell).Table, CType(up, RenderObject).Container)
                Loop
                Return Nothing
            End Get
        End Property

        ''' <summary>The object's size in twips, as it would be laid out in a box of the given size ("auto": its own).</summary>
        Public Function CalcSize(ByVal width As Unit, ByVal height As Unit) As SizeD
            Dim doc As C1PrintDocument = Document
            Dim avail As Double = If(doc Is Nothing, 1440 * 8, doc.BodyWidth)
            Dim defUnit As UnitTypeEnum = If(doc Is Nothing, UnitTypeEnum.Twips, doc.DefaultUnit)
            ' "auto" leaves text its own one-line width: it is measured in a box as wide as it needs.
            Dim size As SizeD = Measure(If(width.IsAuto AndAlso TypeOf Me Is RenderText, Double.MaxValue, avail), defUnit)
            If Not width.IsAuto Then size.Width = width.ToTwips(avail, 0, defUnit)
            If Not height.IsAuto Then size.Height = height.ToTwips(avail, 0, defUnit)
            Return size
        End Function

        Public Overridable Function Clone() As RenderObject
            Dim copy As RenderObject = CType(MemberwiseClone(), RenderObject)
            copy.m_Fragments = New RenderFragmentCollection
            copy.Container = Nothing
            copy.m_Style = m_Style.Copy()
            copy.m_Style.Up = Function() New Style() {copy.ContainerStyle()}
            Return copy
        End Function

        Friend Function PadWidth(ByVal defUnit As UnitTypeEnum) As Double
            Return Style.Padding.Left.ToTwips(0, 0, defUnit) + Style.Padding.Right.ToTwips(0, 0, defUnit)
        End Function

        Friend Function PadHeight(ByVal defUnit As UnitTypeEnum) As Double
            Return Style.Padding.Top.ToTwips(0, 0, defUnit) + Style.Padding.Bottom.ToTwips(0, 0, defUnit) +
                Style.Spacing.Top.ToTwips(0, 0, defUnit) + Style.Spacing.Bottom.ToTwips(0, 0, defUnit)
        End Function

        ''' <summary>The natural size in twips, padding included, in a box of the given width.</summary>
        Friend Overridable Function Measure(ByVal availWidth As Double, ByVal defUnit As UnitTypeEnum) As SizeD
            Return New SizeD(PadWidth(defUnit), PadHeight(defUnit))
        End Function

        ''' <summary>Paints the content inside its box (twips, padding taken off).</summary>
        Friend Overridable Sub Paint(ByVal g As Graphics, ByVal box As RectangleF, ByVal defUnit As UnitTypeEnum)
        End Sub

        Friend Overridable Function NewFragment() As RenderFragment
            Return New RenderFragment
        End Function

        Friend Overridable ReadOnly Property PlainText() As String
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>Text measured with GDI+ in the style's font, in twips.</summary>
        Friend Shared Function MeasureText(ByVal text As String, ByVal style As Style) As SizeD
            Static g As Graphics
            If g Is Nothing Then
                g = Graphics.FromImage(New Bitmap(1, 1))
                g.PageUnit = GraphicsUnit.Point
            End If
            Dim f As New StringFormat(StringFormat.GenericTypographic)
            f.FormatFlags = f.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces
            Dim size As SizeF
            Using worldFont As Font = TwipsFont(style)
                size = g.MeasureString(text, worldFont, PointF.Empty, f)
            End Using
            Dim height As Double = style.Font.GetHeight(g) * 20 * style.LineSpacing / 100
            If style.TextAngle = 90 Then Return New SizeD(height, size.Width)
            Return New SizeD(size.Width, height)
        End Function

        ''' <summary>The style's font sized in world units of a twip, as text is measured and drawn.</summary>
        Private Shared Function TwipsFont(ByVal style As Style) As Font
            Return New Font(style.Font.FontFamily, style.Font.SizeInPoints * 20, style.Font.Style, GraphicsUnit.World)
        End Function

        Friend Shared Sub DrawText(ByVal g As Graphics, ByVal text As String, ByVal style As Style, ByVal box As RectangleF)
            Using worldFont As Font = TwipsFont(style), brush As New SolidBrush(style.TextColor)
                Dim f As New StringFormat(StringFormat.GenericTypographic)
                f.FormatFlags = f.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces Or StringFormatFlags.NoWrap
                f.Alignment = If(style.TextAlignHorz = AlignHorzEnum.Center, StringAlignment.Center, If(style.TextAlignHorz = AlignHorzEnum.Right, StringAlignment.Far, StringAlignment.Near))
                If style.TextAngle = 90 Then
                    Dim state As Drawing2D.GraphicsState = g.Save()
                    g.TranslateTransform(box.Left, box.Bottom)
                    g.RotateTransform(-90)
                    g.DrawString(text, worldFont, brush, New RectangleF(0, 0, box.Height, box.Width), f)
                    g.Restore(state)
                Else
                    g.DrawString(text, worldFont, brush, box, f)
                End If
            End Using
        End Sub
    End Class

    Public Class RenderObjectCollection
        Inherits System.Collections.ObjectModel.Collection(Of RenderObject)
        Private ReadOnly m_Owner As Object

        Friend Sub New(ByVal owner As Object)
            m_Owner = owner
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As RenderObject)
            item.Container = m_Owner
            MyBase.InsertItem(index, item)
            If TypeOf m_Owner Is C1PrintDocument Then CType(m_Owner, C1PrintDocument).BodyChanged()
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            Item(index).Container = Nothing
            MyBase.RemoveItem(index)
            If TypeOf m_Owner Is C1PrintDocument Then CType(m_Owner, C1PrintDocument).BodyChanged()
        End Sub
    End Class

    ''' <summary>A container whose children flow top to bottom.</summary>
    Public Class RenderArea
        Inherits RenderObject
        Private ReadOnly m_Children As RenderObjectCollection

        Public Sub New()
            m_Children = New RenderObjectCollection(Me)
        End Sub

        Friend Sub New(ByVal document As C1PrintDocument)
            m_Children = New RenderObjectCollection(document)
        End Sub

        Public ReadOnly Property Children() As RenderObjectCollection
            Get
                Return m_Children
            End Get
        End Property

        Friend Overrides Function Measure(ByVal availWidth As Double, ByVal defUnit As UnitTypeEnum) As SizeD
            Dim size As SizeD = MyBase.Measure(availWidth, defUnit)
            size.Width = availWidth
            For Each child As RenderObject In m_Children
                size.Height += child.Measure(availWidth - PadWidth(defUnit), defUnit).Height
            Next
            Return size
        End Function
    End Class

    Public Class RenderEmpty
        Inherits RenderObject
    End Class

    Public Class RenderText
        Inherits RenderObject
        Public Property Text As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal text As String)
            Me.Text = text
        End Sub

        Public Sub New(ByVal text As String, ByVal style As Style)
            Me.Text = text
            Me.Style.Parent = style
        End Sub

        ''' <summary>The text's lines: broken between words at the given width (twips) while its style wraps, else one.</summary>
        Private Function WrappedLines(ByVal width As Double) As List(Of String)
            Dim result As New List(Of String)
            If Not Style.WordWrap OrElse Style.TextAngle = 90 Then
                result.Add(Text)
                Return result
            End If
            Dim line As String = Nothing
            For Each word As String In If(Text, "").Split(" "c)
                Dim joined As String = If(line Is Nothing, word, line & " " & word)
                ' A twip of slack: the layout's width (Double) and the paint box's (Single) give the same lines.
                If line IsNot Nothing AndAlso MeasureText(joined, Style).Width > width + 1 Then
                    result.Add(line)
                    line = word
                Else
                    line = joined
                End If
            Next
            result.Add(line)
            Return result
        End Function

        Friend Overrides Function Measure(ByVal availWidth As Double, ByVal defUnit As UnitTypeEnum) As SizeD
            Dim size As SizeD = MeasureText(Text, Style)
            Dim count As Integer = WrappedLines(availWidth - PadWidth(defUnit)).Count
            If count > 1 Then size = New SizeD(availWidth - PadWidth(defUnit), size.Height * count)
            Return New SizeD(size.Width + PadWidth(defUnit), size.Height + PadHeight(defUnit))
        End Function

        Friend Overrides Sub Paint(ByVal g As Graphics, ByVal box As RectangleF, ByVal defUnit As UnitTypeEnum)
            Dim state As Drawing2D.GraphicsState = g.Save()
            ' Text that doesn't wrap is cut at its box's right edge, not drawn over what stands beside it.
            If Not Style.WordWrap AndAlso Style.TextAngle <> 90 Then g.IntersectClip(New RectangleF(box.X, box.Y - box.Height, box.Width, box.Height * 3))
            Dim lines As List(Of String) = WrappedLines(box.Width)
            If lines.Count = 1 Then
                DrawText(g, Text, Style, box)
            Else
                Dim lineHeight As Single = CSng(MeasureText("", Style).Height)
                For i As Integer = 0 To lines.Count - 1
                    DrawText(g, lines(i), Style, New RectangleF(box.X, box.Y + i * lineHeight, box.Width, lineHeight))
                Next
            End If
            g.Restore(state)
        End Sub

        Friend Overrides ReadOnly Property PlainText() As String
            Get
                Return Text
            End Get
        End Property
    End Class

    ''' <summary>A run of text in a paragraph, in its own style.</summary>
    Public Class ParagraphText
        Friend ReadOnly Text As String
        Friend ReadOnly Style As Style

        Public Sub New(ByVal text As String, ByVal style As Style)
            Me.Text = text
            Me.Style = style
        End Sub
    End Class

    ''' <summary>Runs of text side by side on one line.</summary>
    Public Class RenderParagraph
        Inherits RenderObject
        Private ReadOnly m_Content As New List(Of ParagraphText)

        Public Sub New()
        End Sub

        Public Sub New(ByVal style As Style)
            Me.Style.Parent = style
        End Sub

        Public ReadOnly Property Content() As List(Of ParagraphText)
            Get
                Return m_Content
            End Get
        End Property

        Public ReadOnly Property Text() As String
            Get
                Dim sb As New System.Text.StringBuilder
                For Each run As ParagraphText In m_Content
                    sb.Append(run.Text)
                Next
                Return sb.ToString()
            End Get
        End Property

        Private Function RunStyle(ByVal run As ParagraphText) As Style
            Return If(run.Style, Style)
        End Function

        ''' <summary>
        ''' In this stub a paragraph's runs are measured and painted side by side on one line, and
        ''' the available width is ignored, so a long paragraph just grows wider; the library's
        ''' RenderParagraph wraps its runs to the available width, as RenderText does.
        ''' </summary>
        Friend Overrides Function Measure(ByVal availWidth As Double, ByVal defUnit As UnitTypeEnum) As SizeD
            Dim size As SizeD = MeasureText("", Style)
            For Each run As ParagraphText In m_Content
                Dim runSize As SizeD = MeasureText(run.Text, RunStyle(run))
                size.Width += runSize.Width
                size.Height = Math.Max(size.Height, runSize.Height)
            Next
            Return New SizeD(size.Width + PadWidth(defUnit), size.Height + PadHeight(defUnit))
        End Function

        Friend Overrides Sub Paint(ByVal g As Graphics, ByVal box As RectangleF, ByVal defUnit As UnitTypeEnum)
            Dim x As Single = box.X
            For Each run As ParagraphText In m_Content
                Dim width As Single = CSng(MeasureText(run.Text, RunStyle(run)).Width)
                DrawText(g, run.Text, RunStyle(run), New RectangleF(x, box.Y, width + 1, box.Height))
                x += width
            Next
        End Sub

        Friend Overrides ReadOnly Property PlainText() As String
            Get
                Return Text
            End Get
        End Property
    End Class

    Public Class RenderImage
        Inherits RenderObject
        Public Property Image As Image

        Public Sub New()
        End Sub

        Public Sub New(ByVal image As Image)
            Me.Image = image
        End Sub

        Friend Overrides Function Measure(ByVal availWidth As Double, ByVal defUnit As UnitTypeEnum) As SizeD
            If Image Is Nothing Then Return MyBase.Measure(availWidth, defUnit)
            Dim natural As Double = Image.Width * 1440 / Image.HorizontalResolution
            Dim w As Double = If(Width.IsAuto, Math.Min(natural, availWidth), Width.ToTwips(availWidth, 0, defUnit))
            Return New SizeD(w + PadWidth(defUnit), w * Image.Height / Image.Width + PadHeight(defUnit))
        End Function

        Friend Overrides Sub Paint(ByVal g As Graphics, ByVal box As RectangleF, ByVal defUnit As UnitTypeEnum)
            If Image Is Nothing Then Return
            Dim size As SizeD = Measure(box.Width, defUnit)
            Dim w As Single = CSng(Math.Min(size.Width - PadWidth(defUnit), box.Width))
            Dim h As Single = CSng(Math.Min(w * Image.Height / Image.Width, box.Height))
            Dim x As Single = box.X
            If Style.ImageAlign.AlignHorz = ImageAlignHorzEnum.Center OrElse Style.FlowAlignChildren = FlowAlignEnum.Center Then x += (box.Width - w) / 2
            If Style.ImageAlign.AlignHorz = ImageAlignHorzEnum.Right Then x += box.Width - w
            Dim y As Single = box.Y
            If Style.ImageAlign.AlignVert = ImageAlignVertEnum.Center Then y += (box.Height - h) / 2
            If Style.ImageAlign.AlignVert = ImageAlignVertEnum.Bottom Then y += box.Height - h
            g.DrawImage(Image, x, y, w, h)
        End Sub
    End Class

    Public Class PolygonLine
        Public Property Points As UnitPoint() = New UnitPoint() {}
        Public Property Closed As Boolean
    End Class

    ''' <summary>Lines through points given relative to the object's box.</summary>
    Public Class RenderPolygon
        Inherits RenderObject
        Private m_Line As New PolygonLine

        Public ReadOnly Property Line() As PolygonLine
            Get
                Return m_Line
            End Get
        End Property

        Public Overrides Function Clone() As RenderObject
            Dim copy As RenderPolygon = CType(MyBase.Clone(), RenderPolygon)
            copy.m_Line = New PolygonLine With {.Points = CType(m_Line.Points.Clone(), UnitPoint()), .Closed = m_Line.Closed}
            Return copy
        End Function

        Private Function Twips(ByVal defUnit As UnitTypeEnum) As PointF()
            Dim result As New List(Of PointF)
            For Each p As UnitPoint In m_Line.Points
                result.Add(New PointF(CSng(p.X.ToTwips(0, 0, defUnit)), CSng(p.Y.ToTwips(0, 0, defUnit))))
            Next
            Return result.ToArray()
        End Function

        Friend Overrides Function Measure(ByVal availWidth As Double, ByVal defUnit As UnitTypeEnum) As SizeD
            Dim size As SizeD = MyBase.Measure(availWidth, defUnit)
            For Each p As PointF In Twips(defUnit)
                size.Width = Math.Max(size.Width, p.X)
                size.Height = Math.Max(size.Height, p.Y)
            Next
            Return size
        End Function

        Friend Overrides Sub Paint(ByVal g As Graphics, ByVal box As RectangleF, ByVal defUnit As UnitTypeEnum)
            Dim points As PointF() = Twips(defUnit)
            If points.Length < 2 Then Return
            For i As Integer = 0 To points.Length - 1
                points(i) = New PointF(points(i).X + box.X, points(i).Y + box.Y)
            Next
            Dim line As LineDef = Style.ShapeLine
            Using pen As New Pen(line.Color, CSng(line.Width.ToTwips(0, 0, defUnit)))
                If m_Line.Closed Then g.DrawPolygon(pen, points) Else g.DrawLines(pen, points)
            End Using
        End Sub
    End Class

    Public Class RenderRectangle
        Inherits RenderObject

        Friend Overrides Function NewFragment() As RenderFragment
            Return New RenderRectangleFragment
        End Function

        Friend Overrides Sub Paint(ByVal g As Graphics, ByVal box As RectangleF, ByVal defUnit As UnitTypeEnum)
            Dim line As LineDef = Style.ShapeLine
            Using pen As New Pen(line.Color, CSng(line.Width.ToTwips(0, 0, defUnit)))
                g.DrawRectangle(pen, box.X, box.Y, box.Width, box.Height)
            End Using
        End Sub
    End Class

    ''' <summary>Where one object was laid out on one page, in the document's ResolvedUnit.</summary>
    Public Class RenderFragment
        Friend TwipsBounds As RectangleD
        Friend BoxStyle As Style
        Public Property PageIndex As Integer
        Public Property Bounds As RectangleD
        Public Property Document As C1PrintDocument
        Friend RenderObject As RenderObject

        Public ReadOnly Property BoundsOnPage() As RectangleD
            Get
                Return Bounds
            End Get
        End Property
    End Class

    Public Class RenderRectangleFragment
        Inherits RenderFragment
    End Class

    Public Class RenderFragmentCollection
        Inherits System.Collections.ObjectModel.Collection(Of RenderFragment)
    End Class

    ''' <summary>An image kept once in a document's dictionary.</summary>
    Public Class DictionaryImage
    End Class

End Namespace
