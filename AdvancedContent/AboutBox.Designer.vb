<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AboutBox
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pic_logo = New System.Windows.Forms.PictureBox()
        Me.lbl_title = New System.Windows.Forms.Label()
        Me.txt_moreinfo = New System.Windows.Forms.TextBox()
        Me.cmd_details = New System.Windows.Forms.Button()
        Me.OK_Button = New System.Windows.Forms.Button()
        CType(Me.pic_logo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pic_logo
        '
        Me.pic_logo.BackgroundImage = My.Resources.Resources._96A
        Me.pic_logo.Dock = System.Windows.Forms.DockStyle.Top
        Me.pic_logo.Image = My.Resources.Resources.Welbetor
        Me.pic_logo.Location = New System.Drawing.Point(0, 0)
        Me.pic_logo.Name = "pic_logo"
        Me.pic_logo.Size = New System.Drawing.Size(384, 35)
        Me.pic_logo.TabIndex = 0
        Me.pic_logo.TabStop = False
        '
        'lbl_title
        '
        Me.lbl_title.Location = New System.Drawing.Point(12, 44)
        Me.lbl_title.Name = "lbl_title"
        Me.lbl_title.Size = New System.Drawing.Size(360, 17)
        Me.lbl_title.TabIndex = 1
        '
        'txt_moreinfo
        '
        Me.txt_moreinfo.Location = New System.Drawing.Point(12, 66)
        Me.txt_moreinfo.Multiline = True
        Me.txt_moreinfo.Name = "txt_moreinfo"
        Me.txt_moreinfo.ReadOnly = True
        Me.txt_moreinfo.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txt_moreinfo.Size = New System.Drawing.Size(360, 140)
        Me.txt_moreinfo.TabIndex = 2
        '
        'cmd_details
        '
        Me.cmd_details.Location = New System.Drawing.Point(12, 214)
        Me.cmd_details.Name = "cmd_details"
        Me.cmd_details.Size = New System.Drawing.Size(90, 27)
        Me.cmd_details.TabIndex = 3
        Me.cmd_details.Text = "Details..."
        Me.cmd_details.UseVisualStyleBackColor = True
        '
        'OK_Button
        '
        Me.OK_Button.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OK_Button.Location = New System.Drawing.Point(282, 214)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(90, 27)
        Me.OK_Button.TabIndex = 4
        Me.OK_Button.Text = "OK"
        Me.OK_Button.UseVisualStyleBackColor = True
        '
        'AboutBox
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.OK_Button
        Me.ClientSize = New System.Drawing.Size(384, 252)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.cmd_details)
        Me.Controls.Add(Me.txt_moreinfo)
        Me.Controls.Add(Me.lbl_title)
        Me.Controls.Add(Me.pic_logo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AboutBox"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "About"
        CType(Me.pic_logo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents pic_logo As System.Windows.Forms.PictureBox
    Friend WithEvents lbl_title As System.Windows.Forms.Label
    Friend WithEvents txt_moreinfo As System.Windows.Forms.TextBox
    Friend WithEvents cmd_details As System.Windows.Forms.Button
    Friend WithEvents OK_Button As System.Windows.Forms.Button

End Class
