Imports C1.C1Preview
Imports Preview = S1PrintPreviewControl.S1PrintPreviewControl

''' <summary>
''' NUnit runs these tests on a single-threaded apartment thread, needed for the form, its modal
''' dialogs and the timer that answers them.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class PreviewControlTests

    Private m_Form As Form
    Private m_Preview As Preview
    ''' <summary>
    ''' This counts LongOperation events. The print and save tests expect one event per page put
    ''' out.
    ''' </summary>
    Private m_Progress As Integer

    <SetUp>
    Public Sub OpenForm()
        m_Preview = New Preview
        m_Form = ShowOnForm(m_Preview)
        m_Progress = 0
        ' The handler is added after ShowOnForm. Any event raised while the form first shows is
        ' therefore not counted.
        AddHandler m_Preview.LongOperation, Sub(sender, e) m_Progress += 1
    End Sub

    <TearDown>
    Public Sub CloseForm()
        m_Form.Close()
        m_Form.Dispose()
    End Sub

    Private ReadOnly Property Inner() As C1.Win.C1Preview.C1PrintPreviewControl
        Get
            ' Host.Inner searches the wrapper's controls depth first and returns the first
            ' C1PrintPreviewControl it finds.
            Return Host.Inner(Of C1.Win.C1Preview.C1PrintPreviewControl)(m_Preview)
        End Get
    End Property

    <Test>
    Public Sub ShowDocumentShowsTheHostsDocumentWithPrintAndSaveJoined()
        ' Before any document is assigned, the default layout is A4 with a 2 mm left margin.
        Dim settings As C1PageSettings = m_Preview.Document.PageLayouts.Default.PageSettings
        Assert.AreEqual(Drawing.Printing.PaperKind.A4, settings.PaperKind)
        Assert.AreEqual(2, settings.LeftMargin.ConvertUnit(UnitTypeEnum.Millimeter), 0.001)
        Dim doc As New S1PrintPreviewControl.S1PrintDocument
        Dim canvas As S1PrintPreviewControl.S1RenderCanvas = RenderPages(doc, 2)
        m_Preview.Document = doc
        m_Preview.ShowDocument()
        Assert.AreSame(doc, Inner.Document)
        ' The page break before the second paragraph splits the canvas into two fragments. The
        ' second fragment is on page index 1.
        Assert.AreEqual(1, canvas.Fragments(1).PageIndex)
        Dim titles As New List(Of String)
        ' A modal dialog runs its own message loop, so the timer still ticks while PerformClick
        ' waits. The handler only records the title. Host then cancels the dialog, which lets
        ' PerformClick return.
        WhenDialogShows(Sub(dialog) titles.Add(dialog.Text))
        m_Preview.ToolBars.File.Print.PerformClick()
        WhenDialogShows(Sub(dialog) titles.Add(dialog.Text))
        m_Preview.ToolBars.File.Save.PerformClick()
        CollectionAssert.AreEqual({"Print", "Please select a file to which the output is to be exported/saved"}, titles)
    End Sub

    <Test>
    Public Sub PrintSendsTheChosenPagesToThePrinter()
        RenderPages(m_Preview.Document, 4)
        m_Preview.ShowDocument()
        Dim offered As String = Nothing
        WhenDialogShows(Sub(dialog)
                            ' The two boxes in the print range group are expected to offer the
                            ' whole document, "1-4".
                            offered = String.Join("-", All(Of TextBox)(Find(Of GroupBox)(dialog, "Print range")).Select(Function(t) t.Text))
                            PrintPages(dialog, 2, 3)
                        End Sub)
        m_Preview.Print("", True)
        Assert.AreEqual("1-4", offered)
        ' Pages 2 to 3 were chosen, so two pages are printed and two LongOperation events are
        ' raised.
        Assert.AreEqual(2, m_Progress)
    End Sub

    <TestCase(False, 5), TestCase(True, 3)>
    Public Sub ARestrictedDocumentPrintsThreePagesAtMost(ByVal restricted As Boolean, ByVal printed As Integer)
        RenderPages(m_Preview.Document, 5)
        ' When restricted, a print of all five pages is expected to stop after three.
        m_Preview.Document.Restricted = restricted
        m_Preview.ShowDocument()
        WhenDialogShows(Sub(dialog) PrintPages(dialog, 0, 0))
        m_Preview.Print("", True)
        Assert.AreEqual(printed, m_Progress)
    End Sub

    Private Function Saved(ByVal filterIndex As Integer, ByVal extension As String) As String
        ' Any file from an earlier run is deleted first, so the text read back comes only from
        ' this save. File.Delete does not fail when the file is missing.
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "preview-test" & extension)
        IO.File.Delete(path)
        Dim offered As String = Nothing
        m_Preview.ExportFileName = "listing"
        WhenDialogShows(Sub(dialog)
                            ' The second ComboBox is the file name box. It should be pre-filled
                            ' with ExportFileName before SaveAs overwrites it.
                            offered = All(Of ComboBox)(dialog)(1).Text
                            SaveAs(dialog, path, filterIndex)
                        End Sub)
        m_Preview.Save("")
        Assert.AreEqual(m_Preview.ExportFileName, offered)
        Return IO.File.ReadAllText(path)
    End Function

    <Test>
    Public Sub SaveWritesThePdfFileChosen()
        RenderPages(m_Preview.Document, 2)
        m_Preview.ShowDocument()
        Dim text As String = Saved(1, ".pdf")
        StringAssert.StartsWith("PDF", text)
        StringAssert.Contains("Page 2", text)
        ' Two pages are saved, so two LongOperation events are raised.
        Assert.AreEqual(2, m_Progress)
    End Sub

    <TestCase(False, "AllowCopyContent: True", "AllowPrint: True", "OwnerPassword set: False")>
    <TestCase(True, "AllowCopyContent: False", "AllowPrint: False", "OwnerPassword set: True")>
    Public Sub ARestrictedPdfCannotBeCopiedEditedOrPrinted(ByVal restricted As Boolean, ByVal copy As String, ByVal print As String, ByVal password As String)
        RenderPages(m_Preview.Document, 1)
        m_Preview.Document.Restricted = restricted
        m_Preview.ShowDocument()
        Dim text As String = Saved(1, ".pdf")
        StringAssert.Contains(copy, text)
        ' Replacing "Copy" with "Edit" checks the edit permission, with the same True or False as
        ' the copy permission.
        StringAssert.Contains(copy.Replace("Copy", "Edit"), text)
        StringAssert.Contains(print, text)
        StringAssert.Contains(password, text)
    End Sub

    <Test>
    Public Sub AFailedSaveIsShown()
        RenderPages(m_Preview.Document, 1)
        m_Preview.ShowDocument()
        Dim shown As String = Nothing
        Dim errorShown As Timer = Nothing
        WhenDialogShows(Sub(dialog)
                            ' The second waiter is started inside the first one's callback, so it
                            ' is already polling when the error form opens after the save dialog
                            ' closes.
                            errorShown = WhenDialogShows(Sub(f) shown = f.Name & ": " & All(Of TextBox)(f)(0).Text)
                            ' A file cannot be created under /proc, so the save is expected to
                            ' fail.
                            SaveAs(dialog, "/proc/preview-test.pdf", 1)
                        End Sub)
        m_Preview.Save("")
        ' This stops the inner timer, which would otherwise keep polling after the test if no
        ' error form appeared.
        errorShown.Stop()
        StringAssert.StartsWith("frmError: ", shown)
        StringAssert.Contains("preview-test.pdf", shown)
    End Sub

    <Test>
    Public Sub TheSecondFilterSavesRtf()
        RenderPages(m_Preview.Document, 1)
        m_Preview.ShowDocument()
        StringAssert.StartsWith("RTF", Saved(2, ".rtf"))
    End Sub

    Private Function PaneHasGreen() As Boolean
        Dim pane As C1.Win.C1Preview.C1PreviewPane = Inner.PreviewPane
        Using bmp As New Bitmap(pane.ClientSize.Width, pane.ClientSize.Height), g As Graphics = Graphics.FromImage(bmp)
            ' OnPaint is protected, so it is called through reflection. The pane then draws into
            ' the bitmap as it would on screen.
            GetType(Control).GetMethod("OnPaint", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(pane, {New PaintEventArgs(g, pane.ClientRectangle)})
            ' Only every second column is scanned. A green mark at least two pixels wide is still
            ' found.
            For x As Integer = 0 To bmp.Width - 1 Step 2
                For y As Integer = 0 To bmp.Height - 1
                    If bmp.GetPixel(x, y).ToArgb() = Color.Green.ToArgb() Then Return True
                Next
            Next
        End Using
        Return False
    End Function

    <Test>
    Public Sub ChoosingAnOutlineEntryMarksItsLineWithAGreenTriangle()
        Dim doc As S1PrintPreviewControl.S1PrintDocument = m_Preview.Document
        Dim canvas As New S1PrintPreviewControl.S1RenderCanvas(doc)
        doc.Body.Children.Add(canvas)
        Dim listing As New S1PrintPreviewControl.S1RenderSourceCode(canvas, doc)
        For i As Integer = 1 To 3
            listing.RenderLineNumber(i)
            Dim line As RenderObject = listing.AppendText("line " & i)
            If i = 2 Then doc.Outlines.Add(New OutlineNode("line 2", line))
            listing.NewLine()
        Next
        listing.Generate()
        m_Preview.ShowDocument()
        Assert.IsFalse(PaneHasGreen())
        Dim view As C1.Win.C1Preview.C1PreviewOutlineView = Inner.PreviewOutlineView
        ' The tabs run Pages, Outline, Find, so index 1 is the Outline tab. DoEvents lets the
        ' switch finish before a node is selected.
        Inner.PreviewNavigationPanel.SelectedIndex = 1
        Application.DoEvents()
        view.SelectedNode = view.Nodes(0)
        Assert.IsTrue(PaneHasGreen())
    End Sub

    <TestCase("HideOPagesTab", "Outline|Find"), TestCase("HideOutlineTab", "Pages|Find")>
    Public Sub HidingATabTakesItOffTheNavigationPanel(ByVal hide As String, ByVal left As String)
        ' CallByName calls the method whose name is in the test case. The names are used exactly
        ' as spelled.
        CallByName(m_Preview, hide, CallType.Method)
        Dim tabs As New List(Of String)
        For Each page As TabPage In Inner.PreviewNavigationPanel.TabPages
            tabs.Add(page.Text)
        Next
        Assert.AreEqual(left, String.Join("|", tabs))
    End Sub

    <Test>
    Public Sub PreviewSettingsReachTheInnerPreview()
        m_Preview.ZoomMode = C1.Win.C1Preview.ZoomModeEnum.WholePage
        Assert.AreEqual(C1.Win.C1Preview.ZoomModeEnum.WholePage, Inner.PreviewPane.ZoomMode)
        m_Preview.NavigationPanel = False
        Assert.IsFalse(Inner.PreviewNavigationPanel.Visible)
        Assert.IsFalse(m_Preview.ShowNavigationPanel)
        ' The wrapper is expected to expose exactly two images.
        Assert.AreEqual(2, m_Preview.Images.Count)
        Assert.AreSame(Inner.ToolBars, m_Preview.ToolBars)
    End Sub

    <Test>
    Public Sub ShowSaveAndShowToolBarsShowAndHide()
        ' The Save button is hidden until ShowSave turns it on.
        Assert.IsFalse(m_Preview.ToolBars.File.Save.Available)
        m_Preview.ShowSave = True
        Assert.IsTrue(m_Preview.ToolBars.File.Save.Available)
        m_Preview.ShowToolBars = False
        Assert.IsFalse(m_Preview.ToolBars.File.ToolStrip.Visible)
        m_Preview.ShowToolBars = True
        Assert.IsTrue(m_Preview.ShowToolBars)
        Assert.IsTrue(m_Preview.ToolBars.File.ToolStrip.Visible)
    End Sub

    <Test>
    Public Sub BusyStateChangedIsRaisedWhileTheDocumentGenerates()
        Dim ready As New List(Of Boolean)
        ' The sender is the document itself. Ready is read at each raise, giving False when
        ' generation starts and True when it ends.
        AddHandler m_Preview.BusyStateChanged, Sub(sender, e) ready.Add(CType(sender, S1PrintPreviewControl.S1PrintDocument).Ready)
        RenderPages(m_Preview.Document, 1)
        m_Preview.Document.Generate()
        CollectionAssert.AreEqual({False, True}, ready)
    End Sub
End Class
