<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class S1PrintPreviewControl
    Inherits UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)

        m_PrintDocument.Dispose()

    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(S1PrintPreviewControl))

        Me.imgPrinter = New System.Windows.Forms.ImageList(Me.components)

        Me.C1PrintPreviewControl = New C1.Win.C1Preview.C1PrintPreviewControl
        CType(Me.C1PrintPreviewControl, System.ComponentModel.ISupportInitialize).BeginInit()

        CType(Me.C1PrintPreviewControl.PreviewPane, System.ComponentModel.ISupportInitialize).BeginInit()

        Me.C1PrintPreviewControl.SuspendLayout()

        Me.SuspendLayout()

        '
        'imgPrinter
        '
        Me.imgPrinter.ImageStream = CType(resources.GetObject("imgPrinter.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgPrinter.TransparentColor = System.Drawing.Color.Transparent
        Me.imgPrinter.Images.SetKeyName(0, "continuation.ico")
        Me.imgPrinter.Images.SetKeyName(1, "ClosedOutlineIndicator.gif")
        '
        'C1PrintPreviewControl
        '
        Me.C1PrintPreviewControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1PrintPreviewControl.Location = New System.Drawing.Point(0, 0)
        Me.C1PrintPreviewControl.Name = "C1PrintPreviewControl"

        Me.C1PrintPreviewControl.PreviewOutlineView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1PrintPreviewControl.PreviewOutlineView.Location = New System.Drawing.Point(0, 0)
        Me.C1PrintPreviewControl.PreviewOutlineView.Name = "OutlineView"
        Me.C1PrintPreviewControl.PreviewOutlineView.Size = New System.Drawing.Size(165, 427)
        Me.C1PrintPreviewControl.PreviewOutlineView.TabIndex = 0

        Me.C1PrintPreviewControl.PreviewPane.IntegrateExternalTools = True
        Me.C1PrintPreviewControl.PreviewPane.TabIndex = 0

        Me.C1PrintPreviewControl.PreviewTextSearchPanel.Dock = System.Windows.Forms.DockStyle.Right
        Me.C1PrintPreviewControl.PreviewTextSearchPanel.Location = New System.Drawing.Point(530, 0)
        Me.C1PrintPreviewControl.PreviewTextSearchPanel.MinimumSize = New System.Drawing.Size(200, 240)
        Me.C1PrintPreviewControl.PreviewTextSearchPanel.Name = "PreviewTextSearchPanel"
        Me.C1PrintPreviewControl.PreviewTextSearchPanel.Size = New System.Drawing.Size(200, 453)
        Me.C1PrintPreviewControl.PreviewTextSearchPanel.TabIndex = 0
        Me.C1PrintPreviewControl.PreviewTextSearchPanel.Visible = False

        Me.C1PrintPreviewControl.PreviewThumbnailView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.C1PrintPreviewControl.PreviewThumbnailView.Location = New System.Drawing.Point(0, 0)
        Me.C1PrintPreviewControl.PreviewThumbnailView.Name = "ThumbnailView"
        Me.C1PrintPreviewControl.PreviewThumbnailView.Size = New System.Drawing.Size(165, 380)
        Me.C1PrintPreviewControl.PreviewThumbnailView.TabIndex = 0
        Me.C1PrintPreviewControl.PreviewThumbnailView.UseImageAsThumbnail = False

        Me.C1PrintPreviewControl.Size = New System.Drawing.Size(777, 453)
        Me.C1PrintPreviewControl.TabIndex = 0
        Me.C1PrintPreviewControl.Text = "C1PrintPreviewControl"

        '
        ' S1PrintPreviewControl
        '
        Me.Controls.Add(Me.C1PrintPreviewControl)

        Me.Name = COMPONENT_NAME
        Me.Size = New System.Drawing.Size(777, 453)

        CType(Me.C1PrintPreviewControl.PreviewPane, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1PrintPreviewControl, System.ComponentModel.ISupportInitialize).EndInit()

        Me.C1PrintPreviewControl.ResumeLayout(False)
        Me.C1PrintPreviewControl.PerformLayout()

        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PageSetupDialog As System.Windows.Forms.PageSetupDialog
    Friend WithEvents imgPrinter As System.Windows.Forms.ImageList
    Friend WithEvents C1PrintPreviewControl As C1.Win.C1Preview.C1PrintPreviewControl
End Class
