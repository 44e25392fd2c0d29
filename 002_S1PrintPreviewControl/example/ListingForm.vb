' A host for S1PrintPreviewControl: lists the text file named on the command line, with line
' numbers, indent levels and their connecting lines, and an outline entry for each line that opens
' a deeper indent.
Imports S1PrintPreviewControl

Public Class ListingForm
    Inherits Form

    Private m_Preview As New S1PrintPreviewControl.S1PrintPreviewControl

    Public Sub New(ByVal fileName As String)
        Text = fileName
        Size = New Size(900, 700)
        m_Preview.Dock = DockStyle.Fill
        m_Preview.ExportFileName = IO.Path.GetFileNameWithoutExtension(fileName)
        Controls.Add(m_Preview)

        Dim doc As S1PrintDocument = m_Preview.Document
        Dim canvas As New S1RenderCanvas(doc)
        doc.Body.Children.Add(canvas)
        Dim listing As New S1RenderSourceCode(canvas, doc)
        listing.LineContinuationMarkerImage = m_Preview.Images(0)
        listing.OutlineMarkerImage = m_Preview.Images(1)
        listing.DrawConnectingLines = True
        listing.ConnectingLinesColor = Color.Gray

        Dim lines As String() = IO.File.ReadAllLines(fileName)
        For i As Integer = 0 To lines.Length - 1
            Dim level As Integer = IndentLevel(lines(i))
            ' After the last line the next level counts as 0, so an indented last line closes its
            ' connecting lines.
            Dim nextLevel As Integer = If(i + 1 < lines.Length, IndentLevel(lines(i + 1)), 0)
            ' A blank line followed by deeper lines still gets an Open connection, but it gets no
            ' outline marker and no outline entry.
            Dim opens As Boolean = nextLevel > level AndAlso lines(i).Trim() <> ""
            listing.CurrentIndentLevel = level
            ' Example: a line at level 1 is Open when the next line is at level 2, Close when it
            ' is at level 0, and None when it is also at level 1.
            listing.CurrentLineConnectionType = If(nextLevel > level, LineConnectionType.Open, If(nextLevel < level, LineConnectionType.Close, LineConnectionType.None))
            listing.RenderLineNumber(i + 1)
            If opens Then listing.RenderOutlineMarker()
            Dim line As C1.C1Preview.RenderObject = listing.AppendText(lines(i).Trim())
            If opens Then doc.Outlines.Add(New C1.C1Preview.OutlineNode(lines(i).Trim(), line))
            listing.NewLine()
        Next
        listing.Generate()
        m_Preview.ShowDocument()
    End Sub

    ' Four spaces or a tab make one level.
    Private Shared Function IndentLevel(ByVal line As String) As Integer
        Dim expanded As String = line.Replace(vbTab, "    ")
        ' Each tab becomes four spaces wherever it stands, and only whole groups of four leading
        ' spaces count. A tab and two spaces give 6 \ 4 = 1.
        Return (expanded.Length - expanded.TrimStart(" "c).Length) \ 4
    End Function

    <STAThread>
    Public Shared Sub Main(ByVal args As String())
        ' The file name must be the first argument; without one, args(0) throws before the form
        ' exists.
        Application.Run(New ListingForm(args(0)))
    End Sub
End Class
