Imports C1.C1Report

Public Class S1PrintPreviewControl

#Region "Declarations"
    '  Name of this control
    Private Const COMPONENT_NAME As String = "S1PrintPreviewControl"

    Private WithEvents m_htmlExporter As C1.C1Preview.Export.HtmlExporter
    Private WithEvents m_pdfExporter As C1.C1Preview.Export.PdfExporter


    ''' <summary>
    ''' This document is disposed in Dispose after the base class dispose, whether or not disposing
    ''' is True.
    ''' </summary>
    Private WithEvents m_PrintDocument As S1PrintDocument
    Private WithEvents m_rtfExporter As C1.C1Preview.Export.RtfExporter

    Private m_ExportFilename As String

    '  Store render obj currently under mouse
    Private m_roUnderMouse As C1.C1Preview.RenderObject = Nothing
    Private m_hilitePen As Pen = Nothing

#End Region

#Region " Component Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Initialise()

    End Sub

#End Region

#Region "Print Document"

    ''' <summary>
    ''' An event raised to indicate busy state of the document.
    ''' </summary>
    ''' <param name="sender">Sender of the event.</param>
    ''' <param name="e">An EventArgs containing event data.</param>
    Public Event BusyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    Private Sub C1PrintDocument_BusyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_PrintDocument.BusyStateChanged

        ' The original sender is passed on, so listeners see the document rather than this
        ' control.
        RaiseEvent BusyStateChanged(sender, e)

    End Sub

#End Region

#Region "Long Operations"

    ''' <summary>
    ''' An event raised to indicate progress of long (time-consuming) operations.
    ''' </summary>
    ''' <param name="sender">Sender of the event.</param>
    ''' <param name="e">An EventArgs containing event data.</param>
    Public Event LongOperation(ByVal sender As Object, ByVal e As C1.C1Preview.LongOperationEventArgs)

    ''' <summary>
    ''' An event raised to indicate long HTML exporting operation.
    ''' </summary>
    ''' <param name="sender">Sender of the event.</param>
    ''' <param name="e">A LongOperationEventArgs containing event data.</param>
    <System.ComponentModel.Description("An event raised to indicate long HTML exporting operation.")> _
    Private Sub m_htmlExporter_LongOperation(ByVal sender As Object, ByVal e As C1.C1Preview.LongOperationEventArgs) Handles m_htmlExporter.LongOperation

        C1PrintPreviewControl.PreviewPane.Cursor = Cursors.WaitCursor

        RaiseEvent LongOperation(sender, e)
        ' DoEvents lets the control repaint and handle input between progress notifications of the
        ' export.
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' An event raised to indicate long PDF exporting operation.
    ''' </summary>
    ''' <param name="sender">Sender of the event.</param>
    ''' <param name="e">A LongOperationEventArgs containing event data.</param>
    <System.ComponentModel.Description("An event raised to indicate long PDF exporting operation.")> _
    Private Sub m_pdfExporter_LongOperation(ByVal sender As Object, ByVal e As C1.C1Preview.LongOperationEventArgs) Handles m_pdfExporter.LongOperation

        C1PrintPreviewControl.PreviewPane.Cursor = Cursors.WaitCursor

        RaiseEvent LongOperation(sender, e)
        ' Same as the HTML exporter: progress is forwarded and pending UI messages are processed.
        Application.DoEvents()

    End Sub

#Region "Long Operations"

    ''' <summary>
    ''' An event raised to indicate long RTF exporting operation.
    ''' </summary>
    ''' <param name="sender">Sender of the event.</param>
    ''' <param name="e">A LongOperationEventArgs containing event data.</param>
    <System.ComponentModel.Description("An event raised to indicate long RTF exporting operation.")> _
    Private Sub m_rtfExporter_LongOperation(ByVal sender As Object, ByVal e As C1.C1Preview.LongOperationEventArgs) Handles m_rtfExporter.LongOperation

        C1PrintPreviewControl.PreviewPane.Cursor = Cursors.WaitCursor

        RaiseEvent LongOperation(sender, e)
        ' Same as the HTML exporter: progress is forwarded and pending UI messages are processed.
        Application.DoEvents()
    End Sub

#End Region

#End Region

#Region "Print_Clicked and Save_Clicked"


    ''' <summary>
    ''' Toolbar Print button click handler.
    ''' </summary>
    ''' <param name="sender">The event sender.</param>
    ''' <param name="e">An EventArgs that contains the event data.</param>
    <System.ComponentModel.Description("Toolbar Print button click handler.")> _
    Public Sub Print_Clicked(ByVal sender As System.Object, ByVal e As EventArgs)
        Print("", True)
    End Sub

    ''' <summary>
    ''' Toolbar Save button click handler.
    ''' </summary>
    ''' <param name="sender">The event sender.</param>
    ''' <param name="e">An EventArgs that contains the event data.</param>
    <System.ComponentModel.Description("Toolbar Save button click handler.")> _
    Public Sub Save_Clicked(ByVal sender As System.Object, ByVal e As EventArgs)
        Save("")
    End Sub


#End Region

#Region "  Supported methods & Properties "

    ''' <summary>
    ''' Prints the dpocument in the preview.
    ''' </summary>
    ''' <param name="Name">File name, if printing to a file.</param>
    ''' <param name="ShowPrintSetupDialog">Specifies whether or not to display print setup dialog.</param>
    <System.ComponentModel.Description("Prints the dpocument in the preview.")> _
    Public Sub Print(ByVal Name As String, ByVal ShowPrintSetupDialog As Boolean)
        Try

            '' Defines dialogue box
            Dim printdialog As New System.Windows.Forms.PrintDialog
            ' PM prints m_PrintDocument, and the dialog's page bounds come from it too.
            Dim PM As New C1.C1Preview.C1PrintManager
            AddHandler PM.LongOperation, AddressOf pm_LongOperation
            Dim startPage As Integer = 0
            Dim endPage As Integer = 3

            printdialog.PrinterSettings.MinimumPage = C1.C1Preview.Export.ExportUtil.GetMinPageNumber(Me.m_PrintDocument)
            printdialog.PrinterSettings.MaximumPage = C1.C1Preview.Export.ExportUtil.GetMaxPageNumber(Me.m_PrintDocument)

            ' A FromPage of 0 means no start was set, so it defaults to the minimum page. Any
            ' other value is raised to at least the minimum. For example, with Min 1 and FromPage
            ' 0, FromPage becomes 1.
            If printdialog.PrinterSettings.FromPage = 0 Then
                printdialog.PrinterSettings.FromPage = printdialog.PrinterSettings.MinimumPage
            Else
                printdialog.PrinterSettings.FromPage = Math.Max(printdialog.PrinterSettings.FromPage, printdialog.PrinterSettings.MinimumPage)
            End If
            ' A ToPage of 0 means no end was set, so it defaults to the maximum page. Any other
            ' value is clamped down to the maximum. For example, with Max 10 and ToPage 15, ToPage
            ' becomes 10.
            If printdialog.PrinterSettings.ToPage = 0 Then
                printdialog.PrinterSettings.ToPage = printdialog.PrinterSettings.MaximumPage
            Else
                printdialog.PrinterSettings.ToPage = Math.Min(printdialog.PrinterSettings.ToPage, printdialog.PrinterSettings.MaximumPage)
            End If

            printdialog.AllowPrintToFile = True
            printdialog.AllowSelection = True
            printdialog.AllowSomePages = True

            ' For restricted documents the page-range and selection choices are switched off, so
            ' the user cannot ask for other pages.
            If Me.m_PrintDocument.Restricted Then
                endPage = 3 '' At least some pages are printable in this restricted document.
                printdialog.AllowSomePages = False
                printdialog.AllowSelection = False
            End If

            ' A pointer size of 8 means a 64-bit process. There the classic print dialog can fail
            ' to appear, so the extended dialog is requested.
            If System.IntPtr.Size = 8 Then
                printdialog.UseEXDialog = True
            End If

            '' An OK result will suggest that the print to be carried out.
            If printdialog.ShowDialog() = DialogResult.OK Then
                startPage = printdialog.PrinterSettings.FromPage
                endPage = printdialog.PrinterSettings.ToPage
                PM.Document = Me.m_PrintDocument
                If (Me.m_PrintDocument.Restricted) Then
                    ' The page cap for restricted documents is applied again after the dialog
                    ' closes, overriding whatever range the dialog returned. A restricted document
                    ' therefore never prints past page 3, even if the dialog's To field says
                    ' otherwise.
                    endPage = 3 '' At least some pages are printable in this restricted document.
                End If
                PM.Range = New C1.C1Preview.OutputRange(startPage, endPage)
                ' AutoRotate is off, so pages keep their own orientation regardless of the printer
                ' paper.
                PM.PrintOptions.AutoRotate = False
                ' The dialog's settings, including the chosen printer and page settings, are
                ' passed straight to printing.
                C1.C1Preview.Forms.ProgressForm.DoPrint(PM, printdialog.PrinterSettings, printdialog.PrinterSettings.DefaultPageSettings)
            End If
        Catch ex As Exception
            ShowError(ex, "Print")
        End Try
    End Sub

    ''' <summary>
    ''' Save the document in the preview to a foprmat selected by the user.
    ''' </summary>
    ''' <param name="Name">File name.</param>
    <System.ComponentModel.Description("Save the document in the preview to a foprmat selected by the user.")> _
    Public Sub Save(ByVal Name As String)

        Dim s_ErrorSource As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "Save", "")

            Dim dlg As New SaveFileDialog

            ' Item 0 of the File strip was hidden in Initialise. Save makes it visible again.
            C1PrintPreviewControl.ToolBars.File.ToolStrip.Items(0).Visible = True

            With dlg
                ' Combining with an empty string leaves the Personal folder path unchanged.
                .InitialDirectory = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal), "")
                .FileName = m_ExportFilename
                .Title = "Please select a file to which the output is to be exported/saved"
                .Filter = "PDF Files (*.pdf)|*.pdf|RTF Files (*.rtf)|*.rtf"
            End With

            If dlg.ShowDialog() = DialogResult.OK Then
                C1PrintPreviewControl.PreviewPane.Cursor = Cursors.WaitCursor

                ' FilterIndex is 1-based and follows the order of entries in Filter. Reordering
                ' the Filter string requires reordering these cases to match.
                Select Case dlg.FilterIndex
                    Case 1 ' PDF
                        '   Initiate export.
                        m_pdfExporter = C1.C1Preview.Export.ExportProviders.PdfExportProvider.NewExporter
                        With m_pdfExporter
                            .Document = C1PrintPreviewControl.Document
                            .ShowOptions = True
                            .UseCompression = False
                            .Preview = False
                            .EmbedTrueTypeFonts = True
                            .ViewerPreferences.PageMode = C1.C1Preview.Export.PageModeEnum.UseOutlines
                            ' A restricted PDF gets copy, edit and print permissions turned off
                            ' and an owner password set. No user password is set, so the file
                            ' still opens without one.
                            If .Document.Restricted Then
                                .Security.AllowCopyContent = False
                                .Security.AllowEditContent = False
                                .Security.AllowPrint = False
                                .Security.OwnerPassword = Decrypt("çÚáõåãôàõçÝÞë")
                            Else
                                .Security.AllowCopyContent = True
                                .Security.AllowEditContent = True
                                .Security.AllowPrint = True
                            End If
                        End With
                        C1.C1Preview.Forms.ProgressForm.DoExport(m_pdfExporter, dlg.FileName)
                    Case 2 ' RTF
                        m_rtfExporter = C1.C1Preview.Export.ExportProviders.RtfExportProvider.NewExporter
                        With m_rtfExporter
                            .Document = C1PrintPreviewControl.Document
                            .ShowOptions = True
                            .Paginated = True
                            .UseDrawingCanvas = True
                            .Preview = False
                            .FixedPositioning = True
                        End With
                        C1.C1Preview.Forms.ProgressForm.DoExport(m_rtfExporter, dlg.FileName)
                End Select

                ' The LongOperation handlers set the wait cursor. It is restored here on success
                ' and in the Catch block on failure.
                C1PrintPreviewControl.PreviewPane.Cursor = Cursors.Default

            End If

        Catch ex As Exception
            C1PrintPreviewControl.PreviewPane.Cursor = Cursors.Default
            ShowError(ex, s_ErrorSource)
        End Try

    End Sub

    ''' <summary>
    ''' Hides Page tabs in the preview.
    ''' </summary>
    Public Sub HideOPagesTab()
        ' RemoveAt shifts the remaining controls down by one. If this runs first, index 1 in
        ' HideOutlineTab refers to a different control than it would otherwise.
        C1PrintPreviewControl.PreviewNavigationPanel.Controls.RemoveAt(0)
    End Sub

    ''' <summary>
    ''' Hides the outline tab in the preview.
    ''' </summary>
    Public Sub HideOutlineTab()
        ' Index 1 assumes the original order of the navigation panel's controls. See
        ' HideOPagesTab.
        C1PrintPreviewControl.PreviewNavigationPanel.Controls.RemoveAt(1)
    End Sub


    ''' <summary>
    ''' Initialise the printer.
    ''' </summary>
    <System.ComponentModel.Description("Initialise the printer.")> _
    Public Sub Initialise()
        Dim s_ErrorSource As String = ""
        Try
            g_objTrace.SetContext(COMPONENT_NAME, "Initialise", "")

            ' This graphics object is created from the preview control. It uses Document units,
            ' which are 1/300 inch.
            g_Graphics = Me.C1PrintPreviewControl.CreateGraphics()
            g_Graphics.PageUnit = GraphicsUnit.Document

            ' Creates the Print Document
            m_PrintDocument = New S1PrintDocument

            ' Initialise Printer
            With C1PrintPreviewControl
                .NavigationPanelVisible = True

                ' m_PrintDocument is created just above, so the control shows it from construction
                ' onward.
                .Document = m_PrintDocument

                .PreviewPane.ZoomMode = C1.Win.C1Preview.ZoomModeEnum.PageWidth
                .PreviewPane.MouseMode = C1.Win.C1Preview.MouseModeEnum.SelectText
                .PreviewPane.ShowPrintableArea = True
                .AvailablePreviewActions = 1937243914

            End With

            ' settings
            With m_PrintDocument
                Dim pls As C1.C1Preview.C1PageSettings = .PageLayouts.Default.PageSettings
                pls.Color = True
                pls.Landscape = False
                pls.PaperKind = Printing.PaperKind.A4

                ' All four margins are 2 mm. On A4 (210 mm wide), that leaves 206 mm of width.
                pls.BottomMargin = New C1.C1Preview.Unit(2, C1.C1Preview.UnitTypeEnum.Millimeter)
                pls.LeftMargin = New C1.C1Preview.Unit(2, C1.C1Preview.UnitTypeEnum.Millimeter)
                pls.RightMargin = New C1.C1Preview.Unit(2, C1.C1Preview.UnitTypeEnum.Millimeter)
                pls.TopMargin = New C1.C1Preview.Unit(2, C1.C1Preview.UnitTypeEnum.Millimeter)
                .AllowNonReflowableDocs = True
                .PageLayouts.PrintFooterOnFirstPage = True
                .PageLayouts.PrintHeaderOnFirstPage = True
                ' The resolved and default units are both inches, so layout values without an
                ' explicit unit are read as inches.
                .ResolvedUnit = C1.C1Preview.UnitTypeEnum.Inch
                .DefaultUnit = C1.C1Preview.UnitTypeEnum.Inch

            End With

            ' Control itself
            With C1PrintPreviewControl
                .ToolBars.File.Open.Visible = True
                .ToolBars.File.Reflow.Visible = False
                .ToolBars.File.PageSetup.Visible = False
                .ToolBars.File.Save.Visible = False

                ' Hide Quick Open button
                .ToolBars.File.ToolStrip.Items(0).Visible = False

                .ToolBars.Zoom.ToolStrip.Visible = False

                .ToolBars.Text.Visible = True

                .NavigationPanelVisible = True

                .PreviewOutlineView.Dock = DockStyle.Fill
                .PreviewOutlineView.ExpandTree = True
                .PreviewOutlineView.Indent = 10
                .PreviewOutlineView.Location = New System.Drawing.Point(0, 0)
                .PreviewOutlineView.Name = "OutlineView"
                .PreviewOutlineView.Size = New System.Drawing.Size(165, 471)
                .PreviewOutlineView.TabIndex = 0
                .StatusBarVisible = True

                .PreviewPane.StatusText = ""
                .PreviewStatusBar.Visible = True

                Dim outlineView As C1.Win.C1Preview.C1PreviewOutlineView = FindControl(Me.C1PrintPreviewControl, GetType(C1.Win.C1Preview.C1PreviewOutlineView))

                ' When no outline view is found, selecting outline entries marks nothing on the
                ' page.
                If outlineView IsNot Nothing Then
                    AddHandler outlineView.AfterSelect, AddressOf HandleOutlineAfterSelect
                End If
                AddHandler .PreviewPane.Paint, AddressOf C1PrintPreviewControl_PreviewPane_Paint
            End With

        Catch ex As Exception
            ShowError(ex, s_ErrorSource)
        End Try
    End Sub

    ''' <summary>
    ''' Outline view item selection handler.
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="e">The EventArgs.</param>
    Private Sub HandleOutlineAfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs)

        ' Tag must hold an OutlineNode or Nothing. Any other type makes CType throw here, and the
        ' same applies to Location below.
        Dim selected As C1.C1Preview.OutlineNode = CType(e.Node.Tag, C1.C1Preview.OutlineNode)
        If selected IsNot Nothing Then
            Dim ro As C1.C1Preview.RenderObject = CType(selected.Location, C1.C1Preview.RenderObject)
            If ro IsNot Nothing Then
                HighlightRenderObject(ro)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Invalidate and set an "ro under mouse".
    ''' </summary>
    ''' <param name="ro">A render object.</param>
    Private Sub HighlightRenderObject(ByVal ro As C1.C1Preview.RenderObject)

        ' The paint handler reads this field. Invalidate forces a repaint so the marker moves to
        ' the newly selected object.
        m_roUnderMouse = ro

        Me.C1PrintPreviewControl.PreviewPane.Invalidate()

    End Sub

    ''' <summary>
    ''' Finds an inner control of the given type.
    ''' </summary>
    ''' <param name="parent">A control to start seaching from.</param>
    ''' <param name="type">Type of contral to find.</param>
    ''' <returns>A control of the given type or null.</returns>
    Private Function FindControl(ByVal parent As Control, ByVal type As Type) As Control

        ' The search is depth-first in Controls order and returns the first control of the type or
        ' a derived type. It returns Nothing when no control matches.
        For Each c As Control In parent.Controls
            If type.IsAssignableFrom(c.GetType()) Then
                Return c
            Else
                Dim found As Control = FindControl(c, type)
                If found IsNot Nothing Then
                    Return found
                End If
            End If
        Next
        Return Nothing 'Not found
    End Function

#End Region

#Region " Private/shared methods & properties "

    <System.ComponentModel.Description("An event raised to indicate long printing operation.")> _
    Private Sub pm_LongOperation(ByVal sender As Object, ByVal e As C1.C1Preview.LongOperationEventArgs)
        ' Printing progress is forwarded through the same LongOperation event as exports, with UI
        ' messages processed after each notification.
        RaiseEvent LongOperation(sender, e)
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Flushes the contents of the current line and generates the document.
    ''' </summary>
    ''' <remarks>
    ''' documents might be large, the document generated in the method can span to mulitple 
    ''' pages depending on the contents. 
    ''' </remarks>
    <System.ComponentModel.Description("Flushes the contents of the current line and generates the document.")> _
    Public Sub ShowDocument()

        ' Finally assign the document
        Me.C1PrintPreviewControl.Document = Document

        ' Each call attaches one more handler to each button. No handlers are removed here.
        AddHandler Me.C1PrintPreviewControl.ToolBars.File.Print.Click, AddressOf Print_Clicked
        AddHandler Me.C1PrintPreviewControl.ToolBars.File.Save.Click, AddressOf Save_Clicked
        Me.C1PrintPreviewControl.ToolBars.File.Print.Tag = Nothing ' No need to store old 
        Me.C1PrintPreviewControl.ToolBars.File.Save.Tag = Nothing ' handlers

    End Sub


#End Region


#Region "Public Properties"

    Public Property ZoomMode() As C1.Win.C1Preview.ZoomModeEnum
        Get
            Return Me.C1PrintPreviewControl.PreviewPane.ZoomMode
        End Get
        Set(ByVal Value As C1.Win.C1Preview.ZoomModeEnum)
            Me.C1PrintPreviewControl.PreviewPane.ZoomMode = Value
        End Set
    End Property

    ReadOnly Property Images() As ImageList.ImageCollection
        Get
            Return imgPrinter.Images
        End Get
    End Property

    Property NavigationPanel() As Boolean
        Get
            Return Me.C1PrintPreviewControl.NavigationPanelVisible
        End Get
        Set(ByVal Value As Boolean)
            Me.C1PrintPreviewControl.NavigationPanelVisible = Value
        End Set
    End Property

    ''' <summary>
    ''' Export file name
    ''' </summary>
    ''' <remarks>
    ''' The property sets the default file name offered when the document is exported.
    ''' </remarks>
    Property ExportFileName() As String
        Get
            Return m_ExportFilename
        End Get
        Set(ByVal Value As String)
            m_ExportFilename = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets the PrintPreviewDocument used by Print Preview.
    ''' </summary>
    ''' <value>The PrintPreviewDocument displayed in the print preview dialog box.</value>
    <System.ComponentModel.Description("Returns PrintDocument object.")> _
    Public Property Document() As S1PrintDocument
        Get
            Return m_PrintDocument
        End Get
        Set(ByVal Value As S1PrintDocument)
            m_PrintDocument = Value
            Me.C1PrintPreviewControl.Document = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether navigation panel (C1.Win.C1Preview.C1PrintPreviewControl.NavigationPanel)
    ''' is visible or not.
    ''' </summary>
    ''' <seealso cref="C1.Win.C1Preview.C1PrintPreviewControl.NavigationPanelVisible"></seealso>
    <System.ComponentModel.Browsable(False), _
       System.ComponentModel.DefaultValue(True), _
        System.ComponentModel.Description("Show or hide the navigation panel ")> _
    Public Property ShowNavigationPanel() As Boolean
        Get
            Return Me.C1PrintPreviewControl.NavigationPanelVisible
        End Get
        Set(ByVal value As Boolean)
            Me.C1PrintPreviewControl.NavigationPanelVisible = value
        End Set
    End Property


    ''' <summary>
    ''' This property is write-only. The current visibility can only be read through ToolBars.
    ''' </summary>
    Public WriteOnly Property ShowSave() As Boolean
        Set(ByVal Value As Boolean)
            ' Pretty much pre-defiend option, here; but no option is provided for prohibiting.
            ' Developer may suppress by other means.
            Me.C1PrintPreviewControl.ToolBars.File.Save.Visible = Value

        End Set
    End Property


    <System.ComponentModel.Description("Returns or set if Top ToolStrip Panel is visble.")> _
    Property ShowToolBars() As Boolean
        Get
            Return Me.C1PrintPreviewControl.TopToolStripPanelVisible
        End Get
        Set(ByVal Value As Boolean)
            Me.C1PrintPreviewControl.TopToolStripPanelVisible = Value
        End Set
    End Property

    <System.ComponentModel.Description("Returns true if Top ToolStrip Panel is visble.")> _
    ReadOnly Property ToolBars() As C1.Win.C1Preview.C1PrintPreviewControl.PreviewToolBars
        Get
            Return Me.C1PrintPreviewControl.ToolBars
        End Get
    End Property


#End Region


#Region "  Painting "

    Private Sub C1PrintPreviewControl_PreviewPane_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)


        If Not m_roUnderMouse Is Nothing Then



            ' Only the first fragment is used. An object that spans pages is marked on the page of
            ' its first fragment, and it must already be rendered so that a fragment exists.
            Dim roRfUnderMouse As C1.C1Preview.RenderFragment = m_roUnderMouse.Fragments(0)
            Dim roRfLineNumber As C1.C1Preview.RenderFragment = m_PrintDocument.roLineNumber.Fragments(0)

            If Not m_roUnderMouse Is Nothing Then

                With C1PrintPreviewControl.PreviewPane
                    Dim rectInDocumentRoPosition As C1.C1Preview.RectangleD = roRfUnderMouse.BoundsOnPage
                    Dim rectInDocumentLineNoPosition As C1.C1Preview.RectangleD = roRfLineNumber.BoundsOnPage
                    ' Fragment bounds are in the document's resolved unit. They are converted to
                    ' pixels at the pane's DPI before being mapped to client coordinates.
                    Dim realRectangleOfRoMapedToRfParentDocument As C1.C1Preview.RectangleD = m_roUnderMouse.Document.FromRU(rectInDocumentRoPosition, C1.C1Preview.UnitTypeEnum.Pixel, .DpiX, .DpiY)
                    Dim realRectangleOfRoForLineNumberRfParentDocument As C1.C1Preview.RectangleD = roRfLineNumber.Document.FromRU(rectInDocumentLineNoPosition, C1.C1Preview.UnitTypeEnum.Pixel, .DpiX, .DpiY)

                    '' Bug 1112 >>>
                    Dim rangeSelected As RectangleF = .DocumentToClient( _
                                          roRfUnderMouse.PageIndex, realRectangleOfRoMapedToRfParentDocument.ToRectangleF)
                    ' The line-number rectangle is mapped using the page index of the highlighted
                    ' object, not its own page. Its X position is therefore taken as if it sat on
                    ' that same page.
                    Dim rangeSelectedLineNumber As RectangleF = .DocumentToClient( _
                                          roRfUnderMouse.PageIndex, realRectangleOfRoForLineNumberRfParentDocument.ToRectangleF)
                    '' Bug 1112 <<<

                    Dim greenBrush As New SolidBrush(Color.Green)
                    ' This draws a right-pointing triangle whose height equals the line-number
                    ' height h. It starts 10 px left of the line-number column, with its tip at
                    ' h/2 across and h/2 down. For example, with X=100, Y=200 and h=20, the points
                    ' are (90,200), (100,210) and (90,220).
                    e.Graphics.FillPolygon(greenBrush, New Point() {New Point(CInt(rangeSelectedLineNumber.X - 10), CInt(rangeSelected.Y)), _
                                                    New Point(CInt(rangeSelectedLineNumber.X - 10 + rangeSelectedLineNumber.Height / 2), CInt(rangeSelected.Y + rangeSelectedLineNumber.Height / 2)), _
                                                    New Point(CInt(rangeSelectedLineNumber.X - 10), CInt(rangeSelected.Y + rangeSelectedLineNumber.Height))}, Drawing2D.FillMode.Winding)
                    ' A new brush is created on every paint, so it is disposed here to avoid
                    ' leaking one GDI handle per repaint.
                    greenBrush.Dispose()

                End With

            End If

        End If

    End Sub

#End Region

End Class
