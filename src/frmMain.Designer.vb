Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.lblCap = New System.Windows.Forms.Label()
        Me.picClose = New System.Windows.Forms.PictureBox()
        Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.lnkKey = New System.Windows.Forms.LinkLabel()
        Me.lnkAbout = New System.Windows.Forms.LinkLabel()
        Me.cmdHide = New fsButton.fsButton()
        Me.lblCopyright = New System.Windows.Forms.Label()
        Me.lvMain = New System.Windows.Forms.ListView()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.lvTemp = New System.Windows.Forms.ListView()
        Me.mnuOptions = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.picBubble = New System.Windows.Forms.PictureBox()
        Me.picSearch = New System.Windows.Forms.PictureBox()
        Me.tmrSearch = New System.Windows.Forms.Timer(Me.components)
        Me.picMain = New System.Windows.Forms.PictureBox()
        Me.lblProgress = New System.Windows.Forms.Label()
        Me.lblBubble = New System.Windows.Forms.Label()
        Me.PictureHoverButton1 = New PictureHoverButton()
        Me.phbSave = New PictureHoverButton()
        Me.phbCopy = New PictureHoverButton()
        Me.phbSearch = New PictureHoverButton()
        Me.phbClose = New PictureHoverButton()
        Me.phbFileInfo = New PictureHoverButton()
        Me.phbPrograms = New PictureHoverButton()
        Me.phbPorts = New PictureHoverButton()
        Me.phbConnections = New PictureHoverButton()
        Me.phbKeylogger = New PictureHoverButton()
        CType(Me.picClose, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picBubble, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picSearch, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblCap
        '
        Me.lblCap.BackColor = System.Drawing.Color.Black
        Me.lblCap.Location = New System.Drawing.Point(0, 0)
        Me.lblCap.Name = "lblCap"
        Me.lblCap.Size = New System.Drawing.Size(800, 24)
        Me.lblCap.TabIndex = 33
        '
        'picClose
        '
        Me.picClose.BackColor = System.Drawing.Color.Transparent
        Me.picClose.Image = My.Resources.close
        Me.picClose.Location = New System.Drawing.Point(777, 3)
        Me.picClose.Name = "picClose"
        Me.picClose.Size = New System.Drawing.Size(15, 15)
        Me.picClose.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picClose.TabIndex = 34
        Me.picClose.TabStop = False
        '
        'ttMain
        '
        Me.ttMain.AutoPopDelay = 10000
        Me.ttMain.InitialDelay = 500
        Me.ttMain.ReshowDelay = 100
        '
        'lnkKey
        '
        Me.lnkKey.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnkKey.AutoSize = True
        Me.lnkKey.BackColor = System.Drawing.Color.Transparent
        Me.lnkKey.LinkColor = System.Drawing.Color.FromArgb(0, 0, 192)
        Me.lnkKey.Location = New System.Drawing.Point(693, 499)
        Me.lnkKey.Name = "lnkKey"
        Me.lnkKey.Size = New System.Drawing.Size(93, 13)
        Me.lnkKey.TabIndex = 40
        Me.lnkKey.TabStop = True
        Me.lnkKey.Text = "Enter License Key"
        Me.ttMain.SetToolTip(Me.lnkKey, "Click this link to enter your purchased license key to unlock the full features of this program.")
        Me.lnkKey.VisitedLinkColor = System.Drawing.Color.FromArgb(0, 0, 192)
        '
        'lnkAbout
        '
        Me.lnkAbout.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lnkAbout.AutoSize = True
        Me.lnkAbout.BackColor = System.Drawing.Color.Transparent
        Me.lnkAbout.LinkColor = System.Drawing.Color.FromArgb(0, 0, 192)
        Me.lnkAbout.Location = New System.Drawing.Point(577, 500)
        Me.lnkAbout.Name = "lnkAbout"
        Me.lnkAbout.Size = New System.Drawing.Size(94, 13)
        Me.lnkAbout.TabIndex = 94
        Me.lnkAbout.TabStop = True
        Me.lnkAbout.Text = "About Anti Hacker"
        Me.ttMain.SetToolTip(Me.lnkAbout, "Click this link to enter your purchased license key to unlock the full features of this program.")
        Me.lnkAbout.VisitedLinkColor = System.Drawing.Color.FromArgb(0, 0, 192)
        '
        'cmdHide
        '
        Me.cmdHide.ButtonTheme = fsButton.fsButton.Themes.Silver
        Me.cmdHide.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdHide.Location = New System.Drawing.Point(1682, 31)
        Me.cmdHide.Name = "cmdHide"
        Me.cmdHide.Size = New System.Drawing.Size(104, 28)
        Me.cmdHide.TabIndex = 18
        Me.cmdHide.Text = "&Show Lock Icon"
        Me.cmdHide.ThemeColor = System.Drawing.Color.Empty
        Me.cmdHide.Visible = False
        '
        'lblCopyright
        '
        Me.lblCopyright.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblCopyright.AutoSize = True
        Me.lblCopyright.BackColor = System.Drawing.Color.Transparent
        Me.lblCopyright.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCopyright.ForeColor = System.Drawing.Color.Gray
        Me.lblCopyright.Location = New System.Drawing.Point(10, 500)
        Me.lblCopyright.Name = "lblCopyright"
        Me.lblCopyright.Padding = New System.Windows.Forms.Padding(0, 0, 0, 3)
        Me.lblCopyright.Size = New System.Drawing.Size(259, 15)
        Me.lblCopyright.TabIndex = 39
        Me.lblCopyright.Text = "Copyright © 2007 Northwind Shield Software, Inc. All Rights Reserved."
        '
        'lvMain
        '
        Me.lvMain.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvMain.AutoArrange = False
        Me.lvMain.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lvMain.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvMain.ForeColor = System.Drawing.Color.Navy
        Me.lvMain.FullRowSelect = True
        Me.lvMain.GridLines = True
        Me.lvMain.LargeImageList = Me.ImageList1
        Me.lvMain.Location = New System.Drawing.Point(12, 149)
        Me.lvMain.Name = "lvMain"
        Me.lvMain.ShowItemToolTips = True
        Me.lvMain.Size = New System.Drawing.Size(774, 308)
        Me.lvMain.SmallImageList = Me.ImageList1
        Me.lvMain.TabIndex = 75
        Me.lvMain.UseCompatibleStateImageBehavior = False
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "system.png")
        Me.ImageList1.Images.SetKeyName(1, "Configuration16.ico")
        '
        'lvTemp
        '
        Me.lvTemp.LargeImageList = Me.ImageList1
        Me.lvTemp.Location = New System.Drawing.Point(1000, 52)
        Me.lvTemp.Name = "lvTemp"
        Me.lvTemp.Size = New System.Drawing.Size(500, 48)
        Me.lvTemp.SmallImageList = Me.ImageList1
        Me.lvTemp.TabIndex = 80
        Me.lvTemp.UseCompatibleStateImageBehavior = False
        Me.lvTemp.Visible = False
        '
        'mnuOptions
        '
        Me.mnuOptions.Name = "mnuOptions"
        Me.mnuOptions.Size = New System.Drawing.Size(61, 4)
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        '
        'picBubble
        '
        Me.picBubble.BackColor = System.Drawing.Color.Transparent
        Me.picBubble.Image = My.Resources.BubbleSecurity
        Me.picBubble.Location = New System.Drawing.Point(792, 26)
        Me.picBubble.Name = "picBubble"
        Me.picBubble.Size = New System.Drawing.Size(1418, 71)
        Me.picBubble.TabIndex = 90
        Me.picBubble.TabStop = False
        Me.picBubble.Visible = False
        '
        'picSearch
        '
        Me.picSearch.BackColor = System.Drawing.Color.Transparent
        Me.picSearch.Image = My.Resources.Search24x
        Me.picSearch.Location = New System.Drawing.Point(36, 45)
        Me.picSearch.Name = "picSearch"
        Me.picSearch.Size = New System.Drawing.Size(24, 30)
        Me.picSearch.TabIndex = 93
        Me.picSearch.TabStop = False
        Me.picSearch.Visible = False
        '
        'tmrSearch
        '
        Me.tmrSearch.Interval = 250
        '
        'picMain
        '
        Me.picMain.Image = My.Resources.AntiHacker64
        Me.picMain.Location = New System.Drawing.Point(12, 31)
        Me.picMain.Name = "picMain"
        Me.picMain.Size = New System.Drawing.Size(68, 67)
        Me.picMain.TabIndex = 96
        Me.picMain.TabStop = False
        '
        'lblProgress
        '
        Me.lblProgress.Font = New System.Drawing.Font("MS Reference Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProgress.ForeColor = System.Drawing.Color.Green
        Me.lblProgress.Location = New System.Drawing.Point(151, 82)
        Me.lblProgress.Name = "lblProgress"
        Me.lblProgress.Size = New System.Drawing.Size(504, 18)
        Me.lblProgress.TabIndex = 97
        Me.lblProgress.Text = "Scan in progress... please wait."
        Me.lblProgress.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblProgress.Visible = False
        '
        'lblBubble
        '
        Me.lblBubble.BackColor = System.Drawing.Color.Transparent
        Me.lblBubble.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBubble.Location = New System.Drawing.Point(81, 45)
        Me.lblBubble.Name = "lblBubble"
        Me.lblBubble.Size = New System.Drawing.Size(705, 37)
        Me.lblBubble.TabIndex = 95
        Me.lblBubble.Text = "Bubble Text"
        '
        'PictureHoverButton1
        '
        Me.PictureHoverButton1.BackColor = System.Drawing.Color.AliceBlue
        Me.PictureHoverButton1.BorderColor = System.Drawing.Color.FromArgb(179, 176, 208)
        Me.PictureHoverButton1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PictureHoverButton1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PictureHoverButton1.GroupKey = Nothing
        Me.PictureHoverButton1.HoverColor = System.Drawing.Color.AntiqueWhite
        Me.PictureHoverButton1.HoverForeColor = System.Drawing.Color.Empty
        Me.PictureHoverButton1.Image = My.Resources.Help16
        Me.PictureHoverButton1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.PictureHoverButton1.Location = New System.Drawing.Point(663, 465)
        Me.PictureHoverButton1.Margin = New System.Windows.Forms.Padding(30)
        Me.PictureHoverButton1.Name = "PictureHoverButton1"
        Me.PictureHoverButton1.Selected = False
        Me.PictureHoverButton1.SelectedColor = System.Drawing.Color.LightGray
        Me.PictureHoverButton1.Size = New System.Drawing.Size(123, 26)
        Me.PictureHoverButton1.TabIndex = 92
        Me.PictureHoverButton1.Text = "Launch Help"
        Me.PictureHoverButton1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ttMain.SetToolTip(Me.PictureHoverButton1, "Launch the help file for more information about Anti Hacker.")
        '
        'phbSave
        '
        Me.phbSave.BackColor = System.Drawing.Color.AliceBlue
        Me.phbSave.BorderColor = System.Drawing.Color.FromArgb(179, 176, 208)
        Me.phbSave.Cursor = System.Windows.Forms.Cursors.Hand
        Me.phbSave.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.phbSave.GroupKey = Nothing
        Me.phbSave.HoverColor = System.Drawing.Color.AntiqueWhite
        Me.phbSave.HoverForeColor = System.Drawing.Color.Empty
        Me.phbSave.Image = My.Resources.Save16
        Me.phbSave.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.phbSave.Location = New System.Drawing.Point(130, 465)
        Me.phbSave.Name = "phbSave"
        Me.phbSave.Selected = False
        Me.phbSave.SelectedColor = System.Drawing.Color.LightGray
        Me.phbSave.Size = New System.Drawing.Size(111, 26)
        Me.phbSave.TabIndex = 89
        Me.phbSave.Text = "Save Items"
        Me.phbSave.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ttMain.SetToolTip(Me.phbSave, "Save all the items in the list to a file.")
        '
        'phbCopy
        '
        Me.phbCopy.BackColor = System.Drawing.Color.AliceBlue
        Me.phbCopy.BorderColor = System.Drawing.Color.FromArgb(179, 176, 208)
        Me.phbCopy.Cursor = System.Windows.Forms.Cursors.Hand
        Me.phbCopy.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.phbCopy.GroupKey = Nothing
        Me.phbCopy.HoverColor = System.Drawing.Color.AntiqueWhite
        Me.phbCopy.HoverForeColor = System.Drawing.Color.Empty
        Me.phbCopy.Image = My.Resources.Copy16
        Me.phbCopy.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.phbCopy.Location = New System.Drawing.Point(12, 465)
        Me.phbCopy.Name = "phbCopy"
        Me.phbCopy.Selected = False
        Me.phbCopy.SelectedColor = System.Drawing.Color.LightGray
        Me.phbCopy.Size = New System.Drawing.Size(112, 26)
        Me.phbCopy.TabIndex = 85
        Me.phbCopy.Text = "Copy Items"
        Me.phbCopy.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ttMain.SetToolTip(Me.phbCopy, "Copy the selected item(s) to the clipboard.")
        '
        'phbSearch
        '
        Me.phbSearch.BackColor = System.Drawing.Color.AliceBlue
        Me.phbSearch.BorderColor = System.Drawing.Color.FromArgb(179, 176, 208)
        Me.phbSearch.Cursor = System.Windows.Forms.Cursors.Hand
        Me.phbSearch.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.phbSearch.GroupKey = Nothing
        Me.phbSearch.HoverColor = System.Drawing.Color.AntiqueWhite
        Me.phbSearch.HoverForeColor = System.Drawing.Color.Empty
        Me.phbSearch.Image = My.Resources.Search16
        Me.phbSearch.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.phbSearch.Location = New System.Drawing.Point(518, 465)
        Me.phbSearch.Margin = New System.Windows.Forms.Padding(30)
        Me.phbSearch.Name = "phbSearch"
        Me.phbSearch.Selected = False
        Me.phbSearch.SelectedColor = System.Drawing.Color.LightGray
        Me.phbSearch.Size = New System.Drawing.Size(137, 26)
        Me.phbSearch.TabIndex = 88
        Me.phbSearch.Text = "Search Online..."
        Me.phbSearch.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ttMain.SetToolTip(Me.phbSearch, "Search for more information about this item online.")
        '
        'phbClose
        '
        Me.phbClose.BackColor = System.Drawing.Color.AliceBlue
        Me.phbClose.BorderColor = System.Drawing.Color.FromArgb(179, 176, 208)
        Me.phbClose.Cursor = System.Windows.Forms.Cursors.Hand
        Me.phbClose.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.phbClose.GroupKey = Nothing
        Me.phbClose.HoverColor = System.Drawing.Color.AntiqueWhite
        Me.phbClose.HoverForeColor = System.Drawing.Color.Empty
        Me.phbClose.Image = My.Resources.Close16
        Me.phbClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.phbClose.Location = New System.Drawing.Point(383, 465)
        Me.phbClose.Margin = New System.Windows.Forms.Padding(30)
        Me.phbClose.Name = "phbClose"
        Me.phbClose.Selected = False
        Me.phbClose.SelectedColor = System.Drawing.Color.LightGray
        Me.phbClose.Size = New System.Drawing.Size(127, 26)
        Me.phbClose.TabIndex = 87
        Me.phbClose.Text = "Close Program"
        Me.phbClose.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ttMain.SetToolTip(Me.phbClose, "Immediately close/terminate this program.")
        '
        'phbFileInfo
        '
        Me.phbFileInfo.BackColor = System.Drawing.Color.AliceBlue
        Me.phbFileInfo.BorderColor = System.Drawing.Color.FromArgb(179, 176, 208)
        Me.phbFileInfo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.phbFileInfo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.phbFileInfo.GroupKey = Nothing
        Me.phbFileInfo.HoverColor = System.Drawing.Color.AntiqueWhite
        Me.phbFileInfo.HoverForeColor = System.Drawing.Color.Empty
        Me.phbFileInfo.Image = My.Resources.Info16
        Me.phbFileInfo.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.phbFileInfo.Location = New System.Drawing.Point(247, 465)
        Me.phbFileInfo.Margin = New System.Windows.Forms.Padding(30)
        Me.phbFileInfo.Name = "phbFileInfo"
        Me.phbFileInfo.Selected = False
        Me.phbFileInfo.SelectedColor = System.Drawing.Color.LightGray
        Me.phbFileInfo.Size = New System.Drawing.Size(127, 26)
        Me.phbFileInfo.TabIndex = 86
        Me.phbFileInfo.Text = "File Information"
        Me.phbFileInfo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ttMain.SetToolTip(Me.phbFileInfo, "View more information about this file in the File Properties popup.")
        '
        'phbPrograms
        '
        Me.phbPrograms.BackColor = System.Drawing.Color.AliceBlue
        Me.phbPrograms.BorderColor = System.Drawing.Color.FromArgb(179, 176, 208)
        Me.phbPrograms.Cursor = System.Windows.Forms.Cursors.Hand
        Me.phbPrograms.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.phbPrograms.GroupKey = Nothing
        Me.phbPrograms.HoverColor = System.Drawing.Color.AntiqueWhite
        Me.phbPrograms.HoverForeColor = System.Drawing.Color.Empty
        Me.phbPrograms.Image = My.Resources.Virus_Progress
        Me.phbPrograms.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.phbPrograms.Location = New System.Drawing.Point(543, 103)
        Me.phbPrograms.Name = "phbPrograms"
        Me.phbPrograms.Selected = False
        Me.phbPrograms.SelectedColor = System.Drawing.Color.LightGray
        Me.phbPrograms.Size = New System.Drawing.Size(243, 40)
        Me.phbPrograms.TabIndex = 84
        Me.phbPrograms.Text = "Suspicious Program Scanner"
        Me.phbPrograms.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'phbPorts
        '
        Me.phbPorts.BackColor = System.Drawing.Color.AliceBlue
        Me.phbPorts.BorderColor = System.Drawing.Color.FromArgb(179, 176, 208)
        Me.phbPorts.Cursor = System.Windows.Forms.Cursors.Hand
        Me.phbPorts.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.phbPorts.GroupKey = Nothing
        Me.phbPorts.HoverColor = System.Drawing.Color.AntiqueWhite
        Me.phbPorts.HoverForeColor = System.Drawing.Color.Empty
        Me.phbPorts.Image = My.Resources.Network
        Me.phbPorts.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.phbPorts.Location = New System.Drawing.Point(364, 103)
        Me.phbPorts.Name = "phbPorts"
        Me.phbPorts.Selected = False
        Me.phbPorts.SelectedColor = System.Drawing.Color.LightGray
        Me.phbPorts.Size = New System.Drawing.Size(173, 40)
        Me.phbPorts.TabIndex = 83
        Me.phbPorts.Text = "Open Port Checker "
        Me.phbPorts.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'phbConnections
        '
        Me.phbConnections.BackColor = System.Drawing.Color.AliceBlue
        Me.phbConnections.BorderColor = System.Drawing.Color.FromArgb(179, 176, 208)
        Me.phbConnections.Cursor = System.Windows.Forms.Cursors.Hand
        Me.phbConnections.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.phbConnections.GroupKey = Nothing
        Me.phbConnections.HoverColor = System.Drawing.Color.AntiqueWhite
        Me.phbConnections.HoverForeColor = System.Drawing.Color.Empty
        Me.phbConnections.Image = My.Resources.Network_Monitor_32
        Me.phbConnections.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.phbConnections.Location = New System.Drawing.Point(177, 103)
        Me.phbConnections.Name = "phbConnections"
        Me.phbConnections.Selected = False
        Me.phbConnections.SelectedColor = System.Drawing.Color.LightGray
        Me.phbConnections.Size = New System.Drawing.Size(181, 40)
        Me.phbConnections.TabIndex = 82
        Me.phbConnections.Text = "   Connection Monitor"
        Me.phbConnections.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'phbKeylogger
        '
        Me.phbKeylogger.BackColor = System.Drawing.Color.AliceBlue
        Me.phbKeylogger.BorderColor = System.Drawing.Color.FromArgb(179, 176, 208)
        Me.phbKeylogger.Cursor = System.Windows.Forms.Cursors.Hand
        Me.phbKeylogger.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.phbKeylogger.GroupKey = Nothing
        Me.phbKeylogger.HoverColor = System.Drawing.Color.AntiqueWhite
        Me.phbKeylogger.HoverForeColor = System.Drawing.Color.Empty
        Me.phbKeylogger.Image = My.Resources.Keyboard
        Me.phbKeylogger.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.phbKeylogger.Location = New System.Drawing.Point(12, 103)
        Me.phbKeylogger.Name = "phbKeylogger"
        Me.phbKeylogger.Selected = False
        Me.phbKeylogger.SelectedColor = System.Drawing.Color.LightGray
        Me.phbKeylogger.Size = New System.Drawing.Size(159, 40)
        Me.phbKeylogger.TabIndex = 81
        Me.phbKeylogger.Text = "  KeyLogger Scan "
        Me.phbKeylogger.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmMain
        '
        Me.ClientSize = New System.Drawing.Size(798, 521)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblBubble)
        Me.Controls.Add(Me.lblProgress)
        Me.Controls.Add(Me.picSearch)
        Me.Controls.Add(Me.picMain)
        Me.Controls.Add(Me.PictureHoverButton1)
        Me.Controls.Add(Me.phbSave)
        Me.Controls.Add(Me.phbCopy)
        Me.Controls.Add(Me.lnkAbout)
        Me.Controls.Add(Me.phbSearch)
        Me.Controls.Add(Me.phbClose)
        Me.Controls.Add(Me.phbFileInfo)
        Me.Controls.Add(Me.lvTemp)
        Me.Controls.Add(Me.lvMain)
        Me.Controls.Add(Me.lblCopyright)
        Me.Controls.Add(Me.picBubble)
        Me.Controls.Add(Me.lnkKey)
        Me.Controls.Add(Me.phbPrograms)
        Me.Controls.Add(Me.phbPorts)
        Me.Controls.Add(Me.phbConnections)
        Me.Controls.Add(Me.cmdHide)
        Me.Controls.Add(Me.phbKeylogger)
        Me.Controls.Add(Me.picClose)
        Me.Controls.Add(Me.lblCap)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        CType(Me.picClose, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picBubble, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picSearch, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Protected Overrides Sub DefWndProc(ByRef m As System.Windows.Forms.Message)
        ' Only globals.MessageId is handled; other messages get default processing.
        If m.Msg = globals.MessageId Then
            If (Not Me.Visible) Or Me.WindowState = FormWindowState.Minimized Then
                Me.WindowState = FormWindowState.Normal
                Me.Visible = True
            End If
            ' Toggling TopMost brings the window to the front without leaving it always on top.
            Me.TopMost = True
            Me.TopMost = False
        Else
            MyBase.DefWndProc(m)
        End If
    End Sub

End Class
