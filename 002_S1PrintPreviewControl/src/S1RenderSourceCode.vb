' Lays out lines of source text as rows of a C1 RenderTable and passes the finished tables to a
' canvas for printing. Each row has a line number, an outline marker, one indent column per
' nesting step drawn with cloned connecting-line polygons, a merged text cell and a narrow
' continuation column. CreateLinesTable fixes a table's columns from the available page width.
' Callers append text runs to the current row's paragraph. AppendText measures each run against
' that width and breaks an overlong run onto further rows through NewLine, which commits the row
' and moves to the next one through PreparetNextLine. The working table, row index, paragraph and
' cached cells are shared state that these methods advance together, and the last table reaches
' the canvas only through Flush or Generate.
Option Explicit On
Option Infer Off

Imports Microsoft.VisualBasic
Imports System.Drawing
Imports C1.C1Preview

Public Class S1RenderSourceCode

    Private Const FLUSH_AFTER_LINES_COUNT As Integer = 10000
    Private Const COMPONENT_NAME As String = "S1RenderSourceCode"
    ''' <summary>
    ''' Width in twips of the last table column, which holds the continuation marker.
    ''' CreateLinesTable also subtracts it from the width left for text.
    ''' </summary>
    Private Const LINE_CONTINUATION_COLUMN_WIDTH As Double = 180
    ''' <summary>
    ''' Width of one "E" in the text style. The wrap tests in AppendText and CheckforWraparound add
    ''' it as a one-character margin, so a line wraps slightly before it would reach the page edge.
    ''' </summary>
    Dim m_CharWidth As Double

    ' ----------------------------------------------------------------
    '  Instance variables for object settings
    ' ----------------------------------------------------------------
    Private m_Wrapround As Boolean
    ''' <summary>
    ''' Width in twips that a row may use. The constructor sets it to the page width minus the left
    ''' and right margins.
    ''' </summary>
    Private m_AvailablePageWidth As Double
    Private m_ConnectingLinesColor As Color
    Private m_ConnectingLinesThickness As Long
    Private m_CurrentIndentLevel As Integer
    ''' <summary>
    ''' Connector that RenderConnectingLines draws for the row when NewLine commits it. A wrap
    ''' advances it through SetCurrentCLineConnectionType.
    ''' </summary>
    Private m_CurrentLineConnectionType As basPrintPreviewMain.LineConnectionType
    Private m_LineNumber As Integer = 1
    ''' <summary>
    ''' Row of m_rtLines that is being filled. The constructor starts it at -1,
    ''' CreateLinesTable(True) sets it to 0, and PreparetNextLine raises it by one for each later
    ''' row.
    ''' </summary>
    Private m_CurrentTableRowIndex As Integer
    Private m_diContinuationMarker As C1.C1Preview.DictionaryImage
    Private m_DrawConnectingLines As Boolean
    ''' <summary>
    ''' Image behind every continuation marker. Each marker gets its own RenderImage built around
    ''' this one image.
    ''' </summary>
    Private m_LineContinuationMarker As Image

    Private m_OutlineMarker As Image
    Private m_IndentSize As Integer
    ''' <summary>
    ''' Width in twips of one indent column. CreateLinesTable measures it as m_IndentSize "F"
    ''' characters in the line number style.
    ''' </summary>
    Private m_IndentWidth As Double
    Private m_KeywordStyle As Style
    ''' <summary>
    ''' CreateLinesTable sets this to 720 twips and subtracts it from the text budget, even when the
    ''' line number column itself is given zero width.
    ''' </summary>
    Private m_LineNumberColumnWidth As Double
    Private m_LineNumberDigits As Integer
    ''' <summary>
    ''' A line number is printed only on lines where LineNumber Mod this value is zero.
    ''' </summary>
    Private m_LineNumberIncrement As Integer
    Private m_LineNumberStyle As Style
    Private m_TextStyle As Style


    ' ----------------------------------------------------------------
    '  References to C1PrintDocument objects
    ' ----------------------------------------------------------------
    Private m_Canvas As S1RenderCanvas
    ''' <summary>
    ''' Exposed through the read-only Divider property.
    ''' </summary>
    Private m_RenderDivider As S1RenderDivider

    ' ----------------------------------------------------------------
    '  User option variables
    ' ----------------------------------------------------------------
    Private m_OutputLineNumbers As Boolean
    ''' <summary>
    ''' Holds the full page width in twips, as the constructor sets it, with no margins subtracted.
    ''' </summary>
    Private m_PageWidth As Double
    ''' <summary>
    ''' Used to measure text, through its Body, as well as for the Restricted flag and the final
    ''' Generate.
    ''' </summary>
    Private m_PrintDocument As S1PrintDocument
    Private m_ResetLineNumber As Boolean

    ' ----------------------------------------------------------------
    '  Render objects for common connecting lines
    ' ----------------------------------------------------------------
    Private m_rpClose As RenderPolygon
    Private m_rpContinuous As RenderPolygon
    Private m_rpOpen As RenderPolygon
    Private m_rpOpenClose As RenderPolygon
    ''' <summary>
    ''' Paragraph that collects the text runs of the current row. NewLine places it in the row's
    ''' text cell, and PreparetNextLine then starts a fresh one.
    ''' </summary>
    Private m_rpText As RenderParagraph

    ' ----------------------------------------------------------------
    '  Working table variables
    ' ----------------------------------------------------------------
    Private m_rtLines As RenderTable

    ' ----------------------------------------------------------------
    '  Often-referenced cells in the working table
    ' ----------------------------------------------------------------
    Private m_tcLineContinuationMarker As TableCell
    ''' <summary>
    ''' These cell references belong to the row at m_CurrentTableRowIndex, and PreparetNextLine
    ''' refreshes them. m_tcLineText is set only by MergeTextColumns, so between rows it still
    ''' points at the text cell of the row that NewLine last committed.
    ''' </summary>
    Private m_tcLineNumber As TableCell
    Private m_tcLineText As TableCell
    Private m_tcOutlineMarker As TableCell

    ''' <summary>
    ''' Counts appended runs while the document is Restricted. Once it reaches 40, the next run of
    ''' at least three characters goes through basPrintPreviewMain.Reverse and the count starts
    ''' again from zero.
    ''' </summary>
    Private m_ReverseCounter As Long = 0
    ''' <summary>
    ''' Marks that the current row has an outline marker, so NewLine draws a box around its text
    ''' cell. PreparetNextLine clears it for every new row.
    ''' </summary>
    Private m_isClosedOutline As Boolean

    ''' <summary>
    ''' Measures the real size of an indent cell by rendering a throwaway one-row table in a
    ''' temporary document. The sample rectangle sits in column 2, the first indent column, and an
    ''' "M" in column 3 gives the row the text's height. The fragment bounds come back in that
    ''' document's ResolvedUnit, and the polygon points are built in the same unit so the two agree.
    ''' </summary>
    Private Sub CreateConnectingLineGraphics()
        Const THIS_PROC As String = ""
        Dim lDoc As S1PrintDocument
        Dim dHeight As Double
        Dim rr As RenderRectangleFragment
        Dim rcSample As RenderRectangle, rtTemp As RenderTable
        Dim dWidth As Double, dX As Double

        Try

            basPrintPreviewMain.g_objTrace.SetContext(COMPONENT_NAME, "CreateConnectingLineGraphics", "")

            lDoc = New S1PrintDocument

            ' False leaves the working row index and isClosedOutline unchanged. The call still
            ' recomputes IndentWidth.
            rtTemp = CreateLinesTable(False)
            dWidth = 0
            dHeight = 0
            dX = 0
            rcSample = New RenderRectangle
            rcSample.X = 0
            rcSample.Y = 0
            rcSample.Width = "100%width"
            rcSample.Height = "100%height"
            rcSample.Style.ShapeLine = New LineDef("1pt", Color.Red)
            rtTemp.Cells(0, 2).RenderObject = rcSample
            rtTemp.Cells(0, 3).RenderObject = New RenderText("M", m_TextStyle)
            lDoc.StartDoc()
            lDoc.RenderBlock(rtTemp)
            lDoc.EndDoc()
            rr = rcSample.Fragments(0)
            dHeight = rr.Bounds.Height
            dWidth = rr.Bounds.Width
            ' dX is the horizontal step of each jog. Example: a cell 300 wide and 200 high gives
            ' dX 40, so the vertical stroke runs at x 220 and each branch reaches the right edge
            ' at x 300, half way down at y 100.
            dX = dHeight * 0.2

            ' m_CharWidth follows the text style, which is why a change of font size must rerun
            ' this method.
            m_CharWidth = CalcText("E", m_TextStyle)

            ' Open starts at the right edge half way down, steps left by dX, slopes down to the
            ' vertical stroke at 70% of the height and runs on to the bottom, so a block starts on
            ' this row and carries on below.
            m_rpOpen = New RenderPolygon
            With m_rpOpen.Line
                .Points = New UnitPoint() {New UnitPoint(New Unit(dWidth, lDoc.ResolvedUnit), New Unit(dHeight * 0.5, lDoc.ResolvedUnit)),
                                           New UnitPoint(New Unit(dWidth - dX, lDoc.ResolvedUnit), New Unit(dHeight * 0.5, lDoc.ResolvedUnit)),
                                           New UnitPoint(New Unit(dWidth - dX * 2.0, lDoc.ResolvedUnit), New Unit(dHeight * 0.7, lDoc.ResolvedUnit)),
                                           New UnitPoint(New Unit(dWidth - dX * 2.0, lDoc.ResolvedUnit), New Unit(dHeight, lDoc.ResolvedUnit))}
            End With
            m_rpOpen.Style.BackColor = Color.Transparent
            m_rpOpen.Line.Closed = False

            ' Continuous is the bare vertical stroke from top to bottom.
            m_rpContinuous = New RenderPolygon
            With m_rpContinuous.Line
                .Points = New UnitPoint() {New UnitPoint(New Unit(dWidth - dX * 2.0, lDoc.ResolvedUnit), New Unit(0, lDoc.ResolvedUnit)),
                                           New UnitPoint(New Unit(dWidth - dX * 2.0, lDoc.ResolvedUnit), New Unit(dHeight, lDoc.ResolvedUnit))}
            End With
            m_rpContinuous.Style.BackColor = Color.Transparent
            m_rpContinuous.Line.Closed = False


            ' OpenClose comes down from the top, jogs out to the right by dX at mid height and
            ' goes back to finish at the bottom.
            m_rpOpenClose = New RenderPolygon
            With m_rpOpenClose.Line
                .Points = New UnitPoint() {New UnitPoint(New Unit(dWidth - dX * 2.0, lDoc.ResolvedUnit), New Unit(0, lDoc.ResolvedUnit)),
                                           New UnitPoint(New Unit(dWidth - dX * 2.0, lDoc.ResolvedUnit), New Unit(dHeight * 0.3, lDoc.ResolvedUnit)),
                                           New UnitPoint(New Unit(dWidth - dX, lDoc.ResolvedUnit), New Unit(dHeight * 0.5, lDoc.ResolvedUnit)),
                                           New UnitPoint(New Unit(dWidth - dX * 2.0, lDoc.ResolvedUnit), New Unit(dHeight * 0.7, lDoc.ResolvedUnit)),
                                           New UnitPoint(New Unit(dWidth - dX * 2.0, lDoc.ResolvedUnit), New Unit(dHeight, lDoc.ResolvedUnit))}
            End With
            m_rpOpenClose.Style.BackColor = Color.Transparent
            m_rpOpenClose.Line.Closed = False

            ' Close comes down from the top, bends right at mid height and ends at the right edge
            ' without carrying on below.
            m_rpClose = New RenderPolygon
            With m_rpClose.Line
                .Points = New UnitPoint() {New UnitPoint(New Unit(dWidth - dX * 2.0, lDoc.ResolvedUnit), New Unit(0, lDoc.ResolvedUnit)),
                                           New UnitPoint(New Unit(dWidth - dX * 2.0, lDoc.ResolvedUnit), New Unit(dHeight * 0.3, lDoc.ResolvedUnit)),
                                           New UnitPoint(New Unit(dWidth - dX, lDoc.ResolvedUnit), New Unit(dHeight * 0.5, lDoc.ResolvedUnit)),
                                           New UnitPoint(New Unit(dWidth, lDoc.ResolvedUnit), New Unit(dHeight * 0.5, lDoc.ResolvedUnit))}

            End With
            m_rpClose.Style.BackColor = Color.Transparent
            m_rpClose.Line.Closed = False

            lDoc.Dispose()

        Catch ex As Exception
            basPrintPreviewMain.ShowError(ex, THIS_PROC)
        End Try
    End Sub

    ''' <summary>
    ''' Picks the connector for the continuation row after a wrap. An opened block carries on, so
    ''' Open and OpenClose become Continuous. A Close has already been drawn on the first part of
    ''' the line, so it becomes None. Continuous and None stay as they are.
    ''' </summary>
    Private Sub SetCurrentCLineConnectionType()

        Select Case m_CurrentLineConnectionType

            Case basPrintPreviewMain.LineConnectionType.Close
                m_CurrentLineConnectionType = basPrintPreviewMain.LineConnectionType.None

            Case basPrintPreviewMain.LineConnectionType.Continuous
                m_CurrentLineConnectionType = basPrintPreviewMain.LineConnectionType.Continuous

            Case basPrintPreviewMain.LineConnectionType.None
                m_CurrentLineConnectionType = basPrintPreviewMain.LineConnectionType.None

            Case basPrintPreviewMain.LineConnectionType.Open
                m_CurrentLineConnectionType = basPrintPreviewMain.LineConnectionType.Continuous

            Case basPrintPreviewMain.LineConnectionType.OpenClose
                m_CurrentLineConnectionType = basPrintPreviewMain.LineConnectionType.Continuous

        End Select

    End Sub

    ''' <summary>
    ''' Totals in twips the columns that text cannot use: the line number, outline and continuation
    ''' columns plus indent level + 1 indent columns. These are the continuous lines in columns 2 to
    ''' level + 1 and the connector column at level + 2, and the text starts at column level + 3.
    ''' Example: widths 720, 200 and 180 with 300-twip indents at level 1 give 720 + 200 + 180 + 600
    ''' = 1700. Column 2 stands for every indent width, and m_rtLines must already exist.
    ''' </summary>
    Private Function getUsedColumnsWidth() As Double

        Const THIS_PROC As String = ""
        Dim dReturn As Double

        Try
            basPrintPreviewMain.g_objTrace.SetContext(COMPONENT_NAME, "getUsedColumnsWidth", "")

            dReturn = m_rtLines.Cols(0).Width.ConvertUnit(UnitTypeEnum.Twips)
            dReturn = dReturn + m_rtLines.Cols(1).Width.ConvertUnit(UnitTypeEnum.Twips)
            dReturn = dReturn + m_rtLines.Cols(m_rtLines.Cols.Count - 1).Width.ConvertUnit(UnitTypeEnum.Twips)
            dReturn = dReturn + (m_rtLines.Cols(2).Width.ConvertUnit(UnitTypeEnum.Twips) * (m_CurrentIndentLevel + 1))

        Catch ex As Exception
            basPrintPreviewMain.ShowError(ex, THIS_PROC)
        End Try

        Return dReturn

    End Function

    ''' <summary>
    ''' Callers pass only Open, Continuous, OpenClose or Close. The thickness and colour are written
    ''' onto the shared template before cloning, so each clone carries the settings in force at that
    ''' moment.
    ''' </summary>
    Private Function RenderConnectingLine(ByVal contype As basPrintPreviewMain.LineConnectionType) As RenderPolygon
        Const THIS_PROC As String = ""

        basPrintPreviewMain.g_objTrace.SetContext(COMPONENT_NAME, "RenderConnectingLine", "")

        Dim rBase As RenderPolygon

        rBase = Nothing

        Try
            Select Case contype

                Case basPrintPreviewMain.LineConnectionType.Open
                    rBase = m_rpOpen

                Case basPrintPreviewMain.LineConnectionType.Continuous
                    rBase = m_rpContinuous

                Case basPrintPreviewMain.LineConnectionType.OpenClose
                    rBase = m_rpOpenClose

                Case basPrintPreviewMain.LineConnectionType.Close
                    rBase = m_rpClose

            End Select
            rBase.Style.ShapeLine = New LineDef(New Unit(m_ConnectingLinesThickness, UnitTypeEnum.Point), m_ConnectingLinesColor)
        Catch ex As Exception
            basPrintPreviewMain.ShowError(ex, THIS_PROC)
        End Try

        Return rBase.Clone()


    End Function

    ''' <summary>
    ''' Builds a new RenderImage on each call. It spans 98% of the cell, is centred horizontally,
    ''' sits at the top and is scaled down with its aspect ratio kept.
    ''' </summary>
    Private Function RenderLineContinuationMarker() As RenderObject
        Const THIS_PROC As String = ""
        Dim return_value As New RenderImage(m_LineContinuationMarker)
        Try
            basPrintPreviewMain.g_objTrace.SetContext(COMPONENT_NAME, "RenderLineContinuationMarker", "")

            return_value.Width = "98%"
            return_value.Style.ImageAlign.AlignHorz = C1.C1Preview.ImageAlignHorzEnum.Center
            return_value.Style.ImageAlign.AlignVert = ImageAlignVertEnum.Top
            return_value.Style.ImageAlign.BestFit = True
            return_value.Style.ImageAlign.KeepAspectRatio = True

        Catch ex As Exception
            basPrintPreviewMain.ShowError(ex, THIS_PROC)
        End Try
        Return return_value
    End Function

    ''' <summary>
    ''' Builds an empty working table whose column layout follows the page width. Example: 9360
    ''' available twips leave 9360 - 720 - 180 = 8460 for text, and a measured indent of 300 twips
    ''' gives 8460 \ 300 = 28 indent slots with 60 twips left over. reset decides whether the row
    ''' index and the outline flag start again. Because the fields are Integers, the Double
    ''' arithmetic is rounded into them.
    ''' </summary>
    <System.ComponentModel.Description("Create table to manage lines.")> _
    Private Function CreateLinesTable(Optional ByVal reset As Boolean = True) As RenderTable
        Const THIS_PROC As String = ""
        Dim return_value As New RenderTable()
        Try
            basPrintPreviewMain.g_objTrace.SetContext(COMPONENT_NAME, "CreateLinesTable", "")
            Dim _leftoverWidth As Integer

            Dim _textWidth As Integer
            Dim _indentColumns As Integer

            m_LineNumberColumnWidth = 720 '.5 inch
            _textWidth = AvailablePageWidth - m_LineNumberColumnWidth - LINE_CONTINUATION_COLUMN_WIDTH

            ' IndentWidth is recomputed on each call, so a change to IndentSize or to the line
            ' number style takes effect only in tables created afterwards.
            IndentWidth = Me.CalcText("".PadLeft(m_IndentSize, "F"c), Me.m_LineNumberStyle)
            _indentColumns = _textWidth \ IndentWidth
            _leftoverWidth = _textWidth - (IndentWidth * _indentColumns)

            If reset Then
                Me.m_CurrentTableRowIndex = 0
                Me.isClosedOutline = False
            End If
            ' The table starts empty, and each Cols(j) reference below defines column j. Layout: 0
            ' line number, 1 outline marker, 2.._indentColumns indent, then the leftover column,
            ' then the continuation column.
            With return_value
                .Style.Spacing.Top = 0
                .Style.Spacing.Bottom = 0
                .Style.Padding.Top = 0
                .Style.Padding.Bottom = 0
                .RowSizingMode = TableSizingModeEnum.Auto

                ' With line numbers off, column 0 still exists at zero width, so the column
                ' indices used elsewhere stay the same.
                If m_OutputLineNumbers = True Then
                    .Cols(0).Width = New Unit(m_LineNumberColumnWidth, UnitTypeEnum.Twips)
                Else
                    .Cols(0).Width = New Unit(0, UnitTypeEnum.Twips)
                End If
                .Cols(0).SizingMode = TableSizingModeEnum.Fixed
                .Cols(1).Width = New Unit(200, UnitTypeEnum.Twips)

                Dim j As Integer
                For j = 2 To _indentColumns
                    .Cols(j).Width = New Unit(IndentWidth, UnitTypeEnum.Twips)
                    .Cols(j).SizingMode = TableSizingModeEnum.Fixed
                Next
                ' After the loop j is _indentColumns + 1, or 2 when fewer than two indent columns
                ' fit. Example: with 28, columns 29 and 30 get 60 and 180 twips, giving 31
                ' columns.
                .Cols(j).Width = New Unit(_leftoverWidth, UnitTypeEnum.Twips)
                .Cols(j).SizingMode = TableSizingModeEnum.Fixed
                .Cols(j + 1).Width = New Unit(LINE_CONTINUATION_COLUMN_WIDTH, UnitTypeEnum.Twips)
                .Cols(j + 1).SizingMode = TableSizingModeEnum.Fixed

            End With

        Catch ex As Exception
            basPrintPreviewMain.ShowError(ex, THIS_PROC)
        End Try
        Return return_value
    End Function

    ''' <summary>
    ''' Counts spaces up to the first other character. Tabs end the count. Example: "   x" stops at
    ''' position 4, giving 3 spaces. A string of only spaces runs the loop out at Length + 1, which
    ''' the decrement turns into Length. An empty string skips the loop and returns "".
    ''' </summary>
    Private Function getLeadingSpaces(Line As String) As String
        Dim lcounter As Integer
        Dim leadingSpaces As String = ""

        For lcounter = 1 To Line.Length
            If Not Mid(Line, lcounter, 1) = " " Then
                Exit For
            End If
        Next
        lcounter -= 1

        If lcounter > 0 Then
            leadingSpaces = New String(" "c, lcounter)
        End If
        Return leadingSpaces
    End Function

    ''' <summary>
    ''' Adds an empty run in the current text style.
    ''' </summary>
    <System.ComponentModel.Description("Appends an empty string at the current editpoint.")> _
    Function AppendText() As RenderObject
        Return Me.AppendText("", m_TextStyle)
    End Function

    ''' <summary>
    ''' Uses the current text style.
    ''' </summary>
    <System.ComponentModel.Description("Appends text to the current line.")> _
    Function AppendText(Value As String) As RenderObject
        Return Me.AppendText(Value, m_TextStyle)
    End Function


    ''' <summary>
    ''' Needs a prepared row, because the break is set on the paragraph that PreparetNextLine
    ''' created.
    ''' </summary>
    Public Sub StartCurrentTextOnNewPage()
        m_rpText.BreakBefore = BreakEnum.Page

    End Sub

    ''' <summary>
    ''' Applies the same overflow test as AppendText, but to txtToRender alone without the text
    ''' already on the row, and only records the answer. Example: used 1700, text 7600 and a
    ''' 120-twip character give 9420, which exceeds 9360, so the flag becomes True. PreparetNextLine
    ''' clears the flag for every new row.
    ''' </summary>
    Public Sub CheckforWraparound(txtToRender As String)
        Const THIS_PROC As String = ""
        Try
            basPrintPreviewMain.g_objTrace.SetContext(COMPONENT_NAME, "CheckforWrapround", "")
            Dim _textWidth As Double = 0
            Dim _usedWidth As Double = 0
            ' A missing table here is created with reset, so the row index starts at zero.
            If m_rtLines Is Nothing Then
                PreparetNextLine()
            End If
            _usedWidth = Me.getUsedColumnsWidth
            _textWidth = Me.CalcText(txtToRender, Me.TextStyle)

            m_Wrapround = _usedWidth + _textWidth + m_CharWidth > Me.AvailablePageWidth

        Catch ex As Exception
            basPrintPreviewMain.ShowError(ex, THIS_PROC)
        End Try

    End Sub


    ''' <summary>
    ''' Adds a run to the current row and wraps when the row's existing text plus the run would
    ''' overflow. A run wider than a third of the free width is split at the longest prefix that
    ''' still fits, and the rest goes to a new row through a recursive call, which can split it
    ''' again. A shorter or one-character run moves whole to a new row. Each continuation row starts
    ''' with one space. Returns the paragraph of the row that received the last text.
    ''' </summary>
    <System.ComponentModel.Description("Appends text to the current line.")> _
    Function AppendText(txtToRender As String, style As Style) As RenderObject
        Const THIS_PROC As String = ""
        Try
            basPrintPreviewMain.g_objTrace.SetContext(COMPONENT_NAME, "AppendText", "")
            Dim _newPara As ParagraphText
            Dim _textWidth As Double = 0
            Dim _currentText As String
            Dim _usedWidth As Double = 0
            ' The setter rebuilds the connector templates when the font size changes. After this
            ' assignment the two font sizes below are equal, so in that test only missing
            ' templates lead to a rebuild.
            Me.TextStyle = style

            If m_rtLines Is Nothing Then
                PreparetNextLine()
            End If

            If (style.FontSize <> Me.TextStyle.FontSize) Or m_rpOpen Is Nothing Then
                CreateConnectingLineGraphics()
            End If

            _currentText = m_rpText.Text
            _usedWidth = Me.getUsedColumnsWidth
            _textWidth = Me.CalcText(_currentText + txtToRender, style)

            If _usedWidth + _textWidth + m_CharWidth > Me.AvailablePageWidth Then
                ' The marker goes on the row being left, in its last column, before NewLine
                ' commits that row.
                m_tcLineContinuationMarker.RenderObject = Me.RenderLineContinuationMarker

                Dim prefixLength As Integer = txtToRender.Length
                ' Example: with 9360 available and 1700 used, a third of the free width is 2553
                ' twips, so a 3000-twip run is split while a 2000-twip run moves whole.
                If Me.CalcText(txtToRender, style) > ((Me.AvailablePageWidth - _usedWidth) / 3) And prefixLength > 1 Then
                    While prefixLength > 0
                        _textWidth = Me.CalcText(_currentText + txtToRender.Substring(0, prefixLength), style)

                        ' The split test uses a strict < while the first test uses >, so a prefix
                        ' that exactly fills the row is not accepted.
                        If _usedWidth + _textWidth + m_CharWidth < Me.AvailablePageWidth Then
                            _newPara = New ParagraphText(txtToRender.Substring(0, prefixLength), style)
                            m_rpText.Content.Add(_newPara)

                            NewLine()
                            SetCurrentCLineConnectionType()

                            ' The cut can fall inside a word. Trimming the rest drops its leading
                            ' and trailing spaces before the single space is added.
                            txtToRender = " " + txtToRender.Substring(prefixLength).Trim()
                            AppendText(txtToRender, style)

                            Return m_rpText
                        End If
                        prefixLength -= 1
                    End While
                    ' start whole new line
                    If prefixLength = 0 Then
                        NewLine()
                        SetCurrentCLineConnectionType()
                        txtToRender = " " + txtToRender
                    End If
                Else
                    ' start whole new line
                    NewLine()
                    SetCurrentCLineConnectionType()
                    txtToRender = " " + txtToRender
                End If
            End If

            ' The prefix added by a split does not pass through this counter; only the run that
            ' ends a call does.
            If m_PrintDocument.Restricted Then
                If m_ReverseCounter >= 40 And txtToRender.Length >= 3 Then
                    txtToRender = basPrintPreviewMain.Reverse(txtToRender)
                    m_ReverseCounter = -1
                End If

                m_ReverseCounter = m_ReverseCounter + 1
            End If

            _newPara = New ParagraphText(txtToRender, style)
            m_rpText.Content.Add(_newPara)
        Catch ex As Exception
            basPrintPreviewMain.ShowError(ex, THIS_PROC)
        End Try

        Return m_rpText
    End Function

    ''' <summary>
    ''' The RenderText is attached to the document body only while it is measured, so that it sizes
    ''' within the document, and is removed again at once. This method has no Try, so failures reach
    ''' the caller.
    ''' </summary>
    <System.ComponentModel.Description("Returns the height a string in twips.")> _
    Function CalcHeight(Text As String, TextStyle As Style) As Double
        Dim MyRenderObject As RenderText
        Dim MySize As SizeD

        MyRenderObject = New RenderText(Text, TextStyle)
        m_PrintDocument.Body.Children.Add(MyRenderObject)
        MySize = MyRenderObject.CalcSize("auto", "auto")
        m_PrintDocument.Body.Children.Remove(MyRenderObject)
        Return MySize.Height
    End Function

    ''' <summary>
    ''' Measures a string the same way as CalcHeight. On failure it shows a message box and returns
    ''' 0, and callers that divide by or compare against the width receive that zero.
    ''' </summary>
    <System.ComponentModel.Description("Returns the width of a string in twips.")> _
    Function CalcText(Text As String, TextStyle As Style) As Double
        Dim return_value As Double
        Try
            Dim MyRenderObject As RenderText

            MyRenderObject = New RenderText(Text, TextStyle)
            m_PrintDocument.Body.Children.Add(MyRenderObject)

            Dim MySize As SizeD = MyRenderObject.CalcSize("auto", "auto")
            m_PrintDocument.Body.Children.Remove(MyRenderObject)
            return_value = MySize.Width
        Catch ex As Exception
            MsgBox("CalcText failed:" + Text + " " + ex.ToString)
        End Try

        Return return_value
    End Function

    ''' <summary>
    ''' Returns the paragraph of the row being filled, which is the one that AppendText returns.
    ''' </summary>
    <System.ComponentModel.Description("Get the last rendered paragraph object into the text part of the line.")> _
    Function LastRenderedObject() As RenderObject
        Return m_rpText
    End Function

    ''' <summary>
    ''' A thickness of zero or less becomes 1, so 0 gives a "1pix" top border. Without a current
    ''' paragraph nothing is drawn.
    ''' </summary>
    Public Sub DrawDividerLine(ByVal color As Color, ByVal Thickness As Short)

        If Thickness <= 0 Then Thickness = 1

        If m_rpText IsNot Nothing Then
            m_rpText.Style.Borders.Top = New LineDef(Thickness.ToString + "pix", color)
        End If
    End Sub

    ''' <summary>
    ''' Flushes first so that the rows still in the working table are part of the generated
    ''' document.
    ''' </summary>
    Public Sub Generate()
        Me.Flush()
        m_PrintDocument.Generate()
    End Sub

    ''' <summary>
    ''' The canvas takes the table, and the reference is cleared so that the next call that needs a
    ''' row creates a new table.
    ''' </summary>
    Sub Flush()
        If m_rtLines IsNot Nothing Then
            m_Canvas.Children.Add(m_rtLines)
            m_rtLines = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The text cell starts at column level + 3 and spans up to, but not including, the
    ''' continuation column. Example: 31 columns at level 1 start at column 4 and span 31 - 1 - 4 =
    ''' 26 columns, covering 4 to 29. When the span would be zero or less, no span is set but the
    ''' cell is still used for text.
    ''' </summary>
    <System.ComponentModel.Description("Merges row columns that contain the line text.")> _
    Sub MergeTextColumns()
        Const THIS_PROC As String = ""
        Try
            basPrintPreviewMain.g_objTrace.SetContext(COMPONENT_NAME, "MergeTextColumns", "")
            If m_rtLines.Cols.Count - 1 - (m_CurrentIndentLevel + 3) > 0 Then
                With m_rtLines.Cells(m_CurrentTableRowIndex, m_CurrentIndentLevel + 3)
                    .SpanCols = m_rtLines.Cols.Count - 1 - (m_CurrentIndentLevel + 3)
                End With
            End If

            m_tcLineText = m_rtLines.Cells(m_CurrentTableRowIndex, m_CurrentIndentLevel + 3)

        Catch ex As Exception
            basPrintPreviewMain.ShowError(ex, THIS_PROC)
        End Try

    End Sub

    ''' <summary>
    ''' The order matters. MergeTextColumns sets m_tcLineText, the paragraph and outline box then go
    ''' into that cell, and the connectors use the current row's continuation cell. Only after that
    ''' does PreparetNextLine move all the cell references and m_rpText to the next row.
    ''' </summary>
    <System.ComponentModel.Description("Flushes the current contents of the current line and prepares the next line.")> _
    Sub NewLine()
        Const THIS_PROC As String = ""
        Try
            basPrintPreviewMain.g_objTrace.SetContext(COMPONENT_NAME, "NewLine", "")
            ' After a Flush the new table is created without reset, and PreparetNextLine then
            ' advances the row index, so rows keep counting from the flushed table. The fresh
            ' paragraph that PreparetNextLine creates replaces whatever m_rpText held.
            If m_rtLines Is Nothing Then
                Me.m_rtLines = CreateLinesTable(False)
                Me.PreparetNextLine()
            End If
            Me.MergeTextColumns()
            Me.m_tcLineText.RenderObject = m_rpText

            If Me.isClosedOutline Then
                Me.RenderOutlineBox()
            End If
            Me.RenderConnectingLines()
            m_rpText = Nothing

            PreparetNextLine()
        Catch ex As Exception
            basPrintPreviewMain.ShowError(ex, THIS_PROC)
        End Try
    End Sub

    <System.ComponentModel.Description("Flushes the current contents of the current line and prepares the next line.")> _
    Sub NewPage()
        Const THIS_PROC As String = ""
        Try
            basPrintPreviewMain.g_objTrace.SetContext(COMPONENT_NAME, "NewPage", "")
            ' The page break is added only once the row index has passed zero. The working table
            ' goes on the canvas first, so its rows stay before the break.
            If m_CurrentTableRowIndex > 0 Then
                Me.Flush()
                ' The empty object carries the page break, so the table that the next row creates
                ' starts on the new page.
                Dim myRenderEmpty As New RenderEmpty
                myRenderEmpty.BreakBefore = BreakEnum.Page
                m_Canvas.Children.Add(myRenderEmpty)
            End If
        Catch ex As Exception
            basPrintPreviewMain.ShowError(ex, THIS_PROC)
        End Try
    End Sub


    ''' <summary>
    ''' The first call after a Flush creates the table with reset at row 0, and later calls move
    ''' down one row. Indexing a row adds it to the table.
    ''' </summary>
    <System.ComponentModel.Description("Prepare next line.")> _
    Sub PreparetNextLine()
        Const THIS_PROC As String = ""
        Try
            basPrintPreviewMain.g_objTrace.SetContext(COMPONENT_NAME, "PreparetNextLine", "")
            If m_rtLines Is Nothing Then
                m_rtLines = CreateLinesTable(True)
            Else
                m_CurrentTableRowIndex = m_CurrentTableRowIndex + 1
            End If

            m_tcLineNumber = m_rtLines.Cells(m_CurrentTableRowIndex, 0)
            m_tcOutlineMarker = m_rtLines.Cells(m_CurrentTableRowIndex, 1)
            m_tcLineContinuationMarker = m_rtLines.Cells(m_CurrentTableRowIndex, m_rtLines.Cols.Count - 1)

            If m_OutputLineNumbers Then
                'Sets the line number column.
                With m_rtLines.Cells(m_CurrentTableRowIndex, 0)
                    ' Both branches give the cell a one-space RenderText, because the UserData
                    ' below is stored on the cell's RenderObject, which must exist.
                    .RenderObject = New RenderText(" ", Me.LineNumberStyle)
                    With Me.m_rtLines.Cells(m_CurrentTableRowIndex, 0).Style
                        .Borders.Right = New LineDef(New Unit(1, UnitTypeEnum.Point), Color.LightGray)
                        .TextAlignHorz = AlignHorzEnum.Center
                        .Padding.Right = "1pt"
                    End With
                End With
            Else
                With m_rtLines.Cells(m_CurrentTableRowIndex, 0)
                    .RenderObject = New RenderText(" ", Me.LineNumberStyle)
                End With
            End If
            ' Records the indent level in force when the row was opened.
            m_tcLineNumber.RenderObject.UserData = m_CurrentIndentLevel

            m_rpText = New RenderParagraph
            ' Every row starts with no wrap flagged and no outline box.
            m_Wrapround = False
            m_isClosedOutline = False

        Catch ex As Exception
            basPrintPreviewMain.ShowError(ex, THIS_PROC)
        End Try
    End Sub

    ''' <summary>
    ''' Fills indent columns 2 to level + 1 with continuous strokes and puts the row's own connector
    ''' in column level + 2. It records the pattern in the continuation cell's Tag as one digit per
    ''' column. Example: level 2 with Open in a 31-column table gives "00111" followed by 26 zeros.
    ''' Close writes a 0 for its column. None draws nothing and adds no digit, and the zero padding
    ''' fills that place. With DrawConnectingLines off, neither the cells nor the Tag change.
    ''' </summary>
    <System.ComponentModel.Description("Renders connecting lines for the current line.")> _
    Sub RenderConnectingLines()
        Const THIS_PROC As String = ""
        Try
            basPrintPreviewMain.g_objTrace.SetContext(COMPONENT_NAME, "RenderConnectingLines", "")
            Dim lcounter As Integer
            Dim strMatrix As String = "00"

            If DrawConnectingLines Then

                For lcounter = 0 To m_CurrentIndentLevel - 1
                    strMatrix = strMatrix + "1"
                Next

                Select Case Me.m_CurrentLineConnectionType

                    Case basPrintPreviewMain.LineConnectionType.None

                    Case basPrintPreviewMain.LineConnectionType.Open
                        m_rtLines.Cells(m_CurrentTableRowIndex, m_CurrentIndentLevel + 2).RenderObject = Me.RenderConnectingLine(basPrintPreviewMain.LineConnectionType.Open)
                        strMatrix = strMatrix + "1"

                    Case basPrintPreviewMain.LineConnectionType.OpenClose
                        m_rtLines.Cells(m_CurrentTableRowIndex, m_CurrentIndentLevel + 2).RenderObject = Me.RenderConnectingLine(basPrintPreviewMain.LineConnectionType.OpenClose)
                        strMatrix = strMatrix + "1"

                    Case basPrintPreviewMain.LineConnectionType.Close
                        m_rtLines.Cells(m_CurrentTableRowIndex, m_CurrentIndentLevel + 2).RenderObject = Me.RenderConnectingLine(basPrintPreviewMain.LineConnectionType.Close)
                        strMatrix = strMatrix + "0"

                    Case basPrintPreviewMain.LineConnectionType.Continuous
                        m_rtLines.Cells(m_CurrentTableRowIndex, m_CurrentIndentLevel + 2).RenderObject = Me.RenderConnectingLine(basPrintPreviewMain.LineConnectionType.Continuous)
                        strMatrix = strMatrix + "1"

                End Select


                For lcounter = 0 To m_CurrentIndentLevel - 1
                    m_rtLines.Cells(m_CurrentTableRowIndex, lcounter + 2).RenderObject = Me.RenderConnectingLine(basPrintPreviewMain.LineConnectionType.Continuous)
                Next


                strMatrix = strMatrix.PadRight(Me.m_rtLines.Cols.Count, "0"c)
                m_tcLineContinuationMarker.Tag = strMatrix
            End If
        Catch ex As Exception
            basPrintPreviewMain.ShowError(ex, THIS_PROC)
        End Try
    End Sub

    ''' <summary>
    ''' The image replaces whatever m_tcLineText holds, which between rows is the text cell of the
    ''' row NewLine last committed. A file that cannot be loaded ends in ShowError.
    ''' </summary>
    Public Sub RenderImageInTextArea(Filename As String)
        Const THIS_PROC As String = ""
        Try
            basPrintPreviewMain.g_objTrace.SetContext(COMPONENT_NAME, "RenderImageInTextArea", "")
            Dim myRenderArea As New RenderArea
            Dim myRenderImage As New RenderImage

            myRenderImage.Image = Image.FromFile(Filename)
            myRenderImage.Style.FlowAlignChildren = FlowAlignEnum.Center
            myRenderArea.Children.Add(myRenderImage)

            m_tcLineText.RenderObject = myRenderArea
        Catch ex As Exception
            basPrintPreviewMain.ShowError(ex, THIS_PROC)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the number and prints it only on multiples of LineNumberIncrement. Example: an
    ''' increment of 5 prints 5, 10 and 15 and leaves the other rows blank. An increment of zero
    ''' makes Mod throw, which ends in ShowError. The object that ends up in the cell is also handed
    ''' to the document's roLineNumber.
    ''' </summary>
    <System.ComponentModel.Description("Render line number.")> _
    Sub RenderLineNumber(NewLineNumber As Integer)
        Const THIS_PROC As String = ""
        Try
            basPrintPreviewMain.g_objTrace.SetContext(COMPONENT_NAME, "RenderLineNumber", "")
            If m_rtLines Is Nothing Then
                PreparetNextLine()
            End If

            Me.LineNumber = NewLineNumber

            m_tcLineNumber = m_rtLines.Cells(m_CurrentTableRowIndex, 0)

            If ((LineNumber Mod LineNumberIncrement) = 0) Then
                ' Numbers are padded to at least LineNumberDigits digits, for example 42 becomes
                ' "00042" with the default five. Larger numbers print more digits.
                m_tcLineNumber.RenderObject = New RenderText(LineNumber.ToString("".PadLeft(m_LineNumberDigits, "0"c)), m_LineNumberStyle)
                ' The column is sized to one zero more than the padded number.
                m_rtLines.Cols(0).Width = New Unit(CalcText("".PadLeft(m_LineNumberDigits + 1, "0"c), m_LineNumberStyle), UnitTypeEnum.Twips)
            Else
                m_tcLineNumber.RenderObject = New RenderText("", m_LineNumberStyle)
            End If

            m_PrintDocument.roLineNumber = m_tcLineNumber.RenderObject

        Catch ex As Exception
            basPrintPreviewMain.ShowError(ex, THIS_PROC)
        End Try

    End Sub

    ''' <summary>
    ''' Places the outline image at the left of column 1 and centres it vertically without scaling
    ''' it to the cell. It must be called after PreparetNextLine and before NewLine, because
    ''' PreparetNextLine clears the flag set here and NewLine reads it.
    ''' </summary>
    <System.ComponentModel.Description("Render Outline marker.")> _
    Sub RenderOutlineMarker()
        Const THIS_PROC As String = ""
        Try
            basPrintPreviewMain.g_objTrace.SetContext(COMPONENT_NAME, "RenderOutlineMarker", "")
            Dim myRenderArea As New RenderArea
            Dim myRenderImage As New RenderImage(Me.m_OutlineMarker)
            With myRenderImage.Style
                .ImageAlign.AlignHorz = C1.C1Preview.ImageAlignHorzEnum.Left
                .ImageAlign.AlignVert = ImageAlignVertEnum.Center
                .ImageAlign.BestFit = False
                .ImageAlign.KeepAspectRatio = True
                .ImageAlign.StretchHorz = False
            End With

            myRenderArea.Children.Add(myRenderImage)
            m_tcOutlineMarker.RenderObject = myRenderArea

            Me.isClosedOutline = True
        Catch ex As Exception
            basPrintPreviewMain.ShowError(ex, THIS_PROC)
        End Try
    End Sub

    ''' <summary>
    ''' Draws a thin border on all sides of the text cell that MergeTextColumns set for the row.
    ''' </summary>
    <System.ComponentModel.Description("Render Outline Box.")> _
    Sub RenderOutlineBox()
        Const THIS_PROC As String = ""
        Try
            basPrintPreviewMain.g_objTrace.SetContext(COMPONENT_NAME, "RenderOutlineBox", "")
            m_tcLineText.CellStyle.Borders.All = New LineDef(".5pt", Color.Gainsboro)
        Catch ex As Exception
            basPrintPreviewMain.ShowError(ex, THIS_PROC)
        End Try
    End Sub

    ' ----------------------------------------------------------------
    '  Instance variable property procedures
    ' ----------------------------------------------------------------
    Public Property TextStyle() As Style
        Get
            Return m_TextStyle
        End Get
        Set(ByVal Value As Style)
            ' m_TextStyle must already be set, which the constructor ensures. The connector shapes
            ' and m_CharWidth come from the text's size, so a change of font size rebuilds them.
            Dim fontSizeChanged As Boolean = m_TextStyle.FontSize <> Value.FontSize
            m_TextStyle = Value
            If fontSizeChanged Then

                CreateConnectingLineGraphics()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Values of 5 or more are stored as 3, and smaller values are kept as given. Example: 8
    ''' becomes 3, 4 stays 4. The size counts characters, and CreateLinesTable turns it into
    ''' IndentWidth.
    ''' </summary>
    Public Property IndentSize() As Integer
        Get
            Return m_IndentSize
        End Get
        Set(ByVal Value As Integer)
            If Value >= 5 Then
                Value = 3
            End If
            m_IndentSize = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts at indent level 1 with no connector and row index -1. Both styles are added as
    ''' children of the document's style. m_TextStyle is assigned directly because the TextStyle
    ''' setter reads the old value. The marker images are not set here and must be supplied through
    ''' their write-only properties before markers are rendered.
    ''' </summary>
    Public Sub New(ByVal Canvas As S1RenderCanvas, ByVal PrintDocument As S1PrintDocument)
        m_Canvas = Canvas
        m_CurrentIndentLevel = 1
        m_CurrentLineConnectionType = basPrintPreviewMain.LineConnectionType.None
        m_CurrentTableRowIndex = -1
        m_IndentSize = 1
        m_LineNumberDigits = 5
        m_LineNumberIncrement = 1
        m_PrintDocument = PrintDocument
        m_LineNumberStyle = PrintDocument.Style.Children.Add

        m_OutputLineNumbers = True
        m_RenderDivider = New S1RenderDivider
        m_ResetLineNumber = False
        m_rpClose = Nothing
        m_rpContinuous = Nothing
        m_rpOpen = Nothing
        m_rpOpenClose = Nothing
        m_TextStyle = m_PrintDocument.Style.Children.Add()
        m_PrintDocument.TagOpenParen = "~~~["
        m_PrintDocument.TagCloseParen = "~~~]"

        ' Example: a 12240-twip page with 1440-twip margins on each side leaves 9360 twips for
        ' rows.
        AvailablePageWidth = m_PrintDocument.PageLayout.PageSettings.Width.ConvertUnit(UnitTypeEnum.Twips)
        AvailablePageWidth = AvailablePageWidth - m_PrintDocument.PageLayout.PageSettings.LeftMargin.ConvertUnit(UnitTypeEnum.Twips)
        AvailablePageWidth = AvailablePageWidth - m_PrintDocument.PageLayout.PageSettings.RightMargin.ConvertUnit(UnitTypeEnum.Twips)
        Me.PageWidth = m_PrintDocument.PageLayout.PageSettings.Width.ConvertUnit(UnitTypeEnum.Twips)
    End Sub

    ''' <summary>
    ''' Wrap checks read this value at once, while column layouts take it only when CreateLinesTable
    ''' next runs.
    ''' </summary>
    <System.ComponentModel.Description("Returns page width after margins have been subtracted.")> _
    Public Property AvailablePageWidth() As Double
        Get
            Return m_AvailablePageWidth
        End Get
        Set(ByVal Value As Double)
            m_AvailablePageWidth = Value
        End Set
    End Property

    <System.ComponentModel.Description("Returns or sets the color for connecting lines.")> _
    Public Property ConnectingLinesColor() As Color
        Get
            Return m_ConnectingLinesColor
        End Get
        Set(ByVal Value As Color)
            m_ConnectingLinesColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Taken as points when RenderConnectingLine builds the line definition.
    ''' </summary>
    <System.ComponentModel.Description("Returns or sets the line thickness for connecting lines.")> _
    Public Property ConnectingLinesThickness() As Long
        Get
            Return m_ConnectingLinesThickness
        End Get
        Set(ByVal Value As Long)
            m_ConnectingLinesThickness = Value
        End Set
    End Property

    ''' <summary>
    ''' Negative levels are clamped to 0. The level decides how many continuous strokes are drawn
    ''' and at which column the text cell starts when NewLine commits the row.
    ''' </summary>
    <System.ComponentModel.Description("Get set current indent level")> _
    Public Property CurrentIndentLevel() As Integer
        Get
            Return m_CurrentIndentLevel
        End Get
        Set(ByVal Level As Integer)
            m_CurrentIndentLevel = Level
            If m_CurrentIndentLevel < 0 Then m_CurrentIndentLevel = 0
        End Set
    End Property

    ''' <summary>
    ''' Read when NewLine commits the row, and advanced by AppendText after each wrap.
    ''' </summary>
    <System.ComponentModel.Description("Get set the type of connecting line for the current line")> _
    Public Property CurrentLineConnectionType() As basPrintPreviewMain.LineConnectionType
        Get
            Return m_CurrentLineConnectionType
        End Get
        Set(ByVal Value As basPrintPreviewMain.LineConnectionType)
            m_CurrentLineConnectionType = Value
        End Set
    End Property

    ''' <summary>
    ''' RenderLineNumber overwrites this with the number it is given.
    ''' </summary>
    Public Property LineNumber() As Integer
        Get
            Return m_LineNumber
        End Get
        Set(ByVal Number As Integer)
            m_LineNumber = Number
        End Set
    End Property

    Public ReadOnly Property Divider() As S1RenderDivider
        Get
            Return m_RenderDivider
        End Get
    End Property


    ''' <summary>
    ''' When False, no indent cell gets a polygon and the continuation cell's Tag is left unchanged.
    ''' </summary>
    <System.ComponentModel.Description("Returns or sets is connecting lines are to be drawn.")> _
    Public Property DrawConnectingLines() As Boolean
        Get
            Return m_DrawConnectingLines
        End Get
        Set(ByVal Value As Boolean)
            m_DrawConnectingLines = Value
        End Set
    End Property

    <System.ComponentModel.Description("Get/set indent size in twips")> _
    Private Property IndentWidth() As Double
        Get
            Return m_IndentWidth
        End Get
        Set(ByVal Value As Double)
            m_IndentWidth = Value
        End Set
    End Property

    <System.ComponentModel.Description("Sets the image to be used for rendering the line continuation marker.")> _
    Public WriteOnly Property LineContinuationMarkerImage() As Image
        Set(ByVal Value As Image)
            m_LineContinuationMarker = Value
        End Set
    End Property

    ''' <summary>
    ''' Minimum digit count for printed line numbers. It also sets the width of column 0 in
    ''' RenderLineNumber.
    ''' </summary>
    Public Property LineNumberDigits() As Integer
        Get
            Return m_LineNumberDigits
        End Get
        Set(ByVal Value As Integer)
            m_LineNumberDigits = Value
        End Set
    End Property

    ''' <summary>
    ''' A number is printed when LineNumber Mod this value is zero, so 0 is not a usable value.
    ''' </summary>
    Public Property LineNumberIncrement() As Integer
        Get
            Return m_LineNumberIncrement
        End Get
        Set(ByVal Value As Integer)
            m_LineNumberIncrement = Value
        End Set
    End Property

    ''' <summary>
    ''' Used for the line number cells and also for measuring the indent width.
    ''' </summary>
    <System.ComponentModel.Description("Returns or sets the text color used for line numbers")> _
    <System.ComponentModel.Browsable(False)> _
    Public Property LineNumberStyle() As Style
        Get
            Return m_LineNumberStyle
        End Get
        Set(ByVal Value As Style)
            m_LineNumberStyle = Value
        End Set
    End Property

    <System.ComponentModel.Description("Sets the image to be used for rendering the Outlines.")> _
    Public WriteOnly Property OutlineMarkerImage() As Image
        Set(ByVal Value As Image)
            m_OutlineMarker = Value
        End Set
    End Property

    ''' <summary>
    ''' Read when a table is created and when each row is prepared.
    ''' </summary>
    Public Property OutputLineNumbers() As Boolean
        Get
            Return m_OutputLineNumbers
        End Get
        Set(ByVal Value As Boolean)
            m_OutputLineNumbers = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the full page width that the constructor sets, not the width after margins.
    ''' </summary>
    <System.ComponentModel.Description("Returns page width after margins have been subtracted.")> _
    Public Property PageWidth() As Double
        Get
            Return m_PageWidth
        End Get
        Set(ByVal Value As Double)
            m_PageWidth = Value
        End Set
    End Property

    ''' <summary>
    ''' Set by RenderOutlineMarker and cleared for each new row.
    ''' </summary>
    <System.ComponentModel.Description("Returns or sets is the current line is a closed Outline.")> _
    Public Property isClosedOutline() As Boolean
        Get
            Return m_isClosedOutline
        End Get
        Set(ByVal Value As Boolean)
            m_isClosedOutline = Value
        End Set
    End Property

    Public Property ResetLineNumber() As Boolean
        Get
            Return m_ResetLineNumber
        End Get
        Set(ByVal Value As Boolean)
            m_ResetLineNumber = Value
        End Set
    End Property
End Class
