<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_licence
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_licence))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.lbl_version = New System.Windows.Forms.Label()
        Me.TabControl2 = New System.Windows.Forms.TabControl()
        Me.tab_options = New System.Windows.Forms.TabPage()
        Me.cmd_sendto = New System.Windows.Forms.Button()
        Me.txt_ChartPenWidth = New System.Windows.Forms.NumericUpDown()
        Me.lbl_ChartPenWidth = New System.Windows.Forms.Label()
        Me.cmd_renew = New System.Windows.Forms.Button()
        Me.tab_licence = New System.Windows.Forms.TabPage()
        Me.cmd_serialno = New System.Windows.Forms.Button()
        Me.pic_wrongkey = New System.Windows.Forms.PictureBox()
        Me.txt_LicenceSerial3 = New System.Windows.Forms.TextBox()
        Me.txt_LicenceSerial2 = New System.Windows.Forms.TextBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lbl_licenceNo = New System.Windows.Forms.Label()
        Me.lbl_name = New System.Windows.Forms.Label()
        Me.txt_LicenceName = New System.Windows.Forms.TextBox()
        Me.txt_LicenceSerial1 = New System.Windows.Forms.TextBox()
        Me.Tab_Errorhandling = New System.Windows.Forms.TabPage()
        Me.txt_defaultdir = New System.Windows.Forms.TextBox()
        Me.cmd_createErrorlog = New System.Windows.Forms.Button()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.clb_eventlograte = New System.Windows.Forms.CheckedListBox()
        Me.lbl_eventloggingrate = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl2.SuspendLayout()
        Me.tab_options.SuspendLayout()
        CType(Me.txt_ChartPenWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tab_licence.SuspendLayout()
        CType(Me.pic_wrongkey, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Tab_Errorhandling.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(281, 371)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(227, 45)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Image = My.Resources.Resources.button_ok
        Me.OK_Button.Location = New System.Drawing.Point(3, 5)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(107, 34)
        Me.OK_Button.TabIndex = 4
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Image = My.Resources.Resources.cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(118, 5)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(103, 34)
        Me.Cancel_Button.TabIndex = 5
        '
        'PictureBox2
        '
        Me.PictureBox2.BackgroundImage = My.Resources.Resources._96A
        Me.PictureBox2.Dock = System.Windows.Forms.DockStyle.Top
        Me.PictureBox2.Image = My.Resources.Resources.Welbetor
        Me.PictureBox2.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(520, 51)
        Me.PictureBox2.TabIndex = 6
        Me.PictureBox2.TabStop = False
        '
        'lbl_version
        '
        Me.lbl_version.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbl_version.AutoSize = True
        Me.lbl_version.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_version.Location = New System.Drawing.Point(33, 378)
        Me.lbl_version.Name = "lbl_version"
        Me.lbl_version.Size = New System.Drawing.Size(186, 25)
        Me.lbl_version.TabIndex = 8
        Me.lbl_version.Text = "DEMO VERSION"
        Me.lbl_version.Visible = False
        '
        'TabControl2
        '
        Me.TabControl2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl2.Controls.Add(Me.tab_options)
        Me.TabControl2.Controls.Add(Me.tab_licence)
        Me.TabControl2.Controls.Add(Me.Tab_Errorhandling)
        Me.TabControl2.ImageList = Me.ImageList1
        Me.TabControl2.Location = New System.Drawing.Point(6, 57)
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.SelectedIndex = 0
        Me.TabControl2.Size = New System.Drawing.Size(502, 308)
        Me.TabControl2.TabIndex = 9
        '
        'tab_options
        '
        Me.tab_options.Controls.Add(Me.cmd_sendto)
        Me.tab_options.Controls.Add(Me.txt_ChartPenWidth)
        Me.tab_options.Controls.Add(Me.lbl_ChartPenWidth)
        Me.tab_options.Controls.Add(Me.cmd_renew)
        Me.tab_options.ImageIndex = 2
        Me.tab_options.Location = New System.Drawing.Point(4, 39)
        Me.tab_options.Name = "tab_options"
        Me.tab_options.Padding = New System.Windows.Forms.Padding(3)
        Me.tab_options.Size = New System.Drawing.Size(474, 129)
        Me.tab_options.TabIndex = 0
        Me.tab_options.Text = "Options"
        Me.tab_options.UseVisualStyleBackColor = True
        '
        'cmd_sendto
        '
        Me.cmd_sendto.Location = New System.Drawing.Point(317, 83)
        Me.cmd_sendto.Name = "cmd_sendto"
        Me.cmd_sendto.Size = New System.Drawing.Size(151, 34)
        Me.cmd_sendto.TabIndex = 3
        Me.cmd_sendto.Text = "Send To ..."
        Me.cmd_sendto.UseVisualStyleBackColor = True
        '
        'txt_ChartPenWidth
        '
        Me.txt_ChartPenWidth.Location = New System.Drawing.Point(188, 78)
        Me.txt_ChartPenWidth.Maximum = New Decimal(New Integer() {3, 0, 0, 0})
        Me.txt_ChartPenWidth.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.txt_ChartPenWidth.Name = "txt_ChartPenWidth"
        Me.txt_ChartPenWidth.Size = New System.Drawing.Size(66, 20)
        Me.txt_ChartPenWidth.TabIndex = 2
        Me.txt_ChartPenWidth.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lbl_ChartPenWidth
        '
        Me.lbl_ChartPenWidth.Location = New System.Drawing.Point(27, 83)
        Me.lbl_ChartPenWidth.Name = "lbl_ChartPenWidth"
        Me.lbl_ChartPenWidth.Size = New System.Drawing.Size(144, 17)
        Me.lbl_ChartPenWidth.TabIndex = 1
        Me.lbl_ChartPenWidth.Text = "Chart Pen Width:"
        Me.lbl_ChartPenWidth.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmd_renew
        '
        Me.cmd_renew.Location = New System.Drawing.Point(317, 6)
        Me.cmd_renew.Name = "cmd_renew"
        Me.cmd_renew.Size = New System.Drawing.Size(151, 35)
        Me.cmd_renew.TabIndex = 0
        Me.cmd_renew.Text = "Renew Context Menu"
        Me.cmd_renew.UseVisualStyleBackColor = True
        '
        'tab_licence
        '
        Me.tab_licence.Controls.Add(Me.cmd_serialno)
        Me.tab_licence.Controls.Add(Me.pic_wrongkey)
        Me.tab_licence.Controls.Add(Me.txt_LicenceSerial3)
        Me.tab_licence.Controls.Add(Me.txt_LicenceSerial2)
        Me.tab_licence.Controls.Add(Me.PictureBox1)
        Me.tab_licence.Controls.Add(Me.lbl_licenceNo)
        Me.tab_licence.Controls.Add(Me.lbl_name)
        Me.tab_licence.Controls.Add(Me.txt_LicenceName)
        Me.tab_licence.Controls.Add(Me.txt_LicenceSerial1)
        Me.tab_licence.ImageIndex = 1
        Me.tab_licence.Location = New System.Drawing.Point(4, 39)
        Me.tab_licence.Name = "tab_licence"
        Me.tab_licence.Padding = New System.Windows.Forms.Padding(3)
        Me.tab_licence.Size = New System.Drawing.Size(474, 129)
        Me.tab_licence.TabIndex = 1
        Me.tab_licence.Text = "Licence"
        Me.tab_licence.UseVisualStyleBackColor = True
        '
        'cmd_serialno
        '
        Me.cmd_serialno.Image = My.Resources.Resources.button_ok
        Me.cmd_serialno.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmd_serialno.Location = New System.Drawing.Point(242, 76)
        Me.cmd_serialno.Name = "cmd_serialno"
        Me.cmd_serialno.Size = New System.Drawing.Size(220, 32)
        Me.cmd_serialno.TabIndex = 24
        Me.cmd_serialno.UseVisualStyleBackColor = True
        '
        'pic_wrongkey
        '
        Me.pic_wrongkey.Image = My.Resources.Resources.wrong_key_icon
        Me.pic_wrongkey.Location = New System.Drawing.Point(7, 54)
        Me.pic_wrongkey.Name = "pic_wrongkey"
        Me.pic_wrongkey.Size = New System.Drawing.Size(68, 69)
        Me.pic_wrongkey.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pic_wrongkey.TabIndex = 23
        Me.pic_wrongkey.TabStop = False
        Me.pic_wrongkey.Visible = False
        '
        'txt_LicenceSerial3
        '
        Me.txt_LicenceSerial3.Location = New System.Drawing.Point(372, 15)
        Me.txt_LicenceSerial3.MaxLength = 11
        Me.txt_LicenceSerial3.Name = "txt_LicenceSerial3"
        Me.txt_LicenceSerial3.Size = New System.Drawing.Size(90, 20)
        Me.txt_LicenceSerial3.TabIndex = 12
        '
        'txt_LicenceSerial2
        '
        Me.txt_LicenceSerial2.Location = New System.Drawing.Point(262, 15)
        Me.txt_LicenceSerial2.MaxLength = 10
        Me.txt_LicenceSerial2.Name = "txt_LicenceSerial2"
        Me.txt_LicenceSerial2.Size = New System.Drawing.Size(90, 20)
        Me.txt_LicenceSerial2.TabIndex = 11
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.kwalletmanager
        Me.PictureBox1.Location = New System.Drawing.Point(7, 59)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(62, 67)
        Me.PictureBox1.TabIndex = 21
        Me.PictureBox1.TabStop = False
        '
        'lbl_licenceNo
        '
        Me.lbl_licenceNo.AutoSize = True
        Me.lbl_licenceNo.Location = New System.Drawing.Point(88, 18)
        Me.lbl_licenceNo.Name = "lbl_licenceNo"
        Me.lbl_licenceNo.Size = New System.Drawing.Size(62, 13)
        Me.lbl_licenceNo.TabIndex = 18
        Me.lbl_licenceNo.Text = "Licence No"
        '
        'lbl_name
        '
        Me.lbl_name.AutoSize = True
        Me.lbl_name.Location = New System.Drawing.Point(115, 53)
        Me.lbl_name.Name = "lbl_name"
        Me.lbl_name.Size = New System.Drawing.Size(35, 13)
        Me.lbl_name.TabIndex = 17
        Me.lbl_name.Text = "Name"
        '
        'txt_LicenceName
        '
        Me.txt_LicenceName.Location = New System.Drawing.Point(156, 50)
        Me.txt_LicenceName.Name = "txt_LicenceName"
        Me.txt_LicenceName.Size = New System.Drawing.Size(306, 20)
        Me.txt_LicenceName.TabIndex = 16
        '
        'txt_LicenceSerial1
        '
        Me.txt_LicenceSerial1.Location = New System.Drawing.Point(156, 15)
        Me.txt_LicenceSerial1.MaxLength = 10
        Me.txt_LicenceSerial1.Name = "txt_LicenceSerial1"
        Me.txt_LicenceSerial1.Size = New System.Drawing.Size(90, 20)
        Me.txt_LicenceSerial1.TabIndex = 9
        '
        'Tab_Errorhandling
        '
        Me.Tab_Errorhandling.Controls.Add(Me.clb_eventlograte)
        Me.Tab_Errorhandling.Controls.Add(Me.lbl_eventloggingrate)
        Me.Tab_Errorhandling.Controls.Add(Me.txt_defaultdir)
        Me.Tab_Errorhandling.Controls.Add(Me.cmd_createErrorlog)
        Me.Tab_Errorhandling.Location = New System.Drawing.Point(4, 39)
        Me.Tab_Errorhandling.Name = "Tab_Errorhandling"
        Me.Tab_Errorhandling.Size = New System.Drawing.Size(494, 265)
        Me.Tab_Errorhandling.TabIndex = 2
        Me.Tab_Errorhandling.Text = "Error Handling"
        Me.Tab_Errorhandling.UseVisualStyleBackColor = True
        '
        'txt_defaultdir
        '
        Me.txt_defaultdir.Location = New System.Drawing.Point(28, 23)
        Me.txt_defaultdir.Name = "txt_defaultdir"
        Me.txt_defaultdir.Size = New System.Drawing.Size(402, 20)
        Me.txt_defaultdir.TabIndex = 1
        '
        'cmd_createErrorlog
        '
        Me.cmd_createErrorlog.Location = New System.Drawing.Point(297, 49)
        Me.cmd_createErrorlog.Name = "cmd_createErrorlog"
        Me.cmd_createErrorlog.Size = New System.Drawing.Size(133, 30)
        Me.cmd_createErrorlog.TabIndex = 0
        Me.cmd_createErrorlog.Text = "Create Error log"
        Me.cmd_createErrorlog.UseVisualStyleBackColor = True
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "run.png")
        Me.ImageList1.Images.SetKeyName(1, "Icon0 copy.png")
        Me.ImageList1.Images.SetKeyName(2, "exec.ico")
        '
        'clb_eventlograte
        '
        Me.clb_eventlograte.FormattingEnabled = True
        Me.clb_eventlograte.Items.AddRange(New Object() {"minimum entrys and Error [Default]", "Interessting events", "scan folder events", "convertion events"})
        Me.clb_eventlograte.Location = New System.Drawing.Point(28, 111)
        Me.clb_eventlograte.Name = "clb_eventlograte"
        Me.clb_eventlograte.Size = New System.Drawing.Size(373, 124)
        Me.clb_eventlograte.TabIndex = 8
        '
        'lbl_eventloggingrate
        '
        Me.lbl_eventloggingrate.Location = New System.Drawing.Point(28, 90)
        Me.lbl_eventloggingrate.Name = "lbl_eventloggingrate"
        Me.lbl_eventloggingrate.Size = New System.Drawing.Size(137, 16)
        Me.lbl_eventloggingrate.TabIndex = 7
        Me.lbl_eventloggingrate.Text = "event logging rate"
        Me.lbl_eventloggingrate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frm_licence
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(520, 422)
        Me.Controls.Add(Me.TabControl2)
        Me.Controls.Add(Me.lbl_version)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frm_licence"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Welbetor AdvancedContent"
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl2.ResumeLayout(False)
        Me.tab_options.ResumeLayout(False)
        CType(Me.txt_ChartPenWidth, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tab_licence.ResumeLayout(False)
        Me.tab_licence.PerformLayout()
        CType(Me.pic_wrongkey, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Tab_Errorhandling.ResumeLayout(False)
        Me.Tab_Errorhandling.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents lbl_version As System.Windows.Forms.Label
    Friend WithEvents TabControl2 As System.Windows.Forms.TabControl
    Friend WithEvents tab_options As System.Windows.Forms.TabPage
    Friend WithEvents cmd_renew As System.Windows.Forms.Button
    Friend WithEvents tab_licence As System.Windows.Forms.TabPage
    Friend WithEvents pic_wrongkey As System.Windows.Forms.PictureBox
    Friend WithEvents txt_LicenceSerial3 As System.Windows.Forms.TextBox
    Friend WithEvents txt_LicenceSerial2 As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lbl_licenceNo As System.Windows.Forms.Label
    Friend WithEvents lbl_name As System.Windows.Forms.Label
    Friend WithEvents txt_LicenceName As System.Windows.Forms.TextBox
    Friend WithEvents txt_LicenceSerial1 As System.Windows.Forms.TextBox
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents cmd_serialno As System.Windows.Forms.Button
    Friend WithEvents txt_ChartPenWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents lbl_ChartPenWidth As System.Windows.Forms.Label
    Friend WithEvents Tab_Errorhandling As System.Windows.Forms.TabPage
    Friend WithEvents cmd_createErrorlog As System.Windows.Forms.Button
    Friend WithEvents txt_defaultdir As System.Windows.Forms.TextBox
    Friend WithEvents cmd_sendto As System.Windows.Forms.Button
    Friend WithEvents clb_eventlograte As System.Windows.Forms.CheckedListBox
    Friend WithEvents lbl_eventloggingrate As System.Windows.Forms.Label

End Class
