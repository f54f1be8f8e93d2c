<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_main
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_main))
        Dim ChartArea1 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Legend1 As System.Windows.Forms.DataVisualization.Charting.Legend = New System.Windows.Forms.DataVisualization.Charting.Legend()
        Dim Series1 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Me.lst_fileinfo = New System.Windows.Forms.ListBox()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.PinToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.PrintToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PrintPreviewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.LicenceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InfoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MoreToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportProjectConfigurationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WelbetorStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClipboardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PathFilenameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FileNameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PathToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.CompleteDataToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_exit = New System.Windows.Forms.ToolStripMenuItem()
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.cmnu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmnu_ShowWindow = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmnu_licence = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmnu_about = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmnu_exit = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.tm_autohide = New System.Windows.Forms.Timer(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.pic_logo = New System.Windows.Forms.PictureBox()
        Me.cht_trend = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.txtStatus = New System.Windows.Forms.TextBox()
        Me.cmb_channellist = New System.Windows.Forms.ComboBox()
        Me.MenuStrip1.SuspendLayout()
        Me.cmnu.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.pic_logo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cht_trend, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lst_fileinfo
        '
        Me.lst_fileinfo.AllowDrop = True
        Me.lst_fileinfo.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lst_fileinfo.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.lst_fileinfo.FormattingEnabled = True
        Me.lst_fileinfo.Location = New System.Drawing.Point(0, 122)
        Me.lst_fileinfo.Name = "lst_fileinfo"
        Me.lst_fileinfo.Size = New System.Drawing.Size(277, 43)
        Me.lst_fileinfo.TabIndex = 0
        '
        'MenuStrip1
        '
        Me.MenuStrip1.BackColor = System.Drawing.Color.LightSteelBlue
        Me.MenuStrip1.Font = New System.Drawing.Font("Segoe UI", 7.0!)
        Me.MenuStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Visible
        Me.MenuStrip1.ImageScalingSize = New System.Drawing.Size(10, 10)
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PinToolStripMenuItem, Me.FileToolStripMenuItem, Me.ShowToolStripMenuItem, Me.ClipboardToolStripMenuItem, Me.mnu_exit})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(277, 24)
        Me.MenuStrip1.TabIndex = 2
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'PinToolStripMenuItem
        '
        Me.PinToolStripMenuItem.AccessibleRole = System.Windows.Forms.AccessibleRole.CheckButton
        Me.PinToolStripMenuItem.AutoToolTip = True
        Me.PinToolStripMenuItem.CheckOnClick = True
        Me.PinToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PinToolStripMenuItem.Image = My.Resources.Resources.imagefiles_pin_yellow
        Me.PinToolStripMenuItem.Name = "PinToolStripMenuItem"
        Me.PinToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
        Me.PinToolStripMenuItem.Size = New System.Drawing.Size(22, 20)
        Me.PinToolStripMenuItem.ToolTipText = "Always on Top"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.AutoToolTip = True
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenToolStripMenuItem, Me.toolStripSeparator, Me.PrintToolStripMenuItem, Me.PrintPreviewToolStripMenuItem, Me.toolStripSeparator2, Me.LicenceToolStripMenuItem, Me.InfoToolStripMenuItem, Me.AboutToolStripMenuItem, Me.ToolStripSeparator4, Me.ExitToolStripMenuItem, Me.MoreToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(31, 20)
        Me.FileToolStripMenuItem.Text = "&File"
        Me.FileToolStripMenuItem.ToolTipText = "Open File and more Options..."
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.Image = CType(resources.GetObject("OpenToolStripMenuItem.Image"), System.Drawing.Image)
        Me.OpenToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.OpenToolStripMenuItem.Text = "&Open File"
        '
        'toolStripSeparator
        '
        Me.toolStripSeparator.Name = "toolStripSeparator"
        Me.toolStripSeparator.Size = New System.Drawing.Size(154, 6)
        Me.toolStripSeparator.Visible = False
        '
        'PrintToolStripMenuItem
        '
        Me.PrintToolStripMenuItem.Image = CType(resources.GetObject("PrintToolStripMenuItem.Image"), System.Drawing.Image)
        Me.PrintToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PrintToolStripMenuItem.Name = "PrintToolStripMenuItem"
        Me.PrintToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.PrintToolStripMenuItem.Text = "&Print"
        Me.PrintToolStripMenuItem.Visible = False
        '
        'PrintPreviewToolStripMenuItem
        '
        Me.PrintPreviewToolStripMenuItem.Image = CType(resources.GetObject("PrintPreviewToolStripMenuItem.Image"), System.Drawing.Image)
        Me.PrintPreviewToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PrintPreviewToolStripMenuItem.Name = "PrintPreviewToolStripMenuItem"
        Me.PrintPreviewToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.PrintPreviewToolStripMenuItem.Text = "Print Pre&view"
        Me.PrintPreviewToolStripMenuItem.Visible = False
        '
        'toolStripSeparator2
        '
        Me.toolStripSeparator2.Name = "toolStripSeparator2"
        Me.toolStripSeparator2.Size = New System.Drawing.Size(154, 6)
        '
        'LicenceToolStripMenuItem
        '
        Me.LicenceToolStripMenuItem.Name = "LicenceToolStripMenuItem"
        Me.LicenceToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.LicenceToolStripMenuItem.Text = "&Licence + Options..."
        '
        'InfoToolStripMenuItem
        '
        Me.InfoToolStripMenuItem.Name = "InfoToolStripMenuItem"
        Me.InfoToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.InfoToolStripMenuItem.Text = "&Info..."
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.H), System.Windows.Forms.Keys)
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.AboutToolStripMenuItem.Text = "&About..."
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(154, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.ExitToolStripMenuItem.Text = "&Exit"
        '
        'MoreToolStripMenuItem
        '
        Me.MoreToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExportProjectConfigurationToolStripMenuItem, Me.WelbetorStripMenuItem})
        Me.MoreToolStripMenuItem.Name = "MoreToolStripMenuItem"
        Me.MoreToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.MoreToolStripMenuItem.Text = "-->"
        '
        'ExportProjectConfigurationToolStripMenuItem
        '
        Me.ExportProjectConfigurationToolStripMenuItem.Name = "ExportProjectConfigurationToolStripMenuItem"
        Me.ExportProjectConfigurationToolStripMenuItem.Size = New System.Drawing.Size(194, 22)
        Me.ExportProjectConfigurationToolStripMenuItem.Text = "Export Project Configuration"
        '
        'WelbetorStripMenuItem
        '
        Me.WelbetorStripMenuItem.Name = "WelbetorStripMenuItem"
        Me.WelbetorStripMenuItem.Size = New System.Drawing.Size(194, 22)
        Me.WelbetorStripMenuItem.Text = "."
        '
        'ShowToolStripMenuItem
        '
        Me.ShowToolStripMenuItem.AutoToolTip = True
        Me.ShowToolStripMenuItem.Checked = True
        Me.ShowToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ShowToolStripMenuItem.Font = New System.Drawing.Font("Segoe UI", 7.0!)
        Me.ShowToolStripMenuItem.Image = My.Resources.Resources._078461_blue_jelly_icon_business_charts1_sc1
        Me.ShowToolStripMenuItem.Name = "ShowToolStripMenuItem"
        Me.ShowToolStripMenuItem.Size = New System.Drawing.Size(51, 20)
        Me.ShowToolStripMenuItem.Text = "&Show"
        Me.ShowToolStripMenuItem.ToolTipText = "Show file with Viewer Software"
        '
        'ClipboardToolStripMenuItem
        '
        Me.ClipboardToolStripMenuItem.AutoToolTip = True
        Me.ClipboardToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PathFilenameToolStripMenuItem, Me.FileNameToolStripMenuItem, Me.PathToolStripMenuItem, Me.ToolStripSeparator3, Me.CompleteDataToolStripMenuItem})
        Me.ClipboardToolStripMenuItem.Font = New System.Drawing.Font("Segoe UI", 7.0!)
        Me.ClipboardToolStripMenuItem.Image = My.Resources.Resources.gtk_paste
        Me.ClipboardToolStripMenuItem.Name = "ClipboardToolStripMenuItem"
        Me.ClipboardToolStripMenuItem.Size = New System.Drawing.Size(69, 20)
        Me.ClipboardToolStripMenuItem.Text = "&Clipboard"
        Me.ClipboardToolStripMenuItem.ToolTipText = "Copy to Clipboard Options"
        '
        'PathFilenameToolStripMenuItem
        '
        Me.PathFilenameToolStripMenuItem.Name = "PathFilenameToolStripMenuItem"
        Me.PathFilenameToolStripMenuItem.Size = New System.Drawing.Size(145, 22)
        Me.PathFilenameToolStripMenuItem.Text = "&Path + File name"
        '
        'FileNameToolStripMenuItem
        '
        Me.FileNameToolStripMenuItem.Name = "FileNameToolStripMenuItem"
        Me.FileNameToolStripMenuItem.Size = New System.Drawing.Size(145, 22)
        Me.FileNameToolStripMenuItem.Text = "&File name"
        '
        'PathToolStripMenuItem
        '
        Me.PathToolStripMenuItem.Name = "PathToolStripMenuItem"
        Me.PathToolStripMenuItem.Size = New System.Drawing.Size(145, 22)
        Me.PathToolStripMenuItem.Text = "Path"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(142, 6)
        '
        'CompleteDataToolStripMenuItem
        '
        Me.CompleteDataToolStripMenuItem.Name = "CompleteDataToolStripMenuItem"
        Me.CompleteDataToolStripMenuItem.Size = New System.Drawing.Size(145, 22)
        Me.CompleteDataToolStripMenuItem.Text = "&Data list"
        '
        'mnu_exit
        '
        Me.mnu_exit.AutoToolTip = True
        Me.mnu_exit.Image = My.Resources.Resources.cancel
        Me.mnu_exit.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.mnu_exit.Name = "mnu_exit"
        Me.mnu_exit.Size = New System.Drawing.Size(22, 20)
        Me.mnu_exit.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.mnu_exit.ToolTipText = "Hide Application"
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.BalloonTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.NotifyIcon1.BalloonTipText = "Welbetor DAQStation.com File Information"
        Me.NotifyIcon1.BalloonTipTitle = "service.example"
        Me.NotifyIcon1.ContextMenuStrip = Me.cmnu
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "Welbetor DAQStation.com File Information"
        Me.NotifyIcon1.Visible = True
        '
        'cmnu
        '
        Me.cmnu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmnu_ShowWindow, Me.ToolStripSeparator5, Me.cmnu_licence, Me.cmnu_about, Me.ToolStripSeparator1, Me.cmnu_exit})
        Me.cmnu.Name = "ContextMenuStrip1"
        Me.cmnu.Size = New System.Drawing.Size(183, 104)
        '
        'cmnu_ShowWindow
        '
        Me.cmnu_ShowWindow.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmnu_ShowWindow.Name = "cmnu_ShowWindow"
        Me.cmnu_ShowWindow.Size = New System.Drawing.Size(182, 22)
        Me.cmnu_ShowWindow.Text = "Show Window"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(179, 6)
        '
        'cmnu_licence
        '
        Me.cmnu_licence.Name = "cmnu_licence"
        Me.cmnu_licence.Size = New System.Drawing.Size(182, 22)
        Me.cmnu_licence.Text = "Licence + Options"
        '
        'cmnu_about
        '
        Me.cmnu_about.Name = "cmnu_about"
        Me.cmnu_about.Size = New System.Drawing.Size(182, 22)
        Me.cmnu_about.Text = "About"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(179, 6)
        '
        'cmnu_exit
        '
        Me.cmnu_exit.Name = "cmnu_exit"
        Me.cmnu_exit.Size = New System.Drawing.Size(182, 22)
        Me.cmnu_exit.Text = "Exit"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'tm_autohide
        '
        Me.tm_autohide.Interval = 5
        '
        'Panel1
        '
        Me.Panel1.AutoScroll = True
        Me.Panel1.BackgroundImage = My.Resources.Resources._96A
        Me.Panel1.Controls.Add(Me.pic_logo)
        Me.Panel1.Controls.Add(Me.cht_trend)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 24)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(277, 100)
        Me.Panel1.TabIndex = 3
        '
        'pic_logo
        '
        Me.pic_logo.BackgroundImage = My.Resources.Resources.Welbetor_BG_Logo
        Me.pic_logo.Image = My.Resources.Resources.Welbetor
        Me.pic_logo.Location = New System.Drawing.Point(0, 0)
        Me.pic_logo.Name = "pic_logo"
        Me.pic_logo.Size = New System.Drawing.Size(139, 32)
        Me.pic_logo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pic_logo.TabIndex = 5
        Me.pic_logo.TabStop = False
        '
        'cht_trend
        '
        Me.cht_trend.AllowDrop = True
        ChartArea1.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        ChartArea1.BackSecondaryColor = System.Drawing.Color.Blue
        ChartArea1.Name = "ChartArea1"
        Me.cht_trend.ChartAreas.Add(ChartArea1)
        Me.cht_trend.Dock = System.Windows.Forms.DockStyle.Fill
        Legend1.Name = "Legend1"
        Me.cht_trend.Legends.Add(Legend1)
        Me.cht_trend.Location = New System.Drawing.Point(0, 0)
        Me.cht_trend.Name = "cht_trend"
        Series1.ChartArea = "ChartArea1"
        Series1.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastLine
        Series1.Legend = "Legend1"
        Series1.Name = "Series1"
        Me.cht_trend.Series.Add(Series1)
        Me.cht_trend.Size = New System.Drawing.Size(277, 100)
        Me.cht_trend.TabIndex = 6
        Me.cht_trend.Visible = False
        '
        'txtStatus
        '
        Me.txtStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtStatus.Location = New System.Drawing.Point(39, 50)
        Me.txtStatus.Multiline = True
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtStatus.Size = New System.Drawing.Size(223, 115)
        Me.txtStatus.TabIndex = 7
        '
        'cmb_channellist
        '
        Me.cmb_channellist.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmb_channellist.BackColor = System.Drawing.Color.LightSteelBlue
        Me.cmb_channellist.FormattingEnabled = True
        Me.cmb_channellist.Location = New System.Drawing.Point(230, 1)
        Me.cmb_channellist.Name = "cmb_channellist"
        Me.cmb_channellist.Size = New System.Drawing.Size(46, 21)
        Me.cmb_channellist.TabIndex = 8
        '
        'frm_main
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(277, 165)
        Me.Controls.Add(Me.txtStatus)
        Me.Controls.Add(Me.cmb_channellist)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.lst_fileinfo)
        Me.Controls.Add(Me.MenuStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frm_main"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "WelbetorAdvancedContent"
        Me.TopMost = True
        Me.TransparencyKey = System.Drawing.SystemColors.Control
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.cmnu.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.pic_logo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cht_trend, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lst_fileinfo As System.Windows.Forms.ListBox
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents ClipboardToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PrintToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrintPreviewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents LicenceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents cmnu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmnu_exit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnu_about As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnu_licence As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents tm_autohide As System.Windows.Forms.Timer
    Friend WithEvents mnu_exit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PathFilenameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FileNameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PathToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CompleteDataToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents pic_logo As System.Windows.Forms.PictureBox
    Friend WithEvents cht_trend As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents txtStatus As System.Windows.Forms.TextBox
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmb_channellist As System.Windows.Forms.ComboBox
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnu_ShowWindow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MoreToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WelbetorStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportProjectConfigurationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InfoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PinToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
