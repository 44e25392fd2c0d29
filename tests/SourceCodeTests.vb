Imports C1.C1Preview
Imports S1PrintPreviewControl

''' <summary>
''' NUnit runs these tests on a single-threaded apartment thread, as the drawing and the error
''' dialog need.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class SourceCodeTests

    Private m_Doc As S1PrintDocument
    Private m_Canvas As S1RenderCanvas
    Private m_Listing As S1RenderSourceCode

    <SetUp>
    Public Sub NewListing()
        m_Doc = New S1PrintDocument
        m_Canvas = New S1RenderCanvas(m_Doc)
        m_Doc.Body.Children.Add(m_Canvas)
        m_Listing = New S1RenderSourceCode(m_Canvas, m_Doc)
        ' Marker images and connecting lines are turned on, so wrapped lines, outline markers and
        ' connectors get objects the tests can find.
        m_Listing.LineContinuationMarkerImage = New Bitmap(16, 16)
        m_Listing.OutlineMarkerImage = New Bitmap(16, 16)
        m_Listing.DrawConnectingLines = True
    End Sub

    Private Function Line(ByVal number As Integer, ByVal text As String, Optional ByVal level As Integer = 1,
                          Optional ByVal connection As LineConnectionType = LineConnectionType.None) As RenderObject
        ' The indent level and connection type are set before the line number, so they apply to
        ' the line it starts.
        m_Listing.CurrentIndentLevel = level
        m_Listing.CurrentLineConnectionType = connection
        m_Listing.RenderLineNumber(number)
        Dim ro As RenderObject = m_Listing.AppendText(text)
        m_Listing.NewLine()
        Return ro
    End Function

    Private Function Lines() As RenderTable
        m_Listing.Generate()
        ' The whole listing is expected to be one table, the first child of the canvas.
        Return CType(m_Canvas.Children(0), RenderTable)
    End Function

    Private Shared Function Text(ByVal table As RenderTable, ByVal row As Integer, ByVal col As Integer) As String
        Dim ro As RenderObject = table.Cells(row, col).RenderObject
        ' A text cell can hold either a RenderText or a RenderParagraph, and both carry Text.
        Return If(TypeOf ro Is RenderText, CType(ro, RenderText).Text, CType(ro, RenderParagraph).Text)
    End Function

    <Test>
    Public Sub AListingHasNumberedIndentedAndWrappedLines()
        Line(1, "Sub Main()", 1, LineConnectionType.Open)
        ' Five copies of the statement make a line long enough to wrap into a second row.
        Line(2, String.Join(" ", Enumerable.Repeat("Console.WriteLine(value)", 5)), 2)
        Line(3, "End Sub", 1, LineConnectionType.Close)
        Dim table As RenderTable = Lines()
        ' The closing line is the second-to-last row, so one more row follows it.
        Dim last As Integer = table.Cols.Count - 1, closing As Integer = table.Rows.Count - 2
        ' Numbers are padded to five digits. The wrapped continuation row shows " " instead of a
        ' number.
        Assert.AreEqual({"00001", "00002", " ", "00003"}, {Text(table, 0, 0), Text(table, 1, 0), Text(table, 2, 0), Text(table, closing, 0)})
        ' At level 1 the text is in column 4. Level 2 text moves right to column 5, and a
        ' continuation image is in the last column.
        Assert.AreEqual("Sub Main()", Text(table, 0, 4))
        Assert.IsInstanceOf(Of RenderPolygon)(table.Cells(0, 3).RenderObject)
        Assert.IsInstanceOf(Of RenderPolygon)(table.Cells(1, 3).RenderObject)
        Assert.IsInstanceOf(Of RenderImage)(table.Cells(1, last).RenderObject)
        StringAssert.StartsWith("Console.WriteLine(value) Console", Text(table, 1, 5))
        StringAssert.StartsWith(" ", Text(table, 2, 5))
        Assert.AreEqual(4, CType(table.Cells(closing, 3).RenderObject, RenderPolygon).Line.Points.Length)
        ' The closing line is laid out below the wrapped continuation row.
        Assert.Greater(table.Cells(closing, 0).RenderObject.Fragments(0).Bounds.Y, table.Cells(2, 5).RenderObject.Fragments(0).Bounds.Y)
    End Sub

    <Test>
    Public Sub OnlyMultiplesOfTheIncrementAreNumbered()
        m_Listing.LineNumberIncrement = 3
        For i As Integer = 1 To 6
            Line(i, "x")
        Next
        Dim table As RenderTable = Lines()
        Assert.AreEqual("||00003|||00006", String.Join("|", Enumerable.Range(0, 6).Select(Function(r) Text(table, r, 0))))
    End Sub

    <Test>
    Public Sub EachConnectionTypeDrawsItsConnectingLine()
        Dim types As LineConnectionType() = {LineConnectionType.Open, LineConnectionType.OpenClose, LineConnectionType.Continuous, LineConnectionType.Close, LineConnectionType.None}
        For i As Integer = 0 To types.Length - 1
            Line(i + 1, "x", 2, types(i))
        Next
        Dim table As RenderTable = Lines()
        Dim points As New List(Of Integer)
        For i As Integer = 0 To types.Length - 1
            Dim connector As RenderObject = table.Cells(i, 4).RenderObject
            points.Add(If(TypeOf connector Is RenderPolygon, CType(connector, RenderPolygon).Line.Points.Length, 0))
            ' At level 2, column 3 always holds a two-point connector, whatever the line's
            ' connection type.
            Assert.AreEqual(2, CType(table.Cells(i, 3).RenderObject, RenderPolygon).Line.Points.Length)
        Next
        ' Column 4 holds a connector with 4 points for Open, 5 for OpenClose, 2 for Continuous and
        ' 4 for Close. None gets no polygon and counts as 0.
        Assert.AreEqual({4, 5, 2, 4, 0}, points)
        ' The tag on the last column differs between the Open row and the Close row.
        Assert.AreEqual("00111", CStr(table.Cells(0, table.Cols.Count - 1).Tag).Substring(0, 5))
        Assert.AreEqual("00110", CStr(table.Cells(3, table.Cols.Count - 1).Tag).Substring(0, 5))
    End Sub

    <Test>
    Public Sub AClosedOutlineIsMarkedAndBoxed()
        Line(1, "plain")
        m_Listing.RenderLineNumber(2)
        m_Listing.RenderOutlineMarker()
        m_Listing.AppendText("Class Outline")
        m_Listing.NewLine()
        Dim table As RenderTable = Lines()
        ' The outline marker image is placed inside a RenderArea in column 1.
        Assert.IsInstanceOf(Of RenderImage)(CType(table.Cells(1, 1).RenderObject, RenderArea).Children(0))
        ' The outlined line's text cell gets a Gainsboro left border; the plain line gets none.
        Assert.AreEqual(Color.Gainsboro, table.Cells(1, 4).CellStyle.Borders.Left.Color)
        Assert.IsNull(table.Cells(0, 4).CellStyle.Borders.Left)
    End Sub

    <TestCase(True, "cba"), TestCase(False, "abc")>
    Public Sub ARestrictedDocumentReversesOneRunIn41(ByVal restricted As Boolean, ByVal line41 As String)
        m_Doc.Restricted = restricted
        Dim texts As New List(Of String)
        For i As Integer = 1 To 42
            texts.Add(CType(Line(i, "abc"), RenderParagraph).Text)
        Next
        ' Only the 41st line, at index 40, comes back reversed, and only when restricted. The 42nd
        ' line is unchanged either way.
        Assert.AreEqual(line41, texts(40))
        Assert.AreEqual("abc", texts(41))
    End Sub

    <Test>
    Public Sub NewPageAndStartOnNewPageBreakThePage()
        Dim first As RenderObject = Line(1, "first")
        m_Listing.NewPage()
        Dim second As RenderObject = Line(2, "second")
        m_Listing.RenderLineNumber(3)
        ' This is called after the line number but before the text, so the third line starts page
        ' 2. The second line is on page 1 after NewPage.
        m_Listing.StartCurrentTextOnNewPage()
        Dim third As RenderObject = m_Listing.AppendText("third")
        m_Listing.NewLine()
        m_Listing.Generate()
        Assert.AreEqual({0, 1, 2}, {first.Fragments(0).PageIndex, second.Fragments(0).PageIndex, third.Fragments(0).PageIndex})
    End Sub

    <Test>
    Public Sub ImagesAndDividersGoInTheTextArea()
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "listing-image.png")
        ' A real PNG file is written, because RenderImageInTextArea takes a file path.
        Call New Bitmap(8, 8).Save(file, Imaging.ImageFormat.Png)
        Line(1, "replaced")
        m_Listing.RenderImageInTextArea(file)
        m_Listing.DrawDividerLine(Color.Blue, 0)
        Dim divided As RenderObject = m_Listing.AppendText("divided")
        m_Listing.CheckforWraparound("divided")
        m_Listing.NewLine()
        Dim table As RenderTable = Lines()
        ' The image is expected in row 0's text cell, the row of the line written just before it.
        Assert.IsInstanceOf(Of RenderImage)(CType(table.Cells(0, 4).RenderObject, RenderArea).Children(0))
        ' The divider is expected to be a blue top border one pixel wide on the text that follows
        ' it.
        Assert.AreEqual("1pix", divided.Style.Borders.Top.Width.ToString())
        Assert.AreEqual(Color.Blue, divided.Style.Borders.Top.Color)
    End Sub

    <Test>
    Public Sub AnErrorIsShownWithItsStage()
        Dim shown As String = Nothing
        ' The error form opens modally during RenderLineNumber. The timer ticks inside its message
        ' loop, so its name and box texts are captured before the call returns.
        WhenDialogShows(Sub(dialog) shown = dialog.Name & ": " & String.Join(" ", All(Of TextBox)(dialog).Select(Function(t) t.Text)))
        ' An increment of 0 makes RenderLineNumber divide by zero. The test expects the exception
        ' to be shown on frmError rather than thrown.
        m_Listing.LineNumberIncrement = 0
        m_Listing.RenderLineNumber(1)
        StringAssert.StartsWith("frmError: ", shown)
        StringAssert.Contains("DivideByZeroException", shown)
    End Sub

    <Test>
    Public Sub EachCallThatSetsAContextIsTraced()
        ' Path.Combine returns the second path as it is when that path is rooted; otherwise it
        ' places it under the current directory.
        Dim log As String = IO.Path.Combine(Environment.CurrentDirectory, "c:\S1PrintPreviewControl.log")
        ' The log's length is recorded first, so only text written during this test is searched.
        Dim before As Integer = If(IO.File.Exists(log), IO.File.ReadAllText(log).Length, 0)
        Line(1, "traced")
        ' Each trace entry is the class name, two tabs, then the method name and ": ".
        StringAssert.Contains("S1RenderSourceCode" & vbTab & vbTab & "NewLine: ", IO.File.ReadAllText(log).Substring(before))
    End Sub
End Class
