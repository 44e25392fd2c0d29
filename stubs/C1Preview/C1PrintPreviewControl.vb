' Stand-in for the third-party reporting library that part 002 is written on: no registry serves it.
' The preview control: tool bars, a navigation panel (Pages, Outline, Find), the preview pane that
' paints the document's pages, and a status bar. Tool bar buttons do nothing of their own.
Imports System.ComponentModel
Imports C1.C1Preview

Namespace Win.C1Preview

    Public Enum ZoomModeEnum
        Custom
        ActualSize
        PageWidth
        WholePage
    End Enum

    Public Enum MouseModeEnum
        Pan
        [Select]
        SelectText
    End Enum

    ''' <summary>Paints the pages one below the other at the zoom, as white sheets.</summary>
    Public Class C1PreviewPane
        Inherits ScrollableControl
        Implements ISupportInitialize
        Private Const Gap As Integer = 10
        Private ReadOnly m_Owner As C1PrintPreviewControl
        Private ReadOnly m_StatusLabel As ToolStripStatusLabel
        Private m_ZoomMode As ZoomModeEnum = ZoomModeEnum.ActualSize
        Private m_Dpi As SizeF
        Public Property IntegrateExternalTools As Boolean
        ''' <summary>
        ''' This is stored only; the pane handles no mouse input in this stub. The library's pane
        ''' pans or selects according to this mode.
        ''' </summary>
        Public Property MouseMode As MouseModeEnum
        Public Property ShowPrintableArea As Boolean

        Friend Sub New(ByVal owner As C1PrintPreviewControl, ByVal statusLabel As ToolStripStatusLabel)
            m_Owner = owner
            m_StatusLabel = statusLabel
            AutoScroll = True
            BackColor = SystemColors.AppWorkspace
            DoubleBuffered = True
            ResizeRedraw = True
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            SuspendLayout()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            ResumeLayout()
        End Sub

        Public Property ZoomMode() As ZoomModeEnum
            Get
                Return m_ZoomMode
            End Get
            Set(ByVal value As ZoomModeEnum)
                m_ZoomMode = value
                Invalidate()
            End Set
        End Property

        Public Property StatusText() As String
            Get
                Return m_StatusLabel.Text
            End Get
            Set(ByVal value As String)
                m_StatusLabel.Text = value
            End Set
        End Property

        ''' <summary>The screen's resolution, read once: painting asks for it for every page.</summary>
        Private Function Dpi() As SizeF
            If m_Dpi.IsEmpty Then
                Using g As Graphics = CreateGraphics()
                    m_Dpi = New SizeF(g.DpiX, g.DpiY)
                End Using
            End If
            Return m_Dpi
        End Function

        Public ReadOnly Property DpiX() As Single
            Get
                Return Dpi().Width
            End Get
        End Property

        Public ReadOnly Property DpiY() As Single
            Get
                Return Dpi().Height
            End Get
        End Property

        Private Function Pages() As List(Of Page)
            Dim doc As C1PrintDocument = TryCast(m_Owner.Document, C1PrintDocument)
            Return If(doc Is Nothing, New List(Of Page), doc.Pages)
        End Function

        ''' <summary>A page's size in pixels at 100%.</summary>
        Private Function PixelSize(ByVal p As Page) As SizeF
            Return New SizeF(CSng(p.Width) * DpiX / 1440, CSng(p.Height) * DpiY / 1440)
        End Function

        Private Function Zoom() As Single
            Dim pages As List(Of Page) = Me.Pages()
            If pages.Count = 0 Then Return 1
            Dim size As SizeF = PixelSize(pages(0))
            Dim byWidth As Single = Math.Max(0.05F, (ClientSize.Width - 2 * Gap - SystemInformation.VerticalScrollBarWidth) / size.Width)
            Select Case m_ZoomMode
                Case ZoomModeEnum.PageWidth
                    Return byWidth
                Case ZoomModeEnum.WholePage
                    Return Math.Min(byWidth, Math.Max(0.05F, (ClientSize.Height - 2 * Gap) / size.Height))
            End Select
            ' Custom gives 100% here because the stub keeps no zoom factor. The library's pane has
            ' a settable zoom factor for custom zoom.
            Return 1
        End Function

        ''' <summary>Where a page's top left corner is in client coordinates.</summary>
        Private Function PageOrigin(ByVal index As Integer, ByVal zoom As Single) As PointF
            Dim pages As List(Of Page) = Me.Pages()
            Dim y As Single = Gap
            For i As Integer = 0 To index - 1
                y += PixelSize(pages(i)).Height * zoom + Gap
            Next
            Return New PointF(Gap + AutoScrollPosition.X, y + AutoScrollPosition.Y)
        End Function

        ''' <summary>Maps a rectangle on a page, in pixels at 100%, to client coordinates.</summary>
        Public Function DocumentToClient(ByVal pageIndex As Integer, ByVal rect As RectangleF) As RectangleF
            Dim z As Single = Zoom()
            Dim o As PointF = PageOrigin(pageIndex, z)
            Return New RectangleF(o.X + rect.X * z, o.Y + rect.Y * z, rect.Width * z, rect.Height * z)
        End Function

        ''' <summary>Scrolls so that a fragment's top is in view, unless it is already.</summary>
        Friend Sub ScrollIntoView(ByVal f As RenderFragment)
            Dim r As RectangleF = DocumentToClient(f.PageIndex, f.Document.FromRU(f.Bounds, UnitTypeEnum.Pixel, DpiX, DpiY).ToRectangleF())
            If r.Top >= 0 AndAlso r.Bottom <= ClientSize.Height Then Return
            AutoScrollPosition = New Point(-AutoScrollPosition.X, CInt(r.Top - AutoScrollPosition.Y - Gap))
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim pages As List(Of Page) = Me.Pages()
            Dim z As Single = Zoom()
            Dim total As New SizeF(0, Gap)
            For i As Integer = 0 To pages.Count - 1
                Dim size As SizeF = PixelSize(pages(i))
                Dim o As PointF = PageOrigin(i, z)
                Dim state As Drawing2D.GraphicsState = e.Graphics.Save()
                e.Graphics.TranslateTransform(o.X, o.Y)
                e.Graphics.ScaleTransform(z * e.Graphics.DpiX / 1440, z * e.Graphics.DpiY / 1440)
                CType(m_Owner.Document, C1PrintDocument).PaintPage(e.Graphics, i)
                If ShowPrintableArea Then
                    Dim ps As C1PageSettings = pages(i).Layout.PageSettings
                    Dim l As Single = CSng(ps.LeftMargin.ConvertUnit(UnitTypeEnum.Twips)), t As Single = CSng(ps.TopMargin.ConvertUnit(UnitTypeEnum.Twips))
                    Using pen As New Pen(Color.LightGray, 0) With {.DashStyle = Drawing2D.DashStyle.Dot}
                        e.Graphics.DrawRectangle(pen, l, t, CSng(pages(i).Width) - l - CSng(ps.RightMargin.ConvertUnit(UnitTypeEnum.Twips)), CSng(pages(i).Height) - t - CSng(ps.BottomMargin.ConvertUnit(UnitTypeEnum.Twips)))
                    End Using
                End If
                e.Graphics.Restore(state)
                total = New SizeF(Math.Max(total.Width, size.Width * z + 2 * Gap), total.Height + size.Height * z + Gap)
            Next
            AutoScrollMinSize = total.ToSize()
            MyBase.OnPaint(e)
        End Sub
    End Class

    ''' <summary>One node a document outline entry, its Tag the OutlineNode.</summary>
    Public Class C1PreviewOutlineView
        Inherits TreeView
        Public Property ExpandTree As Boolean
        Friend Pane As C1PreviewPane

        ''' <summary>Brings the chosen entry's first fragment into view, then tells the handlers.</summary>
        Protected Overrides Sub OnAfterSelect(ByVal e As TreeViewEventArgs)
            Dim entry As OutlineNode = TryCast(e.Node.Tag, OutlineNode)
            If entry IsNot Nothing AndAlso entry.Location IsNot Nothing AndAlso entry.Location.Fragments.Count > 0 Then Pane.ScrollIntoView(entry.Location.Fragments(0))
            MyBase.OnAfterSelect(e)
        End Sub

        Friend Sub Fill(ByVal doc As C1PrintDocument)
            Nodes.Clear()
            ' Entries are added as a flat list because this stub's OutlineNode has no children.
            ' The library's outline nodes nest, so its outline view shows a tree.
            For Each entry As OutlineNode In doc.Outlines
                Nodes.Add(New TreeNode(entry.Text) With {.Tag = entry})
            Next
            If ExpandTree Then ExpandAll()
        End Sub
    End Class

    ''' <summary>One entry a page of the document.</summary>
    Public Class C1PreviewThumbnailView
        Inherits ListView
        Public Property UseImageAsThumbnail As Boolean

        ''' <summary>
        ''' Each page gets only a text item, and UseImageAsThumbnail is never read. The library's
        ''' thumbnail view shows small images of the pages.
        ''' </summary>
        Friend Sub Fill(ByVal doc As C1PrintDocument)
            Items.Clear()
            For i As Integer = 1 To doc.Pages.Count
                Items.Add("Page " & i)
            Next
        End Sub
    End Class

    ''' <summary>
    ''' This panel is empty in the stub, with no search box or results. The library's panel searches
    ''' the document's text.
    ''' </summary>
    Public Class C1PreviewTextSearchPanel
        Inherits UserControl
    End Class

    Public Class C1PrintPreviewControl
        Inherits UserControl
        Implements ISupportInitialize
        Private ReadOnly m_StatusBar As New StatusStrip
        Private ReadOnly m_Pane As C1PreviewPane
        Private ReadOnly m_Navigation As New TabControl With {.Dock = DockStyle.Left, .Width = 170}
        Private ReadOnly m_OutlineView As New C1PreviewOutlineView
        Private ReadOnly m_ThumbnailView As New C1PreviewThumbnailView With {.View = View.List}
        Private ReadOnly m_SearchPanel As New C1PreviewTextSearchPanel
        Private ReadOnly m_TopPanel As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        Private ReadOnly m_ToolBars As New PreviewToolBars
        Private m_Document As Object
        Private m_NavigationPanelVisible As Boolean = True
        Private m_StatusBarVisible As Boolean = True
        Private m_TopToolStripPanelVisible As Boolean = True
        ''' <summary>
        ''' Nothing in this stub reads this value. In the library it selects which preview actions
        ''' the tool bars offer.
        ''' </summary>
        Public Property AvailablePreviewActions As Integer

        Public Class ToolBar
            Private m_Visible As Boolean = True
            Public ReadOnly Property ToolStrip As New ToolStrip With {.Dock = DockStyle.None}

            Public Property Visible() As Boolean
                Get
                    Return m_Visible
                End Get
                Set(ByVal value As Boolean)
                    m_Visible = value
                    ToolStrip.Visible = value
                End Set
            End Property
        End Class

        Public Class FileToolBar
            Inherits ToolBar
            ''' <summary>
            ''' These buttons get no click handling in this stub. In the library the same buttons
            ''' open, print, save, set up and reflow the document.
            ''' </summary>
            Public ReadOnly Property Open As New ToolStripButton("Open")
            Public ReadOnly Property Print As New ToolStripButton("Print")
            Public ReadOnly Property Save As New ToolStripButton("Save")
            Public ReadOnly Property PageSetup As New ToolStripButton("Page Setup")
            Public ReadOnly Property Reflow As New ToolStripButton("Reflow")

            Public Sub New()
                ToolStrip.Items.AddRange(New ToolStripItem() {Open, Print, Save, PageSetup, Reflow})
            End Sub
        End Class

        Public Class PreviewToolBars
            Public ReadOnly Property File As New FileToolBar
            Public ReadOnly Property Zoom As New ToolBar
            Public ReadOnly Property Text As New ToolBar
        End Class

        Public Sub New()
            Dim label As New ToolStripStatusLabel
            m_StatusBar.Items.Add(label)
            m_Pane = New C1PreviewPane(Me, label) With {.Dock = DockStyle.Fill}
            m_OutlineView.Dock = DockStyle.Fill
            m_OutlineView.Pane = m_Pane
            m_ThumbnailView.Dock = DockStyle.Fill
            m_Navigation.TabPages.Add(New TabPage("Pages"))
            m_Navigation.TabPages.Add(New TabPage("Outline"))
            m_Navigation.TabPages.Add(New TabPage("Find"))
            m_Navigation.TabPages(0).Controls.Add(m_ThumbnailView)
            m_Navigation.TabPages(1).Controls.Add(m_OutlineView)
            m_TopPanel.Controls.AddRange(New Control() {m_ToolBars.File.ToolStrip, m_ToolBars.Zoom.ToolStrip, m_ToolBars.Text.ToolStrip})
            Controls.AddRange(New Control() {m_Pane, m_SearchPanel, m_Navigation, m_TopPanel, m_StatusBar})
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            SuspendLayout()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            ResumeLayout()
        End Sub

        Public ReadOnly Property PreviewPane() As C1PreviewPane
            Get
                Return m_Pane
            End Get
        End Property

        Public ReadOnly Property PreviewOutlineView() As C1PreviewOutlineView
            Get
                Return m_OutlineView
            End Get
        End Property

        Public ReadOnly Property PreviewThumbnailView() As C1PreviewThumbnailView
            Get
                Return m_ThumbnailView
            End Get
        End Property

        Public ReadOnly Property PreviewTextSearchPanel() As C1PreviewTextSearchPanel
            Get
                Return m_SearchPanel
            End Get
        End Property

        Public ReadOnly Property PreviewNavigationPanel() As TabControl
            Get
                Return m_Navigation
            End Get
        End Property

        Public ReadOnly Property PreviewStatusBar() As StatusStrip
            Get
                Return m_StatusBar
            End Get
        End Property

        Public ReadOnly Property ToolBars() As PreviewToolBars
            Get
                Return m_ToolBars
            End Get
        End Property

        Public Property NavigationPanelVisible() As Boolean
            Get
                Return m_NavigationPanelVisible
            End Get
            Set(ByVal value As Boolean)
                m_NavigationPanelVisible = value
                m_Navigation.Visible = value
            End Set
        End Property

        Public Property StatusBarVisible() As Boolean
            Get
                Return m_StatusBarVisible
            End Get
            Set(ByVal value As Boolean)
                m_StatusBarVisible = value
                m_StatusBar.Visible = value
            End Set
        End Property

        Public Property TopToolStripPanelVisible() As Boolean
            Get
                Return m_TopToolStripPanelVisible
            End Get
            Set(ByVal value As Boolean)
                m_TopToolStripPanelVisible = value
                m_TopPanel.Visible = value
            End Set
        End Property

        ''' <summary>The document shown; a C1PrintDocument is generated on the spot if it isn't yet.</summary>
        Public Property Document() As Object
            Get
                Return m_Document
            End Get
            Set(ByVal value As Object)
                Dim old As C1PrintDocument = TryCast(m_Document, C1PrintDocument)
                If old IsNot Nothing Then RemoveHandler old.BusyStateChanged, AddressOf DocumentBusyStateChanged
                m_Document = value
                Dim doc As C1PrintDocument = TryCast(value, C1PrintDocument)
                If doc Is Nothing Then Return
                AddHandler doc.BusyStateChanged, AddressOf DocumentBusyStateChanged
                If doc.IsGenerated Then DocumentBusyStateChanged(doc, EventArgs.Empty) Else doc.Generate()
            End Set
        End Property

        Private Sub DocumentBusyStateChanged(ByVal sender As Object, ByVal e As EventArgs)
            Dim doc As C1PrintDocument = CType(sender, C1PrintDocument)
            If doc.BusyState <> BusyStateEnum.Ready Then Return
            m_OutlineView.Fill(doc)
            m_ThumbnailView.Fill(doc)
            m_Pane.Invalidate()
        End Sub
    End Class

End Namespace
