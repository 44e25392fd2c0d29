Imports C1.C1Preview
Imports S1PrintPreviewControl

''' <summary>
''' NUnit runs these tests on a single-threaded apartment thread, which WinForms drawing and printer
''' objects expect.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class DocumentTests

    Private m_Doc As S1PrintDocument
    Private m_Canvas As S1RenderCanvas

    <SetUp>
    Public Sub NewDocument()
        ' SetUp builds a fresh document for every test, with one canvas as the first child of the
        ' body. Tests that look up Body.Children by index count from this canvas.
        m_Doc = New S1PrintDocument
        m_Canvas = New S1RenderCanvas(m_Doc)
        m_Doc.Body.Children.Add(m_Canvas)
    End Sub

    ''' <summary>
    ''' Only the first fragment is read. For an object split across pages, this gives the position
    ''' and size of its first part.
    ''' </summary>
    Private Shared Function Bounds(ByVal ro As RenderObject) As RectangleD
        Return ro.Fragments(0).Bounds
    End Function

    <Test>
    Public Sub PageSettingsShapeTheGeneratedPages()
        ' Landscape Letter is 11 inches wide, so the page width expected below is 11 * 1440 =
        ' 15840 twips, within 1 twip.
        m_Doc.PaperKind = Drawing.Printing.PaperKind.Letter
        m_Doc.Landscape = True
        m_Doc.MarginLeft = New Unit(1, UnitTypeEnum.Inch)
        m_Doc.MarginTop = New Unit(0.5, UnitTypeEnum.Inch)
        m_Doc.TextColor = Color.Navy
        ' The paragraph is created before LineSpacing and before Generate. The asserts expect both
        ' the margins and the later line spacing to reach it at generation time.
        Dim spaced As RenderObject = m_Canvas.Paragraph("single")
        m_Doc.LineSpacing = 200
        m_Doc.Generate()
        Assert.IsTrue(m_Doc.Ready)
        Assert.AreEqual(11 * 1440, m_Doc.PageLayout.PageSettings.Width.ConvertUnit(UnitTypeEnum.Twips), 1)
        ' The 1 inch left margin gives X = 96 and the 0.5 inch top margin gives Y = 48. The bounds
        ' are therefore expected in units of 1/96 inch.
        Assert.AreEqual(96, Bounds(spaced).X, 0.01)
        Assert.AreEqual(48, Bounds(spaced).Y, 0.01)
        Assert.AreEqual(Color.Navy, spaced.Style.TextColor)
        Dim doubled As Double = Bounds(spaced).Height
        ' Spacing is expected to scale the height in proportion. A height measured at 200 is twice
        ' the height at 100, checked to 0.01.
        m_Doc.LineSpacing = 100
        m_Doc.Generate()
        Assert.AreEqual(doubled / 2, Bounds(spaced).Height, 0.01)
    End Sub

    <Test>
    Public Sub PrintersComeFromTheInstalledPrinters()
        ' The PrinterSettings constructor's PrinterName is the system default printer. The
        ' document is expected to start on that printer and to hold one entry per installed
        ' printer.
        Dim name As String = New Drawing.Printing.PrinterSettings().PrinterName
        Assert.AreEqual(name, m_Doc.InstalledPrinters()(name))
        Assert.AreEqual(m_Doc.InstalledPrinters().Count, m_Doc.Printers.Count)
        ' Paper sizes are keyed by the paper kind's integer as a string. PaperKind.Letter is 1, so
        ' the key is "1".
        Assert.AreEqual(Drawing.Printing.PaperKind.Letter, CType(m_Doc.PaperSizes(name)(CStr(CInt(Drawing.Printing.PaperKind.Letter))), Drawing.Printing.PaperSize).Kind)
        Assert.AreEqual(name, m_Doc.Printer)
        ' Assigning the current printer again leaves the name unchanged.
        m_Doc.Printer = name
        Assert.AreEqual(name, m_Doc.Printer)
    End Sub

    ''' <summary>
    ''' "255" is read as a number with red in its lowest byte, giving 255, 0, 0. "Red" is read as a
    ''' name and "#00FF00" as hex. An unreadable value such as "?" falls back to 245, 245, 245.
    ''' </summary>
    <TestCase("255", 255, 0, 0), TestCase("Red", 255, 0, 0), TestCase("#00FF00", 0, 255, 0), TestCase("?", 245, 245, 245)>
    Public Sub TranslateColorReadsNumbersNamesAndHashColours(ByVal value As String, ByVal r As Integer, ByVal g As Integer, ByVal b As Integer)
        Dim c As Color = m_Doc.TranslateColor(value)
        ' The channels are compared as integer arrays. One assert therefore reports all three
        ' channels together.
        Assert.AreEqual({r, g, b}, {CInt(c.R), CInt(c.G), CInt(c.B)})
    End Sub

    <Test>
    Public Sub CanvasRendersParagraphsLinesAndMeasuresText()
        ' The style is a child of the document style. Only FontSize is changed, so every other
        ' property is expected to be inherited.
        Dim style As Style = m_Doc.Style.Children.Add()
        style.FontSize = 20
        Dim first As RenderObject = m_Canvas.Paragraph("first")
        Dim big As RenderObject = m_Canvas.Paragraph("big", style)
        Dim padded As RenderObject = m_Canvas.Paragraph("padded", New Unit(1, UnitTypeEnum.Inch))
        m_Canvas.RenderLine(Color.Red, New Unit(2, UnitTypeEnum.Point), "1pt", "1pt")
        ' StartParagraph with no text adds no child, so the count stays at 3.
        m_Canvas.StartParagraph(style)
        m_Doc.Generate()
        Assert.AreEqual(3, m_Canvas.Children.Count)
        Assert.Less(Bounds(first).Y, Bounds(big).Y)
        ' A 20-point paragraph is expected to be more than 1.5 times the height of one in the
        ' default font.
        Assert.Greater(Bounds(big).Height, Bounds(first).Height * 1.5)
        ' Each child is cast to RenderText, so this assert also expects every paragraph to be a
        ' RenderText object.
        Assert.AreEqual("first|big|padded", String.Join("|", m_Canvas.Children.Select(Function(ro) CType(ro, RenderText).Text)))
        Assert.AreEqual(Color.Red, m_Doc.Body.Children(1).Style.Borders.Bottom.Color)
        Assert.Greater(padded.Style.Padding.Left.ConvertUnit(UnitTypeEnum.Inch), 0.99)
        ' Text width is expected to add up: four "M"s measure about four times one "M", within 1
        ' unit.
        Assert.AreEqual(4 * m_Canvas.TextWidth("M"), m_Canvas.TextWidth("MMMM"), 1)
        ' The canvas's default property is expected to return the same height as CalcHeight with
        ' the current style.
        Assert.AreEqual(m_Canvas.CalcHeight("x", m_Canvas.CurrentStyle), m_Canvas("x"))
        Assert.Greater(m_Canvas("x"), 0)
    End Sub

    ''' <summary>A paragraph, then a second canvas with a header and footer and a paragraph of its own, generated.</summary>
    Private Function SecondCanvas(ByVal columns As Integer, ByVal landscape As Boolean, ByVal newPage As Boolean) As S1RenderCanvas
        ' The header, footer and layout belong to the second canvas, added after the first. They
        ' apply from that canvas onwards, not to the "before" paragraph.
        m_Canvas.Paragraph("before")
        Dim second As New S1RenderCanvas(m_Doc)
        m_Doc.Body.Children.Add(second)
        second.Paragraph("after")
        ' The header and footer strings are split on "|" into left, middle and right parts. The
        ' last three arguments are the column count, landscape and whether to start a new page.
        second.SetPageHeaderFooter("Left|Middle|Right", "a|b|c", m_Doc.Style, columns, landscape, newPage)
        m_Doc.Generate()
        Return second
    End Function

    <Test>
    Public Sub HeaderAndFooterComeWithTheLayoutChange()
        Dim second As S1RenderCanvas = SecondCanvas(2, True, True)
        Dim text As RenderObject = second.Children(0)
        ' When a new page is asked for, the layout change is expected to be a LayoutChangeNewPage
        ' that carries its own PageLayout.
        Dim layout As PageLayout = CType(second.LayoutChangeBefore, LayoutChangeNewPage).PageLayout
        Dim header As RenderTable = CType(layout.PageHeader, RenderTable)
        Assert.AreEqual("Middle", header.Cells(0, 1).Text)
        Assert.AreEqual(AlignHorzEnum.Right, header.Cells(0, 2).Style.TextAlignHorz)
        Assert.AreEqual("c", CType(layout.PageFooter, RenderTable).Cells(0, 2).Text)
        ' A new page puts the second canvas's text on page index 1, after the "before" paragraph
        ' on page 0. Its header is on the same page.
        Assert.AreEqual(1, text.Fragments(0).PageIndex)
        Assert.AreEqual(1, header.Fragments(0).PageIndex)
        ' The text is expected to start at or below the bottom of the header. The 0.01 allows for
        ' rounding.
        Assert.Greater(Bounds(text).Y, Bounds(header).Y + Bounds(header).Height - 0.01)
        Assert.AreEqual(2, layout.Columns.Count)
        Assert.IsTrue(layout.PageSettings.Landscape)
        ' Landscape is set only on the new layout. The document's own setting stays portrait.
        Assert.IsFalse(m_Doc.Landscape)
    End Sub

    <Test>
    Public Sub ALayoutChangeWithoutANewPageKeepsThePage()
        Dim second As S1RenderCanvas = SecondCanvas(0, False, False)
        ' Without a new page, the change is a LayoutChangeNoBreak, so the "after" text stays on
        ' page 0.
        Assert.IsInstanceOf(Of LayoutChangeNoBreak)(second.LayoutChangeBefore)
        Assert.AreEqual(0, second.Children(0).Fragments(0).PageIndex)
    End Sub

    <Test>
    Public Sub OnlyThreePartsMakeAHeaderOrFooter()
        ' Three parts give a footer with a dark gray top border and 2 mm of top spacing.
        Dim footer As RenderTable = m_Canvas.CreatePageFooter("a|b|c", m_Doc.Style)
        Assert.AreEqual(Color.DarkGray, footer.Style.Borders.Top.Color)
        Assert.AreEqual(2, footer.Style.Spacing.Top.ConvertUnit(UnitTypeEnum.Millimeter), 0.001)
        ' With two parts or one, the table's first cell stays empty and no top or bottom border is
        ' set, whether it is a header or a footer.
        For Each table As RenderTable In {m_Canvas.CreatePageFooter("a|b", m_Doc.Style), m_Canvas.CreatePageHeader("a", m_Doc.Style)}
            Assert.AreEqual("", table.Cells(0, 0).Text)
            Assert.IsNull(table.Style.Borders.Top)
            Assert.IsNull(table.Style.Borders.Bottom)
        Next
    End Sub

    Private Function NewGrid() As S1RenderGrid
        ' The grid is created for the canvas and added as its child, so Generate lays it out with
        ' the canvas.
        Dim grid As New S1RenderGrid(m_Canvas)
        m_Canvas.Children.Add(grid)
        Return grid
    End Function

    <Test>
    Public Sub GridIsFilledFromDelimitedStrings()
        Dim grid As S1RenderGrid = NewGrid()
        ' Each format gives an alignment ("<" left, "^" center, ">" right) and a width in percent.
        ' The widths here add up to 100.
        grid.ColumnFormats("<30|^20|>50")
        grid.ColumnHeadings("Name|Qty|Price")
        ' Rows are split on vbLf and cells on "|". The headings take row 0, so "pen" and "ink"
        ' become rows 1 and 2.
        grid.FillCells("pen|2|1.50" & vbLf & "ink|1|4.00")
        ' The ParamArray overload fills one more row, row 3. Its empty first part is kept as an
        ' empty cell rather than dropped.
        grid.FillCells("", "3", "0.75")
        grid.BorderColor = Color.Blue
        m_Doc.Generate()
        Assert.AreEqual("Qty", grid.Cells(0, 1).Text)
        Assert.AreEqual("pen|2|1.50", String.Join("|", grid.Cells(1, 0).Text, grid.Cells(1, 1).Text, grid.Cells(1, 2).Text))
        Assert.AreEqual("ink|1|4.00", String.Join("|", grid.Cells(2, 0).Text, grid.Cells(2, 1).Text, grid.Cells(2, 2).Text))
        Assert.AreEqual("|3|0.75", String.Join("|", grid.Cells(3, 0).Text, grid.Cells(3, 1).Text, grid.Cells(3, 2).Text))
        Dim name As RectangleD = Bounds(grid.Cells(2, 0).RenderObject), price As RectangleD = Bounds(grid.Cells(2, 2).RenderObject)
        ' The price column is 50 percent and the name column 30 percent, so their width ratio is
        ' 50 / 30 = 5/3, about 1.667.
        Assert.AreEqual(5.0 / 3, price.Width / name.Width, 0.01)
        Assert.Greater(price.Y, Bounds(grid.Cells(1, 2).RenderObject).Y)
        Assert.AreEqual(Color.Blue, grid.Style.Borders.Left.Color)
    End Sub

    <Test>
    Public Sub ColumnFormatsSetAlignmentRotationWrapAndWidth()
        Dim grid As S1RenderGrid = NewGrid()
        ' The symbols set these properties: "~" turns word wrap off, ":" makes the text justified,
        ' "=" rotates it by 90 degrees, and "_" aligns it to the bottom. "+_5" is still expected
        ' to align left.
        grid.ColumnFormats("<10", "^12.5%", ">~20", ":=30", "+_5")
        Assert.AreEqual({AlignHorzEnum.Left, AlignHorzEnum.Center, AlignHorzEnum.Right, AlignHorzEnum.Justify, AlignHorzEnum.Left},
                        Enumerable.Range(0, 5).Select(Function(i) grid(i).Style.TextAlignHorz).ToArray())
        ' A "%" after the number is optional; "12.5%" and "10" both become percent widths.
        Assert.AreEqual("10%|12.5%|20%|30%|5%", String.Join("|", Enumerable.Range(0, 5).Select(Function(i) grid(i).Width.ToString())))
        Assert.IsFalse(grid(2).Style.WordWrap)
        Assert.AreEqual(90, grid(3).Style.TextAngle)
        Assert.AreEqual(AlignVertEnum.Bottom, grid(4).Style.TextAlignVert)
        ' Formats alone create one row, so FillCells in later tests starts writing at row 1.
        Assert.AreEqual(1, grid.Rows.Count)
    End Sub

    <Test>
    Public Sub AnotherColumnSeparatorSplitsFormatsAndTextsAndKeepsBlankParts()
        Dim grid As S1RenderGrid = NewGrid()
        ' The separator replaces "|" when splitting both formats and cell texts.
        grid.ColumnSeparator = ";"c
        ' "^" has no number, so the first column's width stays auto.
        grid.ColumnFormats("^", ">25")
        grid.FillCells("a;b")
        ' AppendCellText continues the row FillCells wrote. "" lands in column 2 as a blank cell
        ' and "c" in column 3.
        grid.AppendCellText("", "c")
        Assert.AreEqual("auto|25%", grid(0).Width.ToString() & "|" & grid(1).Width.ToString())
        Assert.AreEqual("a|b||c", String.Join("|", Enumerable.Range(0, 4).Select(Function(i) grid.Cells(1, i).Text)))
    End Sub

    <Test>
    Public Sub AHeadingStartingWithACaretIsRotated()
        Dim grid As S1RenderGrid = NewGrid()
        grid.ColumnFormats("<50|>50")
        ' The leading caret is removed from the heading text. It turns the heading 90 degrees and
        ' centres it vertically. The right-aligned plain heading is expected to get 2 points of
        ' right padding.
        grid.ColumnHeadings("^Total", "Name")
        Assert.AreEqual("Total", grid.Cells(0, 0).Text)
        Assert.AreEqual(90, grid.Cells(0, 0).RenderObject.Style.TextAngle)
        Assert.AreEqual(AlignVertEnum.Center, grid.Cells(0, 0).Style.TextAlignVert)
        Assert.AreEqual(0, grid.Cells(0, 1).RenderObject.Style.TextAngle)
        Assert.AreEqual(2, grid.Cells(0, 1).RenderObject.Style.Padding.Right.ConvertUnit(UnitTypeEnum.Point), 0.001)
        ' Writing headings moves the cursor to row 1, ready for data.
        Assert.AreEqual(1, grid.CurrentRowIndex)
    End Sub

    <Test>
    Public Sub AppendingMovesTheCursorAlongTheRow()
        Dim grid As S1RenderGrid = NewGrid()
        grid.ColumnHeadings("A|B|C|D")
        ' The two texts fill columns 0 and 1. The image then goes into column 2 as the cell's own
        ' object, and the cursor ends on column 3.
        grid.AppendCellText("a", "b")
        Dim image As New RenderImage(New Bitmap(4, 4))
        grid.AppendCellObject(image)
        Assert.AreEqual(3, grid.CurrentColumnIndex)
        Assert.AreEqual("a|b", grid.Cells(1, 0).Text & "|" & grid.Cells(1, 1).Text)
        Assert.AreSame(image, grid.Cells(1, 2).RenderObject)
        ' CellText writes into the current cell, column 3, without moving on. The next four calls
        ' name their column explicitly.
        grid.CellText("d")
        grid.CellBackColor(3, Color.Yellow)
        ' Column 0 spans two columns, so it covers column 1 as well.
        grid.CellSpan(0, 2)
        grid.CellTextAlignHorz(1, AlignHorzEnum.Right)
        grid.CellWordWrap(1, False)
        Assert.AreEqual("d", grid.CurrentCell.Text)
        Assert.AreEqual(Color.Yellow, grid.Cells(1, 3).CellStyle.BackColor)
        Assert.AreEqual(2, grid.Cells(1, 0).SpanCols)
        Assert.AreEqual(AlignHorzEnum.Right, grid.Cells(1, 1).CellStyle.TextAlignHorz)
        Assert.IsFalse(grid.Cells(1, 1).CellStyle.WordWrap)
        grid.MoveToNextCell()
        grid.MoveToNextCell()
        ' Two moves from column 3 are expected to end at 4, not 5. Column 4 is one past the last
        ' of the four heading columns.
        Assert.AreEqual(4, grid.CurrentColumnIndex)
    End Sub

    <Test>
    Public Sub InsertRowAddsARowAndStartsItsFirstCell()
        Dim grid As S1RenderGrid = NewGrid()
        ' Without formats or headings, the rows fill from row 0.
        grid.FillCells("a|b" & vbLf & "c|d")
        ' InsertRow adds row 2 at the end rather than shifting rows. Row 1 still holds "c", and
        ' the cursor moves to row 2, column 0.
        grid.InsertRow()
        Assert.AreEqual(3, grid.Rows.Count)
        Assert.AreEqual(2, grid.CurrentRowIndex)
        Assert.AreEqual(0, grid.CurrentColumnIndex)
        Assert.AreEqual("c", grid.Cells(1, 0).Text)
    End Sub

    <TestCase("abc", "cba"), TestCase("a", "a"), TestCase("", "")>
    Public Sub ReverseTurnsAStringAround(ByVal value As String, ByVal reversed As String)
        ' An empty string comes back empty, and one character comes back unchanged.
        Assert.AreEqual(reversed, basPrintPreviewMain.Reverse(value))
    End Sub
End Class
