' Wraps a render area that builds content for an S1PrintDocument. Text paragraphs are added as
' children of the area. Page headers and footers are built as one-row tables from pipe-delimited
' strings and attached through a layout change that takes effect before the area. Text is measured
' by briefly placing a RenderText in the document body, sizing it and removing it again. The
' document passed to the constructor is shared by all of these steps, since each reads its Style,
' Body or PageLayout.
Option Explicit On 

Imports System.ComponentModel
Imports System.Drawing
Imports C1.C1Preview
' This is only a helper class used to access some functions that are not available on OutputCavnas
Public Class S1RenderCanvas : Inherits RenderArea

    ''' <summary>
    ''' Child of the document's root style, made in the constructor. TextHeight and TextWidth
    ''' measure with it unless it is replaced through CurrentStyle.
    ''' </summary>
    Private m_CurrentStyle As C1.C1Preview.Style
    Private m_PrintDocument As S1PrintDocument
    Private m_rpCurrentParagraph As RenderParagraph
    Sub New(ByVal objPrintDocument As S1PrintDocument)
        m_PrintDocument = objPrintDocument
        ' Adding to the document's Style.Children makes the new style inherit from the document's
        ' root style.
        m_CurrentStyle = m_PrintDocument.Style.Children.Add()
    End Sub

    <Description("Returns the height a string in twips.")> _
    Function CalcHeight(ByVal Text As String, ByVal TextStyle As C1.C1Preview.Style) As Double
        Dim rt As New RenderText(Text, TextStyle)
        ' The text sits in the body only for the measurement, so CalcSize works against the
        ' document's page and styles. Removing it straight afterwards keeps it out of the output.
        m_PrintDocument.Body.Children.Add(rt)
        ' Passing "auto" for both dimensions lets the size follow the content instead of a fixed
        ' width or height.
        Dim MySize As SizeD = rt.CalcSize("auto", "auto")
        m_PrintDocument.Body.Children.Remove(rt)
        Return MySize.Height
    End Function

    ' <summary>
    ' CalcText
    ' Calculates the width of text, in twips
    ' First adds text, then removes text to calculate
    ' Standalone Text Render Object
    ' </summary>
    <Description("Returns the width of a string in twips.")> _
    Function CalcText(ByVal Text As String, ByVal TextStyle As C1.C1Preview.Style) As Double
        ' Uses the same add, measure and remove sequence as CalcHeight but returns the width. If
        ' any step throws, a message box shows the text and the error, and the function returns 0
        ' because CalcText is never assigned.
        Try
            Dim rt As New RenderText(Text, TextStyle)
            m_PrintDocument.Body.Children.Add(rt)
            Dim mySize As SizeD
            mySize = rt.CalcSize("auto", "auto")
            m_PrintDocument.Body.Children.Remove(rt)
            CalcText = mySize.Width
        Catch ex As Exception
            MsgBox("CalcText failed:" & Text & " " & ex.ToString)
        End Try
    End Function
    Function CreatePageFooter(ByVal FooterText As String, ByVal style As C1.C1Preview.Style) As C1.C1Preview.RenderTable
        ' The 1x3 table gives the footer left, center and right slots. The text must split on "|"
        ' into exactly three parts: "Report|Page|Total" fills all three, while "Report|Page" gives
        ' 2 parts and returns an empty, unstyled table.
        Dim t As New C1.C1Preview.RenderTable(1, 3)
        Dim strParts() As String = FooterText.Split("|"c)
        If strParts.Length = 3 Then
            t.Cells(0, 0).Text = strParts(0)
            t.Cells(0, 1).Text = strParts(1)
            t.Cells(0, 2).Text = strParts(2)
            t.Cells(0, 0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
            t.Cells(0, 1).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
            t.Cells(0, 2).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right


            ' Parent and AmbientParent are both set, so both kinds of style inheritance come from
            ' the caller's style.
            t.Style.Parent = style
            t.Style.AmbientParent = style
            ' Draws a thin gray rule above the footer, with 2mm of spacing separating it from the
            ' body.
            t.Style.Borders.Top = New C1.C1Preview.LineDef("1pt", Color.DarkGray)
            t.Style.Spacing.Top = "2mm"

        End If
        Return t
    End Function
    Function CreatePageHeader(ByVal HeaderText As String, _
                        ByVal style As C1.C1Preview.Style) As C1.C1Preview.RenderTable

        Dim t As New C1.C1Preview.RenderTable(1, 2)
        Dim strParts() As String = HeaderText.Split("|"c)
        ' Uses the same split rule as CreatePageFooter: only exactly three parts fill the cells,
        ' and anything else returns the table empty and unstyled.
        If strParts.Length = 3 Then
            t.Cells(0, 0).Text = strParts(0)
            t.Cells(0, 1).Text = strParts(1)
            t.Cells(0, 2).Text = strParts(2)
            t.Cells(0, 0).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
            t.Cells(0, 1).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
            t.Cells(0, 2).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right


            t.Style.Parent = style
            t.Style.AmbientParent = style

            ' The gray rule and the 2mm spacing go below the header, mirroring the footer's top
            ' border.
            t.Style.Borders.Bottom = New C1.C1Preview.LineDef("1pt", Color.DarkGray)
            t.Style.Spacing.Bottom = "2mm"

        End If
        Return t
    End Function
    <Description("Renders text at the end of current line.")> _
    Function Paragraph(ByVal value As String, ByVal style As C1.C1Preview.Style, ByVal paddingLeft As C1.C1Preview.Unit) As C1.C1Preview.RenderObject
        ' This overload passes the style to the RenderText constructor, whereas the other
        ' style-taking overloads set Parent and AmbientParent.
        Dim obj As New RenderText(value, style)
        With obj
            .Style.Padding.Left = paddingLeft
        End With
        ' Each Paragraph overload appends a new RenderText to this area's children, so paragraphs
        ' are laid out in call order. The object is returned so the caller can adjust it further.
        MyBase.Children.Add(obj)
        Return obj
    End Function

    <Description("Renders text at the end of current line.")> _
    Function Paragraph(ByVal value As String, ByVal paddingLeft As C1.C1Preview.Unit) As C1.C1Preview.RenderObject
        Dim rt As New RenderText

        With rt
            .Text = value
            .Style.Padding.Left = paddingLeft
        End With
        MyBase.Children.Add(rt)
        Return rt
    End Function
    <Description("Renders text at the end of current line.")> _
    Function Paragraph(ByVal value As String) As C1.C1Preview.RenderObject
        Dim rt As New RenderText
        rt.Text = value
        MyBase.Children.Add(rt)
        Return rt
    End Function
    ''' <summary>
    ''' Top and bottom padding add space above and below the paragraph, and the left padding indents
    ''' it.
    ''' </summary>
    Function Paragraph(ByVal value As String, ByVal PaddingLeft As C1.C1Preview.Unit, ByVal PaddingTop As C1.C1Preview.Unit, ByVal PaddingBottom As C1.C1Preview.Unit) As C1.C1Preview.RenderObject
        Dim rt As New RenderText
        With rt
            .Text = value
            .Style.Padding.Left = PaddingLeft
            .Style.Padding.Top = PaddingTop
            .Style.Padding.Bottom = PaddingBottom
        End With
        MyBase.Children.Add(rt)
        Return rt
    End Function
    Function Paragraph(ByVal value As String, ByVal style As C1.C1Preview.Style, ByVal PaddingLeft As C1.C1Preview.Unit, ByVal PaddingTop As C1.C1Preview.Unit, ByVal PaddingBottom As C1.C1Preview.Unit) As C1.C1Preview.RenderObject
        Dim rt As New RenderText
        With rt
            .Text = value
            .Style.Parent = style
            .Style.AmbientParent = style
            .Style.Padding.Left = PaddingLeft
            .Style.Padding.Top = PaddingTop
            .Style.Padding.Bottom = PaddingBottom
        End With
        MyBase.Children.Add(rt)
        Return rt
    End Function
    Function Paragraph(ByVal text As String, ByVal style As C1.C1Preview.Style) As C1.C1Preview.RenderObject

        Dim rt As New RenderText

        With rt
            .Text = text
            .Style.Parent = style
            .Style.AmbientParent = style
        End With
        MyBase.Children.Add(rt)
        Return rt
    End Function
    Function Paragraph(ByVal text As String, ByVal style As C1.C1Preview.Style, ByVal paddingTop As C1.C1Preview.Unit, ByVal paddingBottom As C1.C1Preview.Unit) As C1.C1Preview.RenderObject

        Dim rt As New RenderText

        With rt
            .Text = text
            .Style.Parent = style
            .Style.AmbientParent = style
            .Style.Padding.Top = paddingTop
            .Style.Padding.Bottom = paddingBottom
        End With
        MyBase.Children.Add(rt)
        Return rt
    End Function
    Sub SetPageHeaderFooter(ByVal HeaderText As String, _
                            ByVal FooterText As String, _
                            ByVal style As C1.C1Preview.Style, _
                            ByVal Columns As Integer, _
                            ByVal ForceLandscape As Boolean, _
                            ByVal StartNewPage As Boolean)

        ' use variants because the class is not exported and does not exist in C1PrintDocument
        Dim i As Integer
        ' Typed as Object, so Nested and PageLayout on either layout-change class are resolved by
        ' late binding at run time.
        Dim LayoutChange As Object
        ' Works on a clone of the document's current layout, not on the document's PageLayout
        ' object itself.
        Dim layoutCurrentPage As C1.C1Preview.PageLayout = m_PrintDocument.PageLayout.Clone
        If StartNewPage Then
            ' StartNewPage selects a change that begins a new page, marked Nested. Otherwise the
            ' change applies without a page break.
            LayoutChange = New C1.C1Preview.LayoutChangeNewPage(layoutCurrentPage)
            LayoutChange.Nested = True
        Else
            LayoutChange = New C1.C1Preview.LayoutChangeNoBreak(layoutCurrentPage)
        End If
        ' The header and footer go onto the cloned layout handed to the layout change.
        layoutCurrentPage.PageHeader = CreatePageHeader(HeaderText, style)
        layoutCurrentPage.PageFooter = CreatePageFooter(FooterText, style)
        ' set up column and page header
            For i = 1 To Columns
                LayoutChange.PageLayout.Columns.Add()
            Next

        If ForceLandscape Then
            LayoutChange.PageLayout.PageSettings.Landscape = True
        End If
        ' Assigning LayoutChangeBefore makes the new layout take effect before this area is
        ' rendered.
        MyBase.LayoutChangeBefore = LayoutChange
    End Sub
    Sub StartParagraph(ByVal Style As C1.C1Preview.Style)

        m_rpCurrentParagraph = New C1.C1Preview.RenderParagraph(Style)
    End Sub
    ''' <summary>
    ''' Replacing this changes the style that TextHeight and TextWidth measure with.
    ''' </summary>
    Public Property CurrentStyle() As C1.C1Preview.Style


        Get
            Return m_CurrentStyle
        End Get
        Set(ByVal value As C1.C1Preview.Style)
            m_CurrentStyle = value
        End Set

    End Property
    ''' <summary>
    ''' Setting another document redirects later measuring, RenderLine and layout calls.
    ''' CurrentStyle, however, stays a child of the first document's style.
    ''' </summary>
    Public Property PrintDocument() As S1PrintDocument

        Get
            Return m_PrintDocument
        End Get
        Set(ByVal value As S1PrintDocument)
            m_PrintDocument = value
        End Set
    End Property
    ''' <summary>
    ''' This is the default property, so canvas("text") returns the height of "text" measured in
    ''' CurrentStyle through CalcHeight.
    ''' </summary>
    <Description("Returns the height of a string, in twips.")> _
    Default Public ReadOnly Property TextHeight(ByVal Text As String) As Double

        Get
            Return CalcHeight(Text, m_CurrentStyle)
        End Get
    End Property
    ''' <summary>
    ''' Width counterpart of TextHeight. It goes through CalcText, so a failure shows a message box
    ''' and yields 0.
    ''' </summary>
    Public ReadOnly Property TextWidth(ByVal Text As String) As Double

        Get
            Return CalcText(Text, m_CurrentStyle)

        End Get
    End Property
    Public Sub RenderLine(ByVal color As Color, ByVal Thickness As C1.C1Preview.Unit, ByVal PaddingTop As C1.C1Preview.Unit, ByVal PaddingBottom As C1.C1Preview.Unit)

        ' An empty table with only a bottom border draws a horizontal rule, and the padding sets
        ' the space above and below it. It is added to the document body directly, not to this
        ' area's children.
        Dim t As New C1.C1Preview.RenderTable
        With t
            .Style.Padding.Top = PaddingTop
            .Style.Padding.Bottom = PaddingBottom
            .Style.Borders.Bottom = New C1.C1Preview.LineDef(Thickness, color)
        End With
        m_PrintDocument.Body.Children.Add(t)

    End Sub

End Class
