<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInstructions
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInstructions))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.SS_Status = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatuslbl_BaudRate = New System.Windows.Forms.ToolStripStatusLabel
        Me.DGV_Instructions = New System.Windows.Forms.DataGridView
        Me.txtUserInstructions = New System.Windows.Forms.TextBox
        Me.lblProduct = New System.Windows.Forms.Label
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.txtPartNumbers = New System.Windows.Forms.TextBox
        Me.lblPartNumbers = New System.Windows.Forms.Label
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SS_Status.SuspendLayout()
        CType(Me.DGV_Instructions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 5.960265!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 94.03973!))
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(467, 583)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(67, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(6, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(58, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Close"
        '
        'SS_Status
        '
        Me.SS_Status.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatuslbl_BaudRate})
        Me.SS_Status.Location = New System.Drawing.Point(0, 625)
        Me.SS_Status.Name = "SS_Status"
        Me.SS_Status.Size = New System.Drawing.Size(546, 22)
        Me.SS_Status.TabIndex = 2
        Me.SS_Status.Text = "StatusStrip1"
        '
        'ToolStripStatuslbl_BaudRate
        '
        Me.ToolStripStatuslbl_BaudRate.Name = "ToolStripStatuslbl_BaudRate"
        Me.ToolStripStatuslbl_BaudRate.Size = New System.Drawing.Size(67, 17)
        Me.ToolStripStatuslbl_BaudRate.Text = "19200,8,N,1"
        '
        'DGV_Instructions
        '
        Me.DGV_Instructions.AllowUserToAddRows = False
        Me.DGV_Instructions.AllowUserToDeleteRows = False
        Me.DGV_Instructions.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_Instructions.Location = New System.Drawing.Point(11, 666)
        Me.DGV_Instructions.Name = "DGV_Instructions"
        Me.DGV_Instructions.ReadOnly = True
        Me.DGV_Instructions.Size = New System.Drawing.Size(517, 225)
        Me.DGV_Instructions.TabIndex = 3
        '
        'txtUserInstructions
        '
        Me.txtUserInstructions.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUserInstructions.Location = New System.Drawing.Point(11, 347)
        Me.txtUserInstructions.Multiline = True
        Me.txtUserInstructions.Name = "txtUserInstructions"
        Me.txtUserInstructions.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtUserInstructions.Size = New System.Drawing.Size(518, 224)
        Me.txtUserInstructions.TabIndex = 4
        '
        'lblProduct
        '
        Me.lblProduct.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProduct.Location = New System.Drawing.Point(11, 306)
        Me.lblProduct.Name = "lblProduct"
        Me.lblProduct.Size = New System.Drawing.Size(518, 38)
        Me.lblProduct.TabIndex = 5
        Me.lblProduct.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TextBox1
        '
        Me.TextBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox1.Location = New System.Drawing.Point(16, 12)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TextBox1.Size = New System.Drawing.Size(518, 282)
        Me.TextBox1.TabIndex = 6
        Me.TextBox1.Text = resources.GetString("TextBox1.Text")
        '
        'txtPartNumbers
        '
        Me.txtPartNumbers.Location = New System.Drawing.Point(67, 578)
        Me.txtPartNumbers.Multiline = True
        Me.txtPartNumbers.Name = "txtPartNumbers"
        Me.txtPartNumbers.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtPartNumbers.Size = New System.Drawing.Size(400, 34)
        Me.txtPartNumbers.TabIndex = 7
        '
        'lblPartNumbers
        '
        Me.lblPartNumbers.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPartNumbers.Location = New System.Drawing.Point(8, 579)
        Me.lblPartNumbers.Name = "lblPartNumbers"
        Me.lblPartNumbers.Size = New System.Drawing.Size(61, 42)
        Me.lblPartNumbers.TabIndex = 8
        Me.lblPartNumbers.Text = "Part Numbers"
        '
        'frmInstructions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(546, 647)
        Me.Controls.Add(Me.lblPartNumbers)
        Me.Controls.Add(Me.txtPartNumbers)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.lblProduct)
        Me.Controls.Add(Me.txtUserInstructions)
        Me.Controls.Add(Me.DGV_Instructions)
        Me.Controls.Add(Me.SS_Status)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmInstructions"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "LanneVo Instructions"
        Me.TopMost = True
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.SS_Status.ResumeLayout(False)
        Me.SS_Status.PerformLayout()
        CType(Me.DGV_Instructions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents SS_Status As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatuslbl_BaudRate As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents DGV_Instructions As System.Windows.Forms.DataGridView
    Friend WithEvents txtUserInstructions As System.Windows.Forms.TextBox
    Friend WithEvents lblProduct As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents txtPartNumbers As System.Windows.Forms.TextBox
    Friend WithEvents lblPartNumbers As System.Windows.Forms.Label
End Class
