' Builds a table from delimited strings: parts split on a column separator ("|" by default) become
' cells, and parts split on a row separator (line feed) become rows. ColumnFormats inserts a
' header row at index 0 and turns short code strings into each column's alignment and width.
' ColumnHeadings then fills row 0 and moves the current row to 1. FillCells appends whole rows
' below the existing ones, while AppendCellText, AppendCellObject and InsertRow write cell by cell
' through the shared current row and column indices. Because ColumnFormats inserts a row at 0, it
' must run before ColumnHeadings, or the headings are pushed down into row 1.
Option Explicit On 

Imports C1.C1Preview

Public Class S1RenderGrid
    Inherits C1.C1Preview.RenderTable
    Private COMPONENT_NAME As String = "S1RenderGrid"
    ' you can set different separator
    Private m_ColumnSeparator As Char
    ''' <summary>
    ''' Holds the position used by CellText, AppendCellText, AppendCellObject and the Current
    ''' properties. It starts at row 0, column 0.
    ''' </summary>
    Private m_CurrentColumnIndex As Integer
    Private m_CurrentRowIndex As Integer
    ' internal: 
    Private m_HeaderStyle As C1.C1Preview.Style
    Private m_TextStyle As C1.C1Preview.Style
    Private m_CurrentStyle As C1.C1Preview.Style


    ' Header Style
    Private m_HeaderBackgroundColor As System.Drawing.Color
    Private m_HeaderFont As System.Drawing.Font
    Private m_HeaderTextColor As System.Drawing.Color
    Private m_objOutputCanvas As S1RenderCanvas
    Private m_RowSeparator As Char

    ''' <summary>
    ''' Writes into the cell at the current row and column without advancing either index, replacing
    ''' any render object already there.
    ''' </summary>
    Function CellText(ByVal Text As String) As C1.C1Preview.RenderObject

        Dim ro As New C1.C1Preview.RenderText(Text)
        MyBase.Cells(m_CurrentRowIndex, m_CurrentColumnIndex).RenderObject = ro

        Return ro

    End Function
    ''' <summary>
    ''' Writes at column col of the current row and leaves the current column unchanged.
    ''' </summary>
    Function CellText(ByVal col As Integer, ByVal Text As String) As C1.C1Preview.RenderObject

        Dim ro As New C1.C1Preview.RenderText(Text)
        MyBase.Cells(m_CurrentRowIndex, col).RenderObject = ro

        Return ro

    End Function
    Sub New(ByVal objOutputCanvas As S1RenderCanvas)
        m_objOutputCanvas = objOutputCanvas

        ' The row separator is a bare line feed (Chr(10)), so a carriage return before it stays
        ' part of the row text.
        m_RowSeparator = Chr(10)
        m_ColumnSeparator = "|"c
        m_CurrentColumnIndex = 0
        m_CurrentRowIndex = 0
        ' The header and text styles are new children of the document's root style, so they
        ' inherit from it until changed.
        m_HeaderStyle = m_objOutputCanvas.PrintDocument.Style.Children.Add
        m_TextStyle = m_objOutputCanvas.PrintDocument.Style.Children.Add
        ' SplitIfNeeded lets the table break vertically across pages when it does not fit.
        MyBase.SplitVertBehavior = C1.C1Preview.SplitBehaviorEnum.SplitIfNeeded
    End Sub
    Sub CellBackColor(ByVal Column As Integer, ByVal clr As System.Drawing.Color)

        MyBase.Cells(m_CurrentRowIndex, Column).CellStyle.BackColor = clr
    End Sub
    Sub CellSpan(ByVal Column As Integer, ByVal SpanCount As Integer)
        ' Spans SpanCount columns, starting at Column, in the current row.
        MyBase.Cells(m_CurrentRowIndex, Column).SpanCols = SpanCount
    End Sub
    Sub CellTextAlignHorz(ByVal Column As Integer, ByVal Alignment As C1.C1Preview.AlignHorzEnum)
        MyBase.Cells(m_CurrentRowIndex, Column).CellStyle.TextAlignHorz = Alignment
    End Sub
    Sub CellWordWrap(ByVal Column As Integer, ByVal WordWrap As Boolean)

        MyBase.Cells(m_CurrentRowIndex, Column).CellStyle.WordWrap = WordWrap
    End Sub
    Sub ColumnFormats(ByVal ParamArray args() As String)
        ' Joins with ColumnSeparator, which the string overload splits on. An empty part keeps its
        ' place, so ("", "a") leaves column 0 without a format.
        Dim strJoined As String = String.Join(m_ColumnSeparator, args)

        ColumnFormats(strJoined)

    End Sub
    Sub ColumnFormats(ByVal ColumnFormat As String)
        Dim bDoNotDisplay As Boolean = False
        Dim arrColumnWidths() As String = ColumnFormat.Split(m_ColumnSeparator)
        Dim iCol As Integer
        Dim c As Char
        Dim strWidth As String = ""

        ' splits into several parts column format, alignment or width of the column
        ' also the column heading formatting is included in this formatting string

        ' add a header rowgroup
        Me.Rows.Insert(0, 1)

        ' Each call inserts another row at 0 and shifts existing rows down. RowGroups(0, 1) is the
        ' one-row group at index 0, the new header row, and it takes HeaderStyle as both parent
        ' and ambient parent.
        RowGroups(0, 1).Style.Parent = Me.HeaderStyle
        RowGroups(0, 1).Style.AmbientParent = Me.HeaderStyle

        Dim CurStyle As C1.C1Preview.Style


        Dim strColFormat As String
        For iCol = 0 To arrColumnWidths.Length - 1
            strColFormat = arrColumnWidths(iCol)
            ' The codes are written to the column's style, not to single cells.
            CurStyle = Me.Cols(iCol).Style
            strWidth = ""
            ' Every column starts top-aligned, and + or _ below can change that.
            CurStyle.TextAlignVert = C1.C1Preview.AlignVertEnum.Top
            Dim iIndex As Integer
            For iIndex = 0 To strColFormat.Length - 1
                c = strColFormat.Chars(iIndex)
                ' For example, "<30" sets left alignment and collects "30", while "^~" centers and
                ' turns off wrapping with no width. Any character that is not a code, digits and
                ' "%" included, is appended to the width text.
                Select Case c
                    Case "<"c
                        CurStyle.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
                    Case "^"c
                        CurStyle.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
                    Case ">"c
                        CurStyle.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right
                    Case "="c
                        CurStyle.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Justify
                    Case "+"c
                        CurStyle.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
                    Case "_"c
                        CurStyle.TextAlignVert = C1.C1Preview.AlignVertEnum.Bottom
                    ' ':' both centers and rotates the text 90 degrees. If '<', '^', '>' or '='
                    ' comes later in the same part, that later alignment wins while the angle
                    ' stays.
                    Case ":"c ' swap orientation
                        CurStyle.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Center
                        CurStyle.TextAngle = 90
                    Case "~"c 'wordwrap = false
                        CurStyle.WordWrap = False

                    Case "!"c ' Do not draw the data
                        bDoNotDisplay = True

                    Case Else
                        strWidth = strWidth & c
                End Select
            Next
            ' Widths are always percentages: "30" becomes "30%", and "12.5%" is kept as it is. A
            ' part with no width leaves the column's width as it is.
            If strWidth <> "" Then
                If Not strWidth.EndsWith("%") Then
                    strWidth = strWidth & "%"
                End If
                Cols(iCol).Width = strWidth
            End If

        Next
    End Sub
    ''' <summary>
    ''' Joins the parts with ColumnSeparator and splits again in the string overload, so ("A",
    ''' "B|C") gives three headings.
    ''' </summary>
    Public Sub ColumnHeadings(ByVal ParamArray args() As String)

        Dim strJoined As String = String.Join(m_ColumnSeparator, args)

        ColumnHeadings(strJoined)
    End Sub
    Public Sub ColumnHeadings(ByVal ColumnColumnHeadings As String)

        Dim bVertical As Boolean = False

        Dim arrColumnHeadings() As String
        Dim i As Integer
        Dim strCurColumnHeading As String = ""


        Dim r As C1.C1Preview.RenderText

        ' Auto row sizing lets rows, the header included, grow to fit their content, such as
        ' rotated headings.
        MyBase.RowSizingMode = C1.C1Preview.TableSizingModeEnum.Auto

        arrColumnHeadings = ColumnColumnHeadings.Split(m_ColumnSeparator)
        For i = 0 To (arrColumnHeadings.Length - 1)
            strCurColumnHeading = arrColumnHeadings(i)
            bVertical = False

            ' A leading "^" marks a vertical heading: "^Total" prints "Total" rotated 90 degrees,
            ' and a "^" elsewhere in the text is kept. This differs from ColumnFormats, where "^"
            ' means center.
            If strCurColumnHeading.StartsWith("^") Then
                strCurColumnHeading = Mid(strCurColumnHeading, 2)
                bVertical = True
            End If


            r = New RenderText(strCurColumnHeading, Me.HeaderStyle)
            ' Headings default to bottom alignment, so headings of different heights line up at
            ' the bottom of the row.
            Me.Cells(0, i).Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Bottom
            If bVertical Then
                r.Style.TextAngle = 90
                Me.Cells(0, i).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
                Me.Cells(0, i).Style.TextAlignVert = C1.C1Preview.AlignVertEnum.Center
            Else
                ' A left- or right-aligned heading gets 2pt of padding on that side to keep the
                ' text off that edge. The alignment is read from the cell's own style.
                If Me.Cells(0, i).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left Then
                    r.Style.Padding.Left = "2pt"
                ElseIf Me.Cells(0, i).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right Then
                    r.Style.Padding.Right = "2pt"

                End If
            End If
            ' Headings always go into row 0, whether or not ColumnFormats has inserted a header
            ' row.
            MyBase.Cells(0, i).RenderObject = r

        Next

        ' Data written through CellText or AppendCellText then starts in row 1.
        m_CurrentRowIndex = 1

    End Sub
    Sub FillCells(ByVal ParamArray args() As String)

        ' ParamArray parts are joined into one row, but a part containing the row separator still
        ' starts a new row.
        Dim strJoined As String = String.Join(m_ColumnSeparator, args)

        FillCells(strJoined)
    End Sub
    ' special functions
    ' fill cells from first cell with columns separated by separator and rows separated by RowSeparator
    Sub FillCells(ByVal Data As String)
        ' Writing starts at Rows.Count, below every existing row, in column 0. One row is written
        ' per RowSeparator-delimited part.
        Dim rowTexts() As String = Data.Split(m_RowSeparator)
        Dim rowCells() As String
        Dim lngRowIndex As Integer
        Dim lngColumnIndex As Integer
        ' find starting row
        Dim lngStartRow As Integer = MyBase.Rows.Count
        Dim r As C1.C1Preview.RenderText

        ' For example, with 1 existing row, "a|b" & Chr(10) & "c" writes a and b into row 1 and c
        ' into row 2.
        For lngRowIndex = lngStartRow To lngStartRow + rowTexts.Length - 1
            rowCells = rowTexts(lngRowIndex - lngStartRow).Split(m_ColumnSeparator)
            For lngColumnIndex = 0 To rowCells.Length - 1
                r = New RenderText(rowCells(lngColumnIndex), Me.TextStyle)
                ' Applies the same 2pt side padding rule as the headings, based on the target
                ' cell's alignment.
                If Me.Cells(lngRowIndex, lngColumnIndex).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left Then
                    r.Style.Padding.Left = "2pt"
                ElseIf Me.Cells(lngRowIndex, lngColumnIndex).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right Then
                    r.Style.Padding.Right = "2pt"
                End If
                MyBase.Cells(lngRowIndex, lngColumnIndex).RenderObject = r
            Next
            ' After the inner loop the counter equals rowCells.Length, so the current column ends
            ' one past the last written cell. The current row is the last row written, so
            ' AppendCellText continues on that row.
            CurrentColumnIndex = lngColumnIndex
            CurrentRowIndex = lngRowIndex
        Next
    End Sub

    Function AppendCellText(ByVal ParamArray Texts() As String) As C1.C1Preview.RenderObject
        Dim strJoined As String = String.Join(m_ColumnSeparator, Texts)

        ' Joining and then re-splitting means ("a", "b|c") writes three cells.
        Dim rowCells() As String = strJoined.Split(m_ColumnSeparator)
        Dim lngColumnIndex As Integer
        Dim r As C1.C1Preview.RenderText = Nothing

        ' Writes from the current column rightward and advances it once per part. Split returns at
        ' least one part, so at least one cell is written and r is not Nothing at return.
        For lngColumnIndex = 0 To rowCells.Length - 1
            r = New RenderText(rowCells(lngColumnIndex), Me.TextStyle)
            ' The padding follows the alignment of the cell about to be written.
            If Me.Cells(CurrentRowIndex, CurrentColumnIndex).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left Then
                r.Style.Padding.Left = "2pt"
            ElseIf Me.Cells(CurrentRowIndex, CurrentColumnIndex).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right Then
                r.Style.Padding.Right = "2pt"
            End If
            MyBase.Cells(CurrentRowIndex, CurrentColumnIndex).RenderObject = r

            CurrentColumnIndex = CurrentColumnIndex + 1
        Next

        Return r
    End Function
    ''' <summary>
    ''' Places a caller-built render object and advances the column, the same as one step of
    ''' AppendCellText.
    ''' </summary>
    Sub AppendCellObject(ByVal ro As C1.C1Preview.RenderObject)
        MyBase.Cells(CurrentRowIndex, CurrentColumnIndex).RenderObject = ro
        CurrentColumnIndex = CurrentColumnIndex + 1
    End Sub
    ''' <summary>
    ''' Appends one row after the last, makes it current and resets the column to 0, ready for
    ''' AppendCellText or AppendCellObject. CanSplit lets this row break across pages.
    ''' </summary>
    Sub InsertRow()
        Dim lngRowIndex As Integer = Me.Rows.Count
        MyBase.Rows.Insert(lngRowIndex, 1)
        m_CurrentRowIndex = lngRowIndex
        MyBase.Rows(m_CurrentRowIndex).CanSplit = True
        m_CurrentColumnIndex = 0
    End Sub
    Sub MoveToNextCell()
        ' The index can reach Cols.Count, one past the last column, but goes no further.
        If m_CurrentColumnIndex < MyBase.Cols.Count Then
            m_CurrentColumnIndex = m_CurrentColumnIndex + 1
        End If
    End Sub

    '
    ' PROPERTIES
    '

    Public WriteOnly Property BorderColor() As System.Drawing.Color
        Set(ByVal Value As System.Drawing.Color)
            ' Applies a 1pt line of the given color to all borders of the table's own style. The
            ' property has no getter.
            MyBase.Style.Borders.All = New C1.C1Preview.LineDef("1pt", Value)
        End Set
    End Property
    Public Property ColumnSeparator() As Char

        Get
            Return m_ColumnSeparator
        End Get
        Set(ByVal Value As Char)

            m_ColumnSeparator = Value
        End Set
    End Property
    Public ReadOnly Property CurrentCell() As C1.C1Preview.TableCell

        Get
            ' Returns the cell at the current indices. After AppendCellText this is the next cell,
            ' not yet written.
            Return MyBase.Cells(m_CurrentRowIndex, m_CurrentColumnIndex)
        End Get
    End Property

    Public Property CurrentColumnIndex() As Integer

        Get
            Return m_CurrentColumnIndex
        End Get
        Set(ByVal Value As Integer)

            m_CurrentColumnIndex = Value
        End Set
    End Property

    Public ReadOnly Property CurrentRow() As C1.C1Preview.TableRow

        Get
            Return MyBase.Rows(m_CurrentRowIndex)
        End Get
    End Property
    ''' <summary>
    ''' This is the default property, so grid(2) returns the table's column 2.
    ''' </summary>
    Default Public ReadOnly Property Column(ByVal index As Integer) As C1.C1Preview.TableCol
        Get
            Return MyBase.Cols(index)
        End Get
    End Property
    Public Property CurrentRowIndex() As Integer

        Get
            Return m_CurrentRowIndex
        End Get
        Set(ByVal Value As Integer)
            m_CurrentRowIndex = Value

        End Set
    End Property
    ' Store current style for help in accessing object properties
    Public ReadOnly Property CurrentCellStyle() As C1.C1Preview.Style

        Get
            ' Reads the column index minus one, the cell last written by AppendCellText or
            ' AppendCellObject, which advance the column after writing. When the current column is
            ' 0, there is no such cell.
            Return MyBase.Cells(CurrentRowIndex, CurrentColumnIndex - 1).Style
        End Get

    End Property
    Public Property RowSeparator() As Char
        Get
            Return m_RowSeparator
        End Get

        Set(ByVal Value As Char)

            m_RowSeparator = Value
        End Set
    End Property
    Public ReadOnly Property CellCount() As Integer
        Get
            ' Returns the number of columns in the table, not the number of cells.
            Return MyBase.Cols.Count
        End Get
    End Property
    Public Property HeaderStyle() As C1.C1Preview.Style
        Get
            Return m_HeaderStyle
        End Get
        Set(ByVal Value As C1.C1Preview.Style)
            m_HeaderStyle = Value
        End Set
    End Property
    Public Property TextStyle() As C1.C1Preview.Style
        Get
            Return m_TextStyle
        End Get
        Set(ByVal Value As C1.C1Preview.Style)
            m_TextStyle = Value
        End Set
    End Property
End Class
