Imports C1.C1Preview

''' <summary>What the tests share: a form holding the preview control, documents to show, and a user at the dialogs.</summary>
Public Module Host

    Public Function ShowOnForm(ByVal control As Control) As Form
        Dim f As New Form With {.Size = New Size(900, 700)}
        control.Dock = DockStyle.Fill
        f.Controls.Add(control)
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    Public Function Inner(Of T As Control)(ByVal parent As Control) As T
        For Each c As Control In parent.Controls
            If TypeOf c Is T Then Return CType(c, T)
            Dim found As T = Inner(Of T)(c)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>Renders one paragraph a page, "Page 1" to "Page n", into the document.</summary>
    Public Function RenderPages(ByVal doc As S1PrintPreviewControl.S1PrintDocument, ByVal pages As Integer) As S1PrintPreviewControl.S1RenderCanvas
        Dim canvas As New S1PrintPreviewControl.S1RenderCanvas(doc)
        doc.Body.Children.Add(canvas)
        For p As Integer = 1 To pages
            canvas.Paragraph("Page " & p).BreakBefore = If(p > 1, BreakEnum.Page, BreakEnum.None)
        Next
        Return canvas
    End Function

    ''' <summary>Once the next dialog shows, hands it to the user; a dialog left open is cancelled. Stop the timer returned to stop waiting.</summary>
    Public Function WhenDialogShows(ByVal user As Action(Of Form)) As Timer
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick,
            Sub()
                Dim dialog As Form = Nothing
                For Each f As Form In Application.OpenForms
                    If f.Modal Then dialog = f
                Next
                If dialog Is Nothing Then Return
                t.Stop()
                user(dialog)
                If dialog.DialogResult = DialogResult.None Then dialog.DialogResult = DialogResult.Cancel
            End Sub
        t.Start()
        Return t
    End Function

    Public Function Find(Of T As Control)(ByVal dialog As Control, ByVal text As String) As T
        For Each c As Control In dialog.Controls
            If TypeOf c Is T AndAlso c.Text = text Then Return CType(c, T)
            For Each child As Control In c.Controls
                If TypeOf child Is T AndAlso child.Text = text Then Return CType(child, T)
            Next
        Next
        Return Nothing
    End Function

    Public Function All(Of T As Control)(ByVal parent As Control) As List(Of T)
        Dim found As New List(Of T)
        For Each c As Control In parent.Controls
            If TypeOf c Is T Then found.Add(CType(c, T))
            found.AddRange(All(Of T)(c))
        Next
        Return found
    End Function

    ''' <summary>Types the path and the file type into the save dialog, then presses Save.</summary>
    Public Sub SaveAs(ByVal dialog As Form, ByVal path As String, ByVal filterIndex As Integer)
        Dim combos As List(Of ComboBox) = All(Of ComboBox)(dialog).FindAll(Function(c) c.GetType() Is GetType(ComboBox))
        combos(0).SelectedIndex = filterIndex - 1
        combos(1).Text = path
        Find(Of Button)(dialog, "Save").PerformClick()
    End Sub

    ''' <summary>Chooses pages in the print dialog (all when from is 0), then presses OK.</summary>
    Public Sub PrintPages(ByVal dialog As Form, ByVal fromPage As Integer, ByVal toPage As Integer)
        If fromPage > 0 Then
            Dim range As GroupBox = Find(Of GroupBox)(dialog, "Print range")
            Find(Of RadioButton)(range, "Pa&ges").Checked = True
            Dim boxes As List(Of TextBox) = All(Of TextBox)(range)
            boxes(0).Text = CStr(fromPage)
            boxes(1).Text = CStr(toPage)
        End If
        Find(Of Button)(dialog, "OK").PerformClick()
    End Sub
End Module
