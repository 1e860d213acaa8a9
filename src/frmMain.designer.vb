Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.MenuStrpMain = New System.Windows.Forms.MenuStrip
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SetupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CommandModeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AdvancedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.InstructionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ResetProductsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MigrateProductsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PBLoadProgress = New System.Windows.Forms.ProgressBar
        Me.OpenLoadFileDlg = New System.Windows.Forms.OpenFileDialog
        Me.lblLoadFileName = New System.Windows.Forms.Label
        Me.BtnStart = New System.Windows.Forms.Button
        Me.DGV_Products = New System.Windows.Forms.DataGridView
        Me.BtnNewLoadFile = New System.Windows.Forms.Button
        Me.CboProducts = New System.Windows.Forms.ComboBox
        Me.lblDate = New System.Windows.Forms.Label
        Me.SerialPortLoad = New System.IO.Ports.SerialPort(Me.components)
        Me.tmrSend = New System.Windows.Forms.Timer(Me.components)
        Me.TmrReceive = New System.Windows.Forms.Timer(Me.components)
        Me.tmrProcess = New System.Windows.Forms.Timer(Me.components)
        Me.lblPath = New System.Windows.Forms.Label
        Me.SS_Status = New System.Windows.Forms.StatusStrip
        Me.TSS_Status = New System.Windows.Forms.ToolStripStatusLabel
        Me.TSS_ElapsTime = New System.Windows.Forms.ToolStripStatusLabel
        Me.BtnSetLoadMode = New System.Windows.Forms.Button
        Me.pnlWait = New System.Windows.Forms.Panel
        Me.PnlStatus = New System.Windows.Forms.Panel
        Me.rbtnCamera = New System.Windows.Forms.RadioButton
        Me.rbtnControl = New System.Windows.Forms.RadioButton
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.rBbtnDiscontinued = New System.Windows.Forms.RadioButton
        Me.rBbtnPartNo = New System.Windows.Forms.RadioButton
        Me.CboPartNumbers = New System.Windows.Forms.ComboBox
        Me.rbtnAudio = New System.Windows.Forms.RadioButton
        Me.DGV_Old_Products = New System.Windows.Forms.DataGridView
        Me.ToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnClearDefintionFileName = New System.Windows.Forms.Button
        Me.btnSetDefintionFileName = New System.Windows.Forms.Button
        Me.btnSetLoadFileName = New System.Windows.Forms.Button
        Me.btnClearLoadFileName = New System.Windows.Forms.Button
        Me.lblDefinitionFileName = New System.Windows.Forms.Label
        Me.tmr_TiResponse = New System.Windows.Forms.Timer(Me.components)
        Me.tmrFPGA_BlockWrite = New System.Windows.Forms.Timer(Me.components)
        Me.DGV_PartNumbers = New System.Windows.Forms.DataGridView
        Me.txtResponse = New System.Windows.Forms.TextBox
        Me.RBSanyo = New System.Windows.Forms.RadioButton
        Me.RBPanasonic = New System.Windows.Forms.RadioButton
        Me.MenuStrpMain.SuspendLayout()
        CType(Me.DGV_Products, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SS_Status.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.DGV_Old_Products, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DGV_PartNumbers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuStrpMain
        '
        Me.MenuStrpMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrpMain.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrpMain.Name = "MenuStrpMain"
        Me.MenuStrpMain.Size = New System.Drawing.Size(498, 24)
        Me.MenuStrpMain.TabIndex = 0
        Me.MenuStrpMain.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SetupToolStripMenuItem, Me.CommandModeToolStripMenuItem, Me.AdvancedToolStripMenuItem, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "&File"
        '
        'SetupToolStripMenuItem
        '
        Me.SetupToolStripMenuItem.Name = "SetupToolStripMenuItem"
        Me.SetupToolStripMenuItem.Size = New System.Drawing.Size(167, 22)
        Me.SetupToolStripMenuItem.Text = "&Setup"
        '
        'CommandModeToolStripMenuItem
        '
        Me.CommandModeToolStripMenuItem.Name = "CommandModeToolStripMenuItem"
        Me.CommandModeToolStripMenuItem.Size = New System.Drawing.Size(167, 22)
        Me.CommandModeToolStripMenuItem.Text = "&Serial &Commands"
        '
        'AdvancedToolStripMenuItem
        '
        Me.AdvancedToolStripMenuItem.Name = "AdvancedToolStripMenuItem"
        Me.AdvancedToolStripMenuItem.Size = New System.Drawing.Size(167, 22)
        Me.AdvancedToolStripMenuItem.Text = "&Advanced"
        Me.AdvancedToolStripMenuItem.Visible = False
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(167, 22)
        Me.ExitToolStripMenuItem.Text = "E&xit"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AboutToolStripMenuItem, Me.InstructionsToolStripMenuItem, Me.ResetProductsToolStripMenuItem, Me.MigrateProductsToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.HelpToolStripMenuItem.Text = "&Help"
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.AboutToolStripMenuItem.Text = "&About"
        '
        'InstructionsToolStripMenuItem
        '
        Me.InstructionsToolStripMenuItem.Name = "InstructionsToolStripMenuItem"
        Me.InstructionsToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.InstructionsToolStripMenuItem.Text = "&Instructions"
        '
        'ResetProductsToolStripMenuItem
        '
        Me.ResetProductsToolStripMenuItem.Name = "ResetProductsToolStripMenuItem"
        Me.ResetProductsToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.ResetProductsToolStripMenuItem.Text = "Reset Products"
        Me.ResetProductsToolStripMenuItem.ToolTipText = "Reloads Product table based on new version of loader.  The existing product table(" & _
            "previous release) is merged into the new product table copying the paths previous" & _
            "ly storred."
        '
        'MigrateProductsToolStripMenuItem
        '
        Me.MigrateProductsToolStripMenuItem.Name = "MigrateProductsToolStripMenuItem"
        Me.MigrateProductsToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.MigrateProductsToolStripMenuItem.Text = "Migrate Products"
        Me.MigrateProductsToolStripMenuItem.ToolTipText = resources.GetString("MigrateProductsToolStripMenuItem.ToolTipText")
        '
        'PBLoadProgress
        '
        Me.PBLoadProgress.Location = New System.Drawing.Point(10, 190)
        Me.PBLoadProgress.Maximum = 70000
        Me.PBLoadProgress.Name = "PBLoadProgress"
        Me.PBLoadProgress.Size = New System.Drawing.Size(448, 23)
        Me.PBLoadProgress.Step = 1
        Me.PBLoadProgress.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.PBLoadProgress.TabIndex = 1
        Me.ToolTips.SetToolTip(Me.PBLoadProgress, "Load progress")
        '
        'lblLoadFileName
        '
        Me.lblLoadFileName.BackColor = System.Drawing.Color.White
        Me.lblLoadFileName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblLoadFileName.Location = New System.Drawing.Point(10, 131)
        Me.lblLoadFileName.Name = "lblLoadFileName"
        Me.lblLoadFileName.Size = New System.Drawing.Size(259, 23)
        Me.lblLoadFileName.TabIndex = 3
        Me.lblLoadFileName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTips.SetToolTip(Me.lblLoadFileName, "Firmware load file path")
        '
        'BtnStart
        '
        Me.BtnStart.Enabled = False
        Me.BtnStart.Location = New System.Drawing.Point(373, 62)
        Me.BtnStart.Name = "BtnStart"
        Me.BtnStart.Size = New System.Drawing.Size(118, 55)
        Me.BtnStart.TabIndex = 9
        Me.BtnStart.Text = "Start"
        Me.ToolTips.SetToolTip(Me.BtnStart, "Start firmware load")
        Me.BtnStart.UseVisualStyleBackColor = True
        '
        'DGV_Products
        '
        Me.DGV_Products.AllowUserToAddRows = False
        Me.DGV_Products.AllowUserToDeleteRows = False
        Me.DGV_Products.AllowUserToOrderColumns = True
        Me.DGV_Products.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_Products.Location = New System.Drawing.Point(7, 343)
        Me.DGV_Products.MultiSelect = False
        Me.DGV_Products.Name = "DGV_Products"
        Me.DGV_Products.ReadOnly = True
        Me.DGV_Products.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGV_Products.Size = New System.Drawing.Size(444, 238)
        Me.DGV_Products.TabIndex = 12
        Me.DGV_Products.Visible = False
        '
        'BtnNewLoadFile
        '
        Me.BtnNewLoadFile.Enabled = False
        Me.BtnNewLoadFile.Location = New System.Drawing.Point(275, 62)
        Me.BtnNewLoadFile.Name = "BtnNewLoadFile"
        Me.BtnNewLoadFile.Size = New System.Drawing.Size(94, 55)
        Me.BtnNewLoadFile.TabIndex = 13
        Me.BtnNewLoadFile.Text = "Select Load File"
        Me.ToolTips.SetToolTip(Me.BtnNewLoadFile, "Select file to load")
        Me.BtnNewLoadFile.UseVisualStyleBackColor = True
        '
        'CboProducts
        '
        Me.CboProducts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboProducts.FormattingEnabled = True
        Me.CboProducts.Location = New System.Drawing.Point(10, 27)
        Me.CboProducts.Name = "CboProducts"
        Me.CboProducts.Size = New System.Drawing.Size(361, 21)
        Me.CboProducts.TabIndex = 14
        Me.ToolTips.SetToolTip(Me.CboProducts, "Select product to load")
        '
        'lblDate
        '
        Me.lblDate.BackColor = System.Drawing.Color.White
        Me.lblDate.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDate.Location = New System.Drawing.Point(373, 131)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(118, 22)
        Me.lblDate.TabIndex = 16
        Me.lblDate.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTips.SetToolTip(Me.lblDate, "Timestamp")
        '
        'SerialPortLoad
        '
        Me.SerialPortLoad.ReadTimeout = 1000
        Me.SerialPortLoad.WriteTimeout = 1000
        '
        'tmrSend
        '
        Me.tmrSend.Interval = 1
        '
        'TmrReceive
        '
        Me.TmrReceive.Interval = 1000
        '
        'tmrProcess
        '
        Me.tmrProcess.Interval = 1
        '
        'lblPath
        '
        Me.lblPath.BackColor = System.Drawing.SystemColors.Control
        Me.lblPath.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPath.Location = New System.Drawing.Point(10, 281)
        Me.lblPath.Name = "lblPath"
        Me.lblPath.Size = New System.Drawing.Size(466, 23)
        Me.lblPath.TabIndex = 18
        Me.lblPath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SS_Status
        '
        Me.SS_Status.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSS_Status, Me.TSS_ElapsTime})
        Me.SS_Status.Location = New System.Drawing.Point(0, 234)
        Me.SS_Status.Name = "SS_Status"
        Me.SS_Status.Size = New System.Drawing.Size(498, 22)
        Me.SS_Status.TabIndex = 19
        Me.SS_Status.Text = "StatusStrip1"
        '
        'TSS_Status
        '
        Me.TSS_Status.AutoSize = False
        Me.TSS_Status.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.TSS_Status.Name = "TSS_Status"
        Me.TSS_Status.Size = New System.Drawing.Size(340, 17)
        Me.TSS_Status.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TSS_ElapsTime
        '
        Me.TSS_ElapsTime.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
        Me.TSS_ElapsTime.Name = "TSS_ElapsTime"
        Me.TSS_ElapsTime.Size = New System.Drawing.Size(4, 17)
        Me.TSS_ElapsTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'BtnSetLoadMode
        '
        Me.BtnSetLoadMode.Location = New System.Drawing.Point(373, 24)
        Me.BtnSetLoadMode.Name = "BtnSetLoadMode"
        Me.BtnSetLoadMode.Size = New System.Drawing.Size(118, 25)
        Me.BtnSetLoadMode.TabIndex = 20
        Me.BtnSetLoadMode.Text = "Set Load Mode"
        Me.ToolTips.SetToolTip(Me.BtnSetLoadMode, "Set firmware load mode ")
        Me.BtnSetLoadMode.UseVisualStyleBackColor = True
        Me.BtnSetLoadMode.Visible = False
        '
        'pnlWait
        '
        Me.pnlWait.BackColor = System.Drawing.Color.Lime
        Me.pnlWait.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlWait.Location = New System.Drawing.Point(464, 214)
        Me.pnlWait.Name = "pnlWait"
        Me.pnlWait.Size = New System.Drawing.Size(27, 15)
        Me.pnlWait.TabIndex = 21
        '
        'PnlStatus
        '
        Me.PnlStatus.BackColor = System.Drawing.Color.Lime
        Me.PnlStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PnlStatus.Location = New System.Drawing.Point(464, 190)
        Me.PnlStatus.Name = "PnlStatus"
        Me.PnlStatus.Size = New System.Drawing.Size(27, 23)
        Me.PnlStatus.TabIndex = 22
        '
        'rbtnCamera
        '
        Me.rbtnCamera.Location = New System.Drawing.Point(62, 12)
        Me.rbtnCamera.Name = "rbtnCamera"
        Me.rbtnCamera.Size = New System.Drawing.Size(65, 24)
        Me.rbtnCamera.TabIndex = 23
        Me.rbtnCamera.Text = "Camera"
        Me.rbtnCamera.UseVisualStyleBackColor = True
        '
        'rbtnControl
        '
        Me.rbtnControl.Checked = True
        Me.rbtnControl.Location = New System.Drawing.Point(6, 16)
        Me.rbtnControl.Name = "rbtnControl"
        Me.rbtnControl.Size = New System.Drawing.Size(59, 17)
        Me.rbtnControl.TabIndex = 24
        Me.rbtnControl.TabStop = True
        Me.rbtnControl.Text = "Control"
        Me.rbtnControl.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rBbtnDiscontinued)
        Me.GroupBox1.Controls.Add(Me.rBbtnPartNo)
        Me.GroupBox1.Controls.Add(Me.CboPartNumbers)
        Me.GroupBox1.Controls.Add(Me.rbtnAudio)
        Me.GroupBox1.Controls.Add(Me.rbtnCamera)
        Me.GroupBox1.Controls.Add(Me.rbtnControl)
        Me.GroupBox1.Location = New System.Drawing.Point(10, 54)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(259, 74)
        Me.GroupBox1.TabIndex = 25
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = " Product Type "
        '
        'rBbtnDiscontinued
        '
        Me.rBbtnDiscontinued.Location = New System.Drawing.Point(6, 39)
        Me.rBbtnDiscontinued.Name = "rBbtnDiscontinued"
        Me.rBbtnDiscontinued.Size = New System.Drawing.Size(99, 24)
        Me.rBbtnDiscontinued.TabIndex = 28
        Me.rBbtnDiscontinued.Text = "Discontinued"
        Me.rBbtnDiscontinued.UseVisualStyleBackColor = True
        '
        'rBbtnPartNo
        '
        Me.rBbtnPartNo.Location = New System.Drawing.Point(178, 12)
        Me.rBbtnPartNo.Name = "rBbtnPartNo"
        Me.rBbtnPartNo.Size = New System.Drawing.Size(73, 24)
        Me.rBbtnPartNo.TabIndex = 27
        Me.rBbtnPartNo.Text = "Part No."
        Me.rBbtnPartNo.UseVisualStyleBackColor = True
        '
        'CboPartNumbers
        '
        Me.CboPartNumbers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboPartNumbers.FormattingEnabled = True
        Me.CboPartNumbers.Items.AddRange(New Object() {"998-1105-018", "998-1105-027", "998-1105-034", "998-1105-042", "998-3018-000", "998-6915-000", "998-6916-000", "998-7230-000", "998-7231-000", "998-8530-000", "998-8530-001", "998-8550-000", "998-8551-000", "999-1036-000", "999-1036-001", "999-2520-000", "999-2520-001", "999-4185-000", "999-4190-000", "999-4190-001", "999-5300-000", "999-5300-001", "999-5600-000", "999-5600-001", "999-5625-000", "999-5625-001", "999-5650-000", "999-5650-001", "999-5672-000", "999-5672-001", "999-5675-000", "999-5675-001", "999-5690-000", "999-5690-001", "999-5700-000", "999-6127-000", "999-6127-001", "999-6207-000", "999-6207-001", "999-6307-000", "999-6307-001", "999-6707-000", "999-6707-001", "999-6807-000", "999-6807-001", "999-6857-000", "999-6857-001", "999-6897-000", "999-6897-001", "999-6900-000", "999-6900-000AW", "999-6900-001", "999-6900-001AW", "999-6918-000", "999-6918-001", "999-6925-000", "999-6925-001", "999-6935-000", "999-6935-001", "999-6940-000", "999-6940-000AW", "999-6940-001", "999-6940-001AW", "999-6950-000", "999-6950-001", "999-6960-000", "999-6960-001", "999-6970-000", "999-6970-001", "999-6990-000", "999-6990-001", "999-7000-070", "999-7000-100", "999-7000-630", "999-7260-000", "999-8210-000", "999-8210-001", "999-8500-000", "999-8510-000", "999-8515-000", "999-8520-000", "999-8700-000", "999-8700-001"})
        Me.CboPartNumbers.Location = New System.Drawing.Point(119, 42)
        Me.CboPartNumbers.Name = "CboPartNumbers"
        Me.CboPartNumbers.Size = New System.Drawing.Size(132, 21)
        Me.CboPartNumbers.Sorted = True
        Me.CboPartNumbers.TabIndex = 26
        Me.CboPartNumbers.Visible = False
        '
        'rbtnAudio
        '
        Me.rbtnAudio.Location = New System.Drawing.Point(122, 12)
        Me.rbtnAudio.Name = "rbtnAudio"
        Me.rbtnAudio.Size = New System.Drawing.Size(60, 24)
        Me.rbtnAudio.TabIndex = 25
        Me.rbtnAudio.Text = "Audio"
        Me.rbtnAudio.UseVisualStyleBackColor = True
        '
        'DGV_Old_Products
        '
        Me.DGV_Old_Products.AllowUserToAddRows = False
        Me.DGV_Old_Products.AllowUserToDeleteRows = False
        Me.DGV_Old_Products.AllowUserToOrderColumns = True
        Me.DGV_Old_Products.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_Old_Products.Location = New System.Drawing.Point(8, 433)
        Me.DGV_Old_Products.MultiSelect = False
        Me.DGV_Old_Products.Name = "DGV_Old_Products"
        Me.DGV_Old_Products.ReadOnly = True
        Me.DGV_Old_Products.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGV_Old_Products.Size = New System.Drawing.Size(658, 238)
        Me.DGV_Old_Products.TabIndex = 26
        Me.DGV_Old_Products.Visible = False
        '
        'btnClearDefintionFileName
        '
        Me.btnClearDefintionFileName.Location = New System.Drawing.Point(274, 160)
        Me.btnClearDefintionFileName.Name = "btnClearDefintionFileName"
        Me.btnClearDefintionFileName.Size = New System.Drawing.Size(95, 23)
        Me.btnClearDefintionFileName.TabIndex = 29
        Me.btnClearDefintionFileName.Text = "Clear Dfn"
        Me.btnClearDefintionFileName.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ToolTips.SetToolTip(Me.btnClearDefintionFileName, "Clear Definition load file path")
        Me.btnClearDefintionFileName.UseVisualStyleBackColor = True
        Me.btnClearDefintionFileName.Visible = False
        '
        'btnSetDefintionFileName
        '
        Me.btnSetDefintionFileName.Location = New System.Drawing.Point(373, 160)
        Me.btnSetDefintionFileName.Name = "btnSetDefintionFileName"
        Me.btnSetDefintionFileName.Size = New System.Drawing.Size(118, 23)
        Me.btnSetDefintionFileName.TabIndex = 30
        Me.btnSetDefintionFileName.Text = "Set Dfn"
        Me.btnSetDefintionFileName.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ToolTips.SetToolTip(Me.btnSetDefintionFileName, "Set Definition load file path")
        Me.btnSetDefintionFileName.UseVisualStyleBackColor = True
        Me.btnSetDefintionFileName.Visible = False
        '
        'btnSetLoadFileName
        '
        Me.btnSetLoadFileName.Location = New System.Drawing.Point(323, 131)
        Me.btnSetLoadFileName.Name = "btnSetLoadFileName"
        Me.btnSetLoadFileName.Size = New System.Drawing.Size(46, 23)
        Me.btnSetLoadFileName.TabIndex = 32
        Me.btnSetLoadFileName.Text = "Set"
        Me.btnSetLoadFileName.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ToolTips.SetToolTip(Me.btnSetLoadFileName, "Set Firmware load path")
        Me.btnSetLoadFileName.UseVisualStyleBackColor = True
        Me.btnSetLoadFileName.Visible = False
        '
        'btnClearLoadFileName
        '
        Me.btnClearLoadFileName.Location = New System.Drawing.Point(274, 131)
        Me.btnClearLoadFileName.Name = "btnClearLoadFileName"
        Me.btnClearLoadFileName.Size = New System.Drawing.Size(46, 23)
        Me.btnClearLoadFileName.TabIndex = 31
        Me.btnClearLoadFileName.Text = "Clear"
        Me.btnClearLoadFileName.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ToolTips.SetToolTip(Me.btnClearLoadFileName, "Clear Firmware Load Path")
        Me.btnClearLoadFileName.UseVisualStyleBackColor = True
        Me.btnClearLoadFileName.Visible = False
        '
        'lblDefinitionFileName
        '
        Me.lblDefinitionFileName.BackColor = System.Drawing.Color.White
        Me.lblDefinitionFileName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblDefinitionFileName.Location = New System.Drawing.Point(10, 160)
        Me.lblDefinitionFileName.Name = "lblDefinitionFileName"
        Me.lblDefinitionFileName.Size = New System.Drawing.Size(259, 23)
        Me.lblDefinitionFileName.TabIndex = 28
        Me.lblDefinitionFileName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTips.SetToolTip(Me.lblDefinitionFileName, "Definition file path")
        Me.lblDefinitionFileName.Visible = False
        '
        'DGV_PartNumbers
        '
        Me.DGV_PartNumbers.AllowUserToAddRows = False
        Me.DGV_PartNumbers.AllowUserToDeleteRows = False
        Me.DGV_PartNumbers.AllowUserToOrderColumns = True
        Me.DGV_PartNumbers.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_PartNumbers.Location = New System.Drawing.Point(7, 417)
        Me.DGV_PartNumbers.MultiSelect = False
        Me.DGV_PartNumbers.Name = "DGV_PartNumbers"
        Me.DGV_PartNumbers.ReadOnly = True
        Me.DGV_PartNumbers.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGV_PartNumbers.Size = New System.Drawing.Size(444, 238)
        Me.DGV_PartNumbers.TabIndex = 27
        Me.DGV_PartNumbers.Visible = False
        '
        'txtResponse
        '
        Me.txtResponse.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtResponse.Location = New System.Drawing.Point(497, 28)
        Me.txtResponse.Multiline = True
        Me.txtResponse.Name = "txtResponse"
        Me.txtResponse.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtResponse.Size = New System.Drawing.Size(223, 200)
        Me.txtResponse.TabIndex = 33
        Me.txtResponse.Visible = False
        '
        'RBSanyo
        '
        Me.RBSanyo.AutoSize = True
        Me.RBSanyo.Checked = True
        Me.RBSanyo.Location = New System.Drawing.Point(274, 231)
        Me.RBSanyo.Name = "RBSanyo"
        Me.RBSanyo.Size = New System.Drawing.Size(85, 17)
        Me.RBSanyo.TabIndex = 34
        Me.RBSanyo.TabStop = True
        Me.RBSanyo.Text = "NormalMode"
        Me.RBSanyo.UseVisualStyleBackColor = True
        Me.RBSanyo.Visible = False
        '
        'RBPanasonic
        '
        Me.RBPanasonic.AutoSize = True
        Me.RBPanasonic.Location = New System.Drawing.Point(358, 231)
        Me.RBPanasonic.Name = "RBPanasonic"
        Me.RBPanasonic.Size = New System.Drawing.Size(93, 17)
        Me.RBPanasonic.TabIndex = 35
        Me.RBPanasonic.Text = "UpgradeMode"
        Me.RBPanasonic.UseVisualStyleBackColor = True
        Me.RBPanasonic.Visible = False
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(498, 256)
        Me.Controls.Add(Me.txtResponse)
        Me.Controls.Add(Me.btnSetLoadFileName)
        Me.Controls.Add(Me.btnClearLoadFileName)
        Me.Controls.Add(Me.btnSetDefintionFileName)
        Me.Controls.Add(Me.btnClearDefintionFileName)
        Me.Controls.Add(Me.DGV_PartNumbers)
        Me.Controls.Add(Me.DGV_Old_Products)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.PnlStatus)
        Me.Controls.Add(Me.pnlWait)
        Me.Controls.Add(Me.BtnSetLoadMode)
        Me.Controls.Add(Me.SS_Status)
        Me.Controls.Add(Me.lblDate)
        Me.Controls.Add(Me.CboProducts)
        Me.Controls.Add(Me.BtnNewLoadFile)
        Me.Controls.Add(Me.DGV_Products)
        Me.Controls.Add(Me.BtnStart)
        Me.Controls.Add(Me.lblLoadFileName)
        Me.Controls.Add(Me.PBLoadProgress)
        Me.Controls.Add(Me.MenuStrpMain)
        Me.Controls.Add(Me.lblDefinitionFileName)
        Me.Controls.Add(Me.lblPath)
        Me.Controls.Add(Me.RBPanasonic)
        Me.Controls.Add(Me.RBSanyo)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrpMain
        Me.MinimumSize = New System.Drawing.Size(514, 294)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "LanneVo"
        Me.MenuStrpMain.ResumeLayout(False)
        Me.MenuStrpMain.PerformLayout()
        CType(Me.DGV_Products, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SS_Status.ResumeLayout(False)
        Me.SS_Status.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.DGV_Old_Products, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DGV_PartNumbers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#Region "declarations"
    Friend WithEvents MenuStrpMain As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SetupToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
#End Region
End Class
