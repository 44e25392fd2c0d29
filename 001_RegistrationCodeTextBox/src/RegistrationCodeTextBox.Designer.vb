<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RegistrationCodeTextBox
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtCode4 As System.Windows.Forms.TextBox
    Friend WithEvents txtcode5 As System.Windows.Forms.TextBox
    Friend WithEvents txtCode3 As System.Windows.Forms.TextBox
    Friend WithEvents txtCode2 As System.Windows.Forms.TextBox
    Friend WithEvents txtCode1 As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtCode4 = New System.Windows.Forms.TextBox
        Me.txtcode5 = New System.Windows.Forms.TextBox
        Me.txtCode3 = New System.Windows.Forms.TextBox
        Me.txtCode2 = New System.Windows.Forms.TextBox
        Me.txtCode1 = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(51, 5)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(8, 16)
        Me.Label4.TabIndex = 17
        Me.Label4.Text = "-"
        '
        'txtCode4
        '
        Me.txtCode4.AllowDrop = True
        Me.txtCode4.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCode4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCode4.Location = New System.Drawing.Point(173, 2)
        Me.txtCode4.MaxLength = 4
        Me.txtCode4.Name = "txtCode4"
        Me.txtCode4.Size = New System.Drawing.Size(48, 22)
        Me.txtCode4.TabIndex = 3
        '
        'txtcode5
        '
        Me.txtcode5.AllowDrop = True
        Me.txtcode5.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtcode5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtcode5.Location = New System.Drawing.Point(230, 2)
        Me.txtcode5.MaxLength = 4
        Me.txtcode5.Name = "txtcode5"
        Me.txtcode5.Size = New System.Drawing.Size(48, 22)
        Me.txtcode5.TabIndex = 4
        '
        'txtCode3
        '
        Me.txtCode3.AllowDrop = True
        Me.txtCode3.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCode3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCode3.Location = New System.Drawing.Point(116, 1)
        Me.txtCode3.MaxLength = 4
        Me.txtCode3.Name = "txtCode3"
        Me.txtCode3.Size = New System.Drawing.Size(48, 22)
        Me.txtCode3.TabIndex = 2
        '
        'txtCode2
        '
        Me.txtCode2.AllowDrop = True
        Me.txtCode2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCode2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCode2.Location = New System.Drawing.Point(59, 2)
        Me.txtCode2.MaxLength = 4
        Me.txtCode2.Name = "txtCode2"
        Me.txtCode2.Size = New System.Drawing.Size(48, 22)
        Me.txtCode2.TabIndex = 1
        '
        'txtCode1
        '
        Me.txtCode1.AllowDrop = True
        Me.txtCode1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCode1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCode1.Location = New System.Drawing.Point(2, 2)
        Me.txtCode1.MaxLength = 4
        Me.txtCode1.Name = "txtCode1"
        Me.txtCode1.Size = New System.Drawing.Size(48, 22)
        Me.txtCode1.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(107, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(8, 16)
        Me.Label1.TabIndex = 26
        Me.Label1.Text = "-"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(165, 5)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(8, 16)
        Me.Label2.TabIndex = 27
        Me.Label2.Text = "-"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(221, 5)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(8, 16)
        Me.Label5.TabIndex = 28
        Me.Label5.Text = "-"
        '
        'RegistrationCodeTextBox
        '
        Me.Controls.Add(Me.txtCode4)
        Me.Controls.Add(Me.txtcode5)
        Me.Controls.Add(Me.txtCode3)
        Me.Controls.Add(Me.txtCode2)
        Me.Controls.Add(Me.txtCode1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label1)
        Me.Name = "RegistrationCodeTextBox"
        Me.Size = New System.Drawing.Size(280, 26)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
