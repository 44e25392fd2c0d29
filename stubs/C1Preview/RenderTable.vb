' Stand-in for the third-party reporting library that part 002 is written on: no registry serves it.
' A table that grows when a cell, row or column past its end is reached.

Namespace C1Preview

    Public Class RenderTable
        Inherits RenderObject
        Private ReadOnly m_Rows As TableRowCollection
        Private ReadOnly m_Cols As New TableColCollection
        Public Property RowSizingMode As TableSizingModeEnum
        ''' <summary>
        ''' SplitVertBehavior is only stored here, and no code in this stub reads it; in the real
        ''' library it controls whether the table may break across pages.
        ''' </summary>
        Public Property SplitVertBehavior As SplitBehaviorEnum

        Public Sub New()
            m_Rows = New TableRowCollection(Me)
        End Sub

        Public Sub New(ByVal rows As Integer, ByVal cols As Integer)
            Me.New()
            If rows > 0 AndAlso cols > 0 Then Cells(rows - 1, cols - 1).ToString()
        End Sub

        Public ReadOnly Property Rows() As TableRowCollection
            Get
                Return m_Rows
            End Get
        End Property

        Public ReadOnly Property Cols() As TableColCollection
            Get
                Return m_Cols
            End Get
        End Property

        Public ReadOnly Property Cells(ByVal row As Integer, ByVal col As Integer) As TableCell
            Get
                m_Cols.Item(col).ToString()
                Return m_Rows.Item(row).Cell(col)
            End Get
        End Property

        Public ReadOnly Property RowGroups(ByVal first As Integer, ByVal count As Integer) As TableVectorGroup
            Get
                Dim group As New TableVectorGroup
                For i As Integer = first To first + count - 1
                    m_Rows.Item(i).Groups.Add(group)
                Next
                Return group
            End Get
        End Property

        ''' <summary>Column widths in twips for a table of the given width: fixed, percent of it, the rest shared.</summary>
        Friend Function ColumnWidths(ByVal width As Double, ByVal defUnit As UnitTypeEnum) As Double()
            Dim widths(m_Cols.Count - 1) As Double
            Dim autoCount As Integer = 0
            Dim used As Double = 0
            For j As Integer = 0 To m_Cols.Count - 1
                If m_Cols.Item(j).Width.IsAuto Then
                    autoCount += 1
                Else
                    widths(j) = m_Cols.Item(j).Width.ToTwips(width, 0, defUnit)
                    used += widths(j)
                End If
            Next
            For j As Integer = 0 To m_Cols.Count - 1
                If m_Cols.Item(j).Width.IsAuto Then widths(j) = Math.Max(0, width - used) / autoCount
            Next
            Return widths
        End Function

        ''' <summary>The width of a cell with its spans.</summary>
        Friend Shared Function SpanWidth(ByVal widths As Double(), ByVal col As Integer, ByVal span As Integer) As Double
            Dim w As Double = 0
            For j As Integer = col To Math.Min(widths.Length, col + Math.Max(span, 1)) - 1
                w += widths(j)
            Next
            Return w
        End Function

        ''' <summary>A row is as tall as its tallest cell.</summary>
        Friend Function RowHeight(ByVal row As Integer, ByVal widths As Double(), ByVal defUnit As UnitTypeEnum) As Double
            Dim height As Double = 0
            Dim r As TableRow = m_Rows.Item(row)
            For j As Integer = 0 To r.Count - 1
                Dim ro As RenderObject = r.Cell(j).RenderObject
                If ro IsNot Nothing Then height = Math.Max(height, ro.Measure(SpanWidth(widths, j, r.Cell(j).SpanCols), defUnit).Height)
            Next
            Return height
        End Function

        Friend Overrides Function Measure(ByVal availWidth As Double, ByVal defUnit As UnitTypeEnum) As SizeD
            Dim size As SizeD = MyBase.Measure(availWidth, defUnit)
            Dim widths As Double() = ColumnWidths(availWidth - size.Width, defUnit)
            For i As Integer = 0 To m_Rows.Count - 1
                size.Height += RowHeight(i, widths, defUnit)
            Next
            size.Width = availWidth
            Return size
        End Function
    End Class

    Public Class TableVectorGroup
        Public ReadOnly Property Style As New Style
    End Class

    Public Class TableCell
        Private m_RenderObject As RenderObject
        Private ReadOnly m_Style As New Style
        Friend ReadOnly Row As TableRow
        Public Property SpanCols As Integer = 1
        Public Property Tag As Object

        Friend Sub New(ByVal row As TableRow, ByVal col As TableCol)
            Me.Row = row
            m_Style.Up = Function() New Style() {row.Style, col.Style, row.Table.Style}
        End Sub

        Friend ReadOnly Property Table() As RenderTable
            Get
                Return Row.Table
            End Get
        End Property

        ''' <summary>The cell's style: its box (background, borders) and what its content inherits.</summary>
        Public ReadOnly Property Style() As Style
            Get
                Return m_Style
            End Get
        End Property

        ''' <summary>
        ''' CellStyle returns the same object as Style in this stub, so setting a value through
        ''' either one changes both. In the real library, the cell's own style and the style of its
        ''' content are two separate objects.
        ''' </summary>
        Public ReadOnly Property CellStyle() As Style
            Get
                Return m_Style
            End Get
        End Property

        Public Property RenderObject() As RenderObject
            Get
                Return m_RenderObject
            End Get
            Set(ByVal value As RenderObject)
                If value IsNot Nothing Then value.Container = Me
                m_RenderObject = value
            End Set
        End Property

        Public Property Text() As String
            Get
                Return If(TypeOf m_RenderObject Is RenderText, CType(m_RenderObject, RenderText).Text, "")
            End Get
            Set(ByVal value As String)
                RenderObject = New RenderText(value)
            End Set
        End Property
    End Class

    Public Class TableRow
        Private ReadOnly m_Cells As New List(Of TableCell)
        Friend ReadOnly Groups As New List(Of TableVectorGroup)
        Friend ReadOnly Table As RenderTable
        Friend ReadOnly Property Style As New Style
        ''' <summary>
        ''' CanSplit is only stored here, and this stub's layout never reads it; in the real library
        ''' it decides whether a row may break across a page end.
        ''' </summary>
        Public Property CanSplit As Boolean

        Friend Sub New(ByVal table As RenderTable)
            Me.Table = table
            Style.Up = Function() Groups.ConvertAll(Function(g) g.Style)
        End Sub

        Friend ReadOnly Property Count() As Integer
            Get
                Return m_Cells.Count
            End Get
        End Property

        Friend Function Cell(ByVal col As Integer) As TableCell
            Do While m_Cells.Count <= col
                m_Cells.Add(New TableCell(Me, Table.Cols.Item(m_Cells.Count)))
            Loop
            Return m_Cells(col)
        End Function
    End Class

    Public Class TableCol
        Public ReadOnly Property Style As New Style
        Public Property Width As Unit
        Public Property SizingMode As TableSizingModeEnum
    End Class

    Public Class TableRowCollection
        Private ReadOnly m_Table As RenderTable
        Private ReadOnly m_Rows As New List(Of TableRow)

        Friend Sub New(ByVal table As RenderTable)
            m_Table = table
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return m_Rows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As TableRow
            Get
                Do While m_Rows.Count <= index
                    m_Rows.Add(New TableRow(m_Table))
                Loop
                Return m_Rows(index)
            End Get
        End Property

        ''' <summary>Inserts empty rows at the index; the rows below move down.</summary>
        Public Sub Insert(ByVal index As Integer, ByVal count As Integer)
            If index > m_Rows.Count Then Item(index - 1).ToString()
            For i As Integer = 1 To count
                m_Rows.Insert(index, New TableRow(m_Table))
            Next
        End Sub
    End Class

    Public Class TableColCollection
        Private ReadOnly m_Cols As New List(Of TableCol)

        Public ReadOnly Property Count() As Integer
            Get
                Return m_Cols.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As TableCol
            Get
                Do While m_Cols.Count <= index
                    m_Cols.Add(New TableCol)
                Loop
                Return m_Cols(index)
            End Get
        End Property
    End Class

End Namespace
