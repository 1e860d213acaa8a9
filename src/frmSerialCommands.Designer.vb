<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSerialCommands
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSerialCommands))
        Me.BtnSendData = New System.Windows.Forms.Button()
        Me.GrpSerialCommands = New System.Windows.Forms.GroupBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cBoxDeviceInq = New System.Windows.Forms.CheckBox()
        Me.rBtnSonyDeviceInq = New System.Windows.Forms.RadioButton()
        Me.rBoxEvvivelInq = New System.Windows.Forms.RadioButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtModelID = New System.Windows.Forms.TextBox()
        Me.txtManufacturerID = New System.Windows.Forms.TextBox()
        Me.RbtnSonyVisca = New System.Windows.Forms.RadioButton()
        Me.cBoxSetCamType = New System.Windows.Forms.CheckBox()
        Me.RbtnCustomVisca = New System.Windows.Forms.RadioButton()
        Me.RbtnSonyHD1 = New System.Windows.Forms.RadioButton()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.rBtnASCIIconversion = New System.Windows.Forms.RadioButton()
        Me.rBtnNativeResp = New System.Windows.Forms.RadioButton()
        Me.BtnClose = New System.Windows.Forms.Button()
        Me.StatusStripSerialCommand = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLblSendStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.txtReceiveData = New System.Windows.Forms.TextBox()
        Me.cboCommandDescription = New System.Windows.Forms.ComboBox()
        Me.txtSendCommand = New System.Windows.Forms.TextBox()
        Me.btnRemove = New System.Windows.Forms.Button()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnUpdate = New System.Windows.Forms.Button()
        Me.DGV_SerialCommands = New System.Windows.Forms.DataGridView()
        Me.ToolTipSerialCommand = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnNewCancel = New System.Windows.Forms.Button()
        Me.lblCommand = New System.Windows.Forms.Label()
        Me.DGV_OldSerialCommands = New System.Windows.Forms.DataGridView()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.GrpSerialCommands.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.StatusStripSerialCommand.SuspendLayout()
        CType(Me.DGV_SerialCommands, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DGV_OldSerialCommands, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BtnSendData
        '
        Me.BtnSendData.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnSendData.Enabled = False
        Me.BtnSendData.Location = New System.Drawing.Point(391, 150)
        Me.BtnSendData.Name = "BtnSendData"
        Me.BtnSendData.Size = New System.Drawing.Size(68, 48)
        Me.BtnSendData.TabIndex = 2
        Me.BtnSendData.Text = "Send"
        Me.ToolTipSerialCommand.SetToolTip(Me.BtnSendData, "Send command to serial device")
        Me.BtnSendData.UseVisualStyleBackColor = True
        '
        'GrpSerialCommands
        '
        Me.GrpSerialCommands.Controls.Add(Me.GroupBox1)
        Me.GrpSerialCommands.Controls.Add(Me.GroupBox2)
        Me.GrpSerialCommands.Location = New System.Drawing.Point(16, 3)
        Me.GrpSerialCommands.Name = "GrpSerialCommands"
        Me.GrpSerialCommands.Size = New System.Drawing.Size(443, 102)
        Me.GrpSerialCommands.TabIndex = 3
        Me.GrpSerialCommands.TabStop = False
        Me.GrpSerialCommands.Text = " Serial Commands "
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cBoxDeviceInq)
        Me.GroupBox1.Controls.Add(Me.rBtnSonyDeviceInq)
        Me.GroupBox1.Controls.Add(Me.rBoxEvvivelInq)
        Me.GroupBox1.Location = New System.Drawing.Point(7, 57)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(429, 36)
        Me.GroupBox1.TabIndex = 6
        Me.GroupBox1.TabStop = False
        '
        'cBoxDeviceInq
        '
        Me.cBoxDeviceInq.AutoSize = True
        Me.cBoxDeviceInq.Location = New System.Drawing.Point(7, 9)
        Me.cBoxDeviceInq.Name = "cBoxDeviceInq"
        Me.cBoxDeviceInq.Size = New System.Drawing.Size(94, 17)
        Me.cBoxDeviceInq.TabIndex = 5
        Me.cBoxDeviceInq.Text = "Device Inquiry"
        Me.ToolTipSerialCommand.SetToolTip(Me.cBoxDeviceInq, "Device Inquiry command")
        Me.cBoxDeviceInq.UseVisualStyleBackColor = True
        '
        'rBtnSonyDeviceInq
        '
        Me.rBtnSonyDeviceInq.AutoSize = True
        Me.rBtnSonyDeviceInq.Checked = True
        Me.rBtnSonyDeviceInq.Location = New System.Drawing.Point(145, 9)
        Me.rBtnSonyDeviceInq.Name = "rBtnSonyDeviceInq"
        Me.rBtnSonyDeviceInq.Size = New System.Drawing.Size(104, 17)
        Me.rBtnSonyDeviceInq.TabIndex = 6
        Me.rBtnSonyDeviceInq.TabStop = True
        Me.rBtnSonyDeviceInq.Text = "Sony Compatible"
        Me.ToolTipSerialCommand.SetToolTip(Me.rBtnSonyDeviceInq, "Standard Sony type device inquiry response ")
        Me.rBtnSonyDeviceInq.UseVisualStyleBackColor = True
        '
        'rBoxEvvivelInq
        '
        Me.rBoxEvvivelInq.AutoSize = True
        Me.rBoxEvvivelInq.Location = New System.Drawing.Point(273, 9)
        Me.rBoxEvvivelInq.Name = "rBoxEvvivelInq"
        Me.rBoxEvvivelInq.Size = New System.Drawing.Size(96, 17)
        Me.rBoxEvvivelInq.TabIndex = 7
        Me.rBoxEvvivelInq.Text = "Evvivel Version"
        Me.ToolTipSerialCommand.SetToolTip(Me.rBoxEvvivelInq, "Evvivel software verison response")
        Me.rBoxEvvivelInq.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.txtModelID)
        Me.GroupBox2.Controls.Add(Me.txtManufacturerID)
        Me.GroupBox2.Controls.Add(Me.RbtnSonyVisca)
        Me.GroupBox2.Controls.Add(Me.cBoxSetCamType)
        Me.GroupBox2.Controls.Add(Me.RbtnCustomVisca)
        Me.GroupBox2.Controls.Add(Me.RbtnSonyHD1)
        Me.GroupBox2.Location = New System.Drawing.Point(8, 19)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(429, 32)
        Me.GroupBox2.TabIndex = 7
        Me.GroupBox2.TabStop = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(319, 38)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(39, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Model:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(219, 38)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(73, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Manufacturer:"
        '
        'txtModelID
        '
        Me.txtModelID.Location = New System.Drawing.Point(355, 34)
        Me.txtModelID.MaxLength = 4
        Me.txtModelID.Name = "txtModelID"
        Me.txtModelID.ReadOnly = True
        Me.txtModelID.Size = New System.Drawing.Size(35, 20)
        Me.txtModelID.TabIndex = 6
        Me.txtModelID.Text = "0000"
        Me.txtModelID.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ToolTipSerialCommand.SetToolTip(Me.txtModelID, "Model  0504-HD1")
        '
        'txtManufacturerID
        '
        Me.txtManufacturerID.Location = New System.Drawing.Point(291, 34)
        Me.txtManufacturerID.MaxLength = 2
        Me.txtManufacturerID.Name = "txtManufacturerID"
        Me.txtManufacturerID.ReadOnly = True
        Me.txtManufacturerID.Size = New System.Drawing.Size(22, 20)
        Me.txtManufacturerID.TabIndex = 5
        Me.txtManufacturerID.Text = "00"
        Me.txtManufacturerID.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ToolTipSerialCommand.SetToolTip(Me.txtManufacturerID, "Manufacturer ID 10-EVI, 01-BRV, 20-HBRC")
        '
        'RbtnSonyVisca
        '
        Me.RbtnSonyVisca.AutoSize = True
        Me.RbtnSonyVisca.Location = New System.Drawing.Point(272, 11)
        Me.RbtnSonyVisca.Name = "RbtnSonyVisca"
        Me.RbtnSonyVisca.Size = New System.Drawing.Size(106, 17)
        Me.RbtnSonyVisca.TabIndex = 4
        Me.RbtnSonyVisca.Text = "Visca Compatible"
        Me.ToolTipSerialCommand.SetToolTip(Me.RbtnSonyVisca, "Set HD1 model response for device inquiry command")
        Me.RbtnSonyVisca.UseVisualStyleBackColor = True
        '
        'cBoxSetCamType
        '
        Me.cBoxSetCamType.AutoSize = True
        Me.cBoxSetCamType.Location = New System.Drawing.Point(6, 11)
        Me.cBoxSetCamType.Name = "cBoxSetCamType"
        Me.cBoxSetCamType.Size = New System.Drawing.Size(132, 17)
        Me.cBoxSetCamType.TabIndex = 3
        Me.cBoxSetCamType.Text = "Override Camera Type"
        Me.ToolTipSerialCommand.SetToolTip(Me.cBoxSetCamType, "Override device inquiry command")
        Me.cBoxSetCamType.UseVisualStyleBackColor = True
        '
        'RbtnCustomVisca
        '
        Me.RbtnCustomVisca.AutoSize = True
        Me.RbtnCustomVisca.Location = New System.Drawing.Point(144, 36)
        Me.RbtnCustomVisca.Name = "RbtnCustomVisca"
        Me.RbtnCustomVisca.Size = New System.Drawing.Size(60, 17)
        Me.RbtnCustomVisca.TabIndex = 2
        Me.RbtnCustomVisca.Tag = " "
        Me.RbtnCustomVisca.Text = "Custom"
        Me.ToolTipSerialCommand.SetToolTip(Me.RbtnCustomVisca, "set null model ID for device inquiry command")
        Me.RbtnCustomVisca.UseVisualStyleBackColor = True
        '
        'RbtnSonyHD1
        '
        Me.RbtnSonyHD1.AutoSize = True
        Me.RbtnSonyHD1.Checked = True
        Me.RbtnSonyHD1.Location = New System.Drawing.Point(144, 11)
        Me.RbtnSonyHD1.Name = "RbtnSonyHD1"
        Me.RbtnSonyHD1.Size = New System.Drawing.Size(122, 17)
        Me.RbtnSonyHD1.TabIndex = 1
        Me.RbtnSonyHD1.TabStop = True
        Me.RbtnSonyHD1.Text = "EVI-HD1 Compatible"
        Me.ToolTipSerialCommand.SetToolTip(Me.RbtnSonyHD1, "Set HD1 model response for device inquiry command")
        Me.RbtnSonyHD1.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.Controls.Add(Me.Label2)
        Me.GroupBox3.Controls.Add(Me.rBtnASCIIconversion)
        Me.GroupBox3.Controls.Add(Me.rBtnNativeResp)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 368)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(327, 36)
        Me.GroupBox3.TabIndex = 6
        Me.GroupBox3.TabStop = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 13)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(84, 13)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Response mode"
        '
        'rBtnASCIIconversion
        '
        Me.rBtnASCIIconversion.AutoSize = True
        Me.rBtnASCIIconversion.Location = New System.Drawing.Point(206, 11)
        Me.rBtnASCIIconversion.Name = "rBtnASCIIconversion"
        Me.rBtnASCIIconversion.Size = New System.Drawing.Size(108, 17)
        Me.rBtnASCIIconversion.TabIndex = 6
        Me.rBtnASCIIconversion.Text = "ASCII Conversion"
        Me.ToolTipSerialCommand.SetToolTip(Me.rBtnASCIIconversion, "Response displays includes convertible hex charcters")
        Me.rBtnASCIIconversion.UseVisualStyleBackColor = True
        '
        'rBtnNativeResp
        '
        Me.rBtnNativeResp.AutoSize = True
        Me.rBtnNativeResp.Checked = True
        Me.rBtnNativeResp.Location = New System.Drawing.Point(98, 11)
        Me.rBtnNativeResp.Name = "rBtnNativeResp"
        Me.rBtnNativeResp.Size = New System.Drawing.Size(102, 17)
        Me.rBtnNativeResp.TabIndex = 5
        Me.rBtnNativeResp.TabStop = True
        Me.rBtnNativeResp.Text = "Native response"
        Me.ToolTipSerialCommand.SetToolTip(Me.rBtnNativeResp, "Response as received from external device")
        Me.rBtnNativeResp.UseVisualStyleBackColor = True
        '
        'BtnClose
        '
        Me.BtnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnClose.Location = New System.Drawing.Point(371, 377)
        Me.BtnClose.Name = "BtnClose"
        Me.BtnClose.Size = New System.Drawing.Size(88, 23)
        Me.BtnClose.TabIndex = 4
        Me.BtnClose.Text = "Close"
        Me.ToolTipSerialCommand.SetToolTip(Me.BtnClose, "Close Serial command form")
        Me.BtnClose.UseVisualStyleBackColor = True
        '
        'StatusStripSerialCommand
        '
        Me.StatusStripSerialCommand.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLblSendStatus})
        Me.StatusStripSerialCommand.Location = New System.Drawing.Point(0, 407)
        Me.StatusStripSerialCommand.Name = "StatusStripSerialCommand"
        Me.StatusStripSerialCommand.Size = New System.Drawing.Size(472, 22)
        Me.StatusStripSerialCommand.TabIndex = 5
        Me.StatusStripSerialCommand.Text = "StatusStrip1"
        '
        'ToolStripStatusLblSendStatus
        '
        Me.ToolStripStatusLblSendStatus.Name = "ToolStripStatusLblSendStatus"
        Me.ToolStripStatusLblSendStatus.Size = New System.Drawing.Size(0, 17)
        '
        'txtReceiveData
        '
        Me.txtReceiveData.AcceptsReturn = True
        Me.txtReceiveData.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtReceiveData.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.txtReceiveData.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtReceiveData.Location = New System.Drawing.Point(12, 229)
        Me.txtReceiveData.Multiline = True
        Me.txtReceiveData.Name = "txtReceiveData"
        Me.txtReceiveData.ReadOnly = True
        Me.txtReceiveData.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtReceiveData.Size = New System.Drawing.Size(447, 133)
        Me.txtReceiveData.TabIndex = 6
        Me.ToolTipSerialCommand.SetToolTip(Me.txtReceiveData, "Serial command response window")
        '
        'cboCommandDescription
        '
        Me.cboCommandDescription.AllowDrop = True
        Me.cboCommandDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboCommandDescription.FormattingEnabled = True
        Me.cboCommandDescription.Location = New System.Drawing.Point(76, 150)
        Me.cboCommandDescription.Name = "cboCommandDescription"
        Me.cboCommandDescription.Size = New System.Drawing.Size(307, 23)
        Me.cboCommandDescription.TabIndex = 7
        Me.ToolTipSerialCommand.SetToolTip(Me.cboCommandDescription, "Serial command description")
        '
        'txtSendCommand
        '
        Me.txtSendCommand.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSendCommand.Location = New System.Drawing.Point(76, 176)
        Me.txtSendCommand.Name = "txtSendCommand"
        Me.txtSendCommand.Size = New System.Drawing.Size(307, 21)
        Me.txtSendCommand.TabIndex = 9
        Me.ToolTipSerialCommand.SetToolTip(Me.txtSendCommand, "Serial command")
        '
        'btnRemove
        '
        Me.btnRemove.Location = New System.Drawing.Point(316, 200)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(66, 23)
        Me.btnRemove.TabIndex = 10
        Me.btnRemove.Text = "Remove"
        Me.ToolTipSerialCommand.SetToolTip(Me.btnRemove, "Remove current serial command from saved list")
        Me.btnRemove.UseVisualStyleBackColor = True
        Me.btnRemove.Visible = False
        '
        'btnAdd
        '
        Me.btnAdd.Location = New System.Drawing.Point(236, 200)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(66, 23)
        Me.btnAdd.TabIndex = 11
        Me.btnAdd.Text = "Add"
        Me.ToolTipSerialCommand.SetToolTip(Me.btnAdd, "Add new command to saved serial list")
        Me.btnAdd.UseVisualStyleBackColor = True
        Me.btnAdd.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 154)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(60, 13)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "Description"
        '
        'btnUpdate
        '
        Me.btnUpdate.Location = New System.Drawing.Point(76, 200)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Size = New System.Drawing.Size(66, 23)
        Me.btnUpdate.TabIndex = 13
        Me.btnUpdate.Text = "Update"
        Me.ToolTipSerialCommand.SetToolTip(Me.btnUpdate, "Update current serial command in saved list")
        Me.btnUpdate.UseVisualStyleBackColor = True
        Me.btnUpdate.Visible = False
        '
        'DGV_SerialCommands
        '
        Me.DGV_SerialCommands.AllowUserToAddRows = False
        Me.DGV_SerialCommands.AllowUserToDeleteRows = False
        Me.DGV_SerialCommands.AllowUserToOrderColumns = True
        Me.DGV_SerialCommands.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_SerialCommands.Location = New System.Drawing.Point(667, 34)
        Me.DGV_SerialCommands.MultiSelect = False
        Me.DGV_SerialCommands.Name = "DGV_SerialCommands"
        Me.DGV_SerialCommands.ReadOnly = True
        Me.DGV_SerialCommands.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGV_SerialCommands.Size = New System.Drawing.Size(444, 238)
        Me.DGV_SerialCommands.TabIndex = 14
        Me.DGV_SerialCommands.Visible = False
        '
        'btnNewCancel
        '
        Me.btnNewCancel.Location = New System.Drawing.Point(156, 200)
        Me.btnNewCancel.Name = "btnNewCancel"
        Me.btnNewCancel.Size = New System.Drawing.Size(66, 23)
        Me.btnNewCancel.TabIndex = 17
        Me.btnNewCancel.Text = "Cancel"
        Me.ToolTipSerialCommand.SetToolTip(Me.btnNewCancel, "Add new command to saved serial list")
        Me.btnNewCancel.UseVisualStyleBackColor = True
        Me.btnNewCancel.Visible = False
        '
        'lblCommand
        '
        Me.lblCommand.AutoSize = True
        Me.lblCommand.Location = New System.Drawing.Point(10, 179)
        Me.lblCommand.Name = "lblCommand"
        Me.lblCommand.Size = New System.Drawing.Size(54, 13)
        Me.lblCommand.TabIndex = 15
        Me.lblCommand.Text = "Command"
        '
        'DGV_OldSerialCommands
        '
        Me.DGV_OldSerialCommands.AllowUserToAddRows = False
        Me.DGV_OldSerialCommands.AllowUserToDeleteRows = False
        Me.DGV_OldSerialCommands.AllowUserToOrderColumns = True
        Me.DGV_OldSerialCommands.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_OldSerialCommands.Location = New System.Drawing.Point(667, 12)
        Me.DGV_OldSerialCommands.MultiSelect = False
        Me.DGV_OldSerialCommands.Name = "DGV_OldSerialCommands"
        Me.DGV_OldSerialCommands.ReadOnly = True
        Me.DGV_OldSerialCommands.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGV_OldSerialCommands.Size = New System.Drawing.Size(444, 238)
        Me.DGV_OldSerialCommands.TabIndex = 16
        Me.DGV_OldSerialCommands.Visible = False
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(61, 4)
        '
        'frmSerialCommands
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(472, 429)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.btnNewCancel)
        Me.Controls.Add(Me.txtReceiveData)
        Me.Controls.Add(Me.lblCommand)
        Me.Controls.Add(Me.StatusStripSerialCommand)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cboCommandDescription)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.btnUpdate)
        Me.Controls.Add(Me.btnRemove)
        Me.Controls.Add(Me.txtSendCommand)
        Me.Controls.Add(Me.GrpSerialCommands)
        Me.Controls.Add(Me.DGV_OldSerialCommands)
        Me.Controls.Add(Me.DGV_SerialCommands)
        Me.Controls.Add(Me.BtnSendData)
        Me.Controls.Add(Me.BtnClose)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(488, 398)
        Me.Name = "frmSerialCommands"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "LanneVo:  Send Serial Commands"
        Me.GrpSerialCommands.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.StatusStripSerialCommand.ResumeLayout(False)
        Me.StatusStripSerialCommand.PerformLayout()
        CType(Me.DGV_SerialCommands, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DGV_OldSerialCommands, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BtnSendData As System.Windows.Forms.Button
    Friend WithEvents GrpSerialCommands As System.Windows.Forms.GroupBox
    Friend WithEvents cBoxSetCamType As System.Windows.Forms.CheckBox
    Friend WithEvents RbtnCustomVisca As System.Windows.Forms.RadioButton
    Friend WithEvents RbtnSonyHD1 As System.Windows.Forms.RadioButton
    Friend WithEvents BtnClose As System.Windows.Forms.Button
    Friend WithEvents StatusStripSerialCommand As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLblSendStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents rBtnSonyDeviceInq As System.Windows.Forms.RadioButton
    Friend WithEvents cBoxDeviceInq As System.Windows.Forms.CheckBox
    Friend WithEvents rBoxEvvivelInq As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents txtReceiveData As System.Windows.Forms.TextBox
    Friend WithEvents rBtnASCIIconversion As System.Windows.Forms.RadioButton
    Friend WithEvents rBtnNativeResp As System.Windows.Forms.RadioButton
    Friend WithEvents cboCommandDescription As System.Windows.Forms.ComboBox
    Friend WithEvents txtSendCommand As System.Windows.Forms.TextBox
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    Friend WithEvents DGV_SerialCommands As System.Windows.Forms.DataGridView
    Friend WithEvents ToolTipSerialCommand As System.Windows.Forms.ToolTip
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblCommand As System.Windows.Forms.Label
    Friend WithEvents DGV_OldSerialCommands As System.Windows.Forms.DataGridView
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents btnNewCancel As System.Windows.Forms.Button
    Friend WithEvents txtModelID As System.Windows.Forms.TextBox
    Friend WithEvents txtManufacturerID As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents RbtnSonyVisca As System.Windows.Forms.RadioButton
End Class
