<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmHD18SpotCheck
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmHD18SpotCheck))
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.btnPixelCorrection = New System.Windows.Forms.Button()
        Me.ssPixelCorrectionStatus = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLbl = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLblRsp = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatuslblrcv = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tmrWaitResp = New System.Windows.Forms.Timer(Me.components)
        Me.tmrProcessResponse = New System.Windows.Forms.Timer(Me.components)
        Me.ssPixelCorrectionStatus.SuspendLayout()
        Me.SuspendLayout()
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(410, 193)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(71, 32)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Close"
        '
        'TextBox1
        '
        Me.TextBox1.Enabled = False
        Me.TextBox1.Location = New System.Drawing.Point(12, 31)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(469, 146)
        Me.TextBox1.TabIndex = 1
        Me.TextBox1.Text = resources.GetString("TextBox1.Text")
        '
        'btnPixelCorrection
        '
        Me.btnPixelCorrection.Location = New System.Drawing.Point(121, 183)
        Me.btnPixelCorrection.Name = "btnPixelCorrection"
        Me.btnPixelCorrection.Size = New System.Drawing.Size(253, 42)
        Me.btnPixelCorrection.TabIndex = 2
        Me.btnPixelCorrection.Text = "Start Pixel Correction"
        Me.btnPixelCorrection.UseVisualStyleBackColor = True
        '
        'ssPixelCorrectionStatus
        '
        Me.ssPixelCorrectionStatus.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLbl, Me.ToolStripStatusLblRsp, Me.ToolStripStatuslblrcv})
        Me.ssPixelCorrectionStatus.Location = New System.Drawing.Point(0, 247)
        Me.ssPixelCorrectionStatus.Name = "ssPixelCorrectionStatus"
        Me.ssPixelCorrectionStatus.Size = New System.Drawing.Size(496, 22)
        Me.ssPixelCorrectionStatus.TabIndex = 3
        Me.ssPixelCorrectionStatus.Text = "StatusStrip1"
        '
        'ToolStripStatusLbl
        '
        Me.ToolStripStatusLbl.Name = "ToolStripStatusLbl"
        Me.ToolStripStatusLbl.Size = New System.Drawing.Size(0, 17)
        '
        'ToolStripStatusLblRsp
        '
        Me.ToolStripStatusLblRsp.Name = "ToolStripStatusLblRsp"
        Me.ToolStripStatusLblRsp.Size = New System.Drawing.Size(0, 17)
        '
        'ToolStripStatuslblrcv
        '
        Me.ToolStripStatuslblrcv.Name = "ToolStripStatuslblrcv"
        Me.ToolStripStatuslblrcv.Size = New System.Drawing.Size(0, 17)
        '
        'frmHD18SpotCheck
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(496, 269)
        Me.Controls.Add(Me.ssPixelCorrectionStatus)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.btnPixelCorrection)
        Me.Controls.Add(Me.TextBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmHD18SpotCheck"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "LanneVo: HD18 Pixel Correction Utility"
        Me.TopMost = True
        Me.ssPixelCorrectionStatus.ResumeLayout(False)
        Me.ssPixelCorrectionStatus.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents btnPixelCorrection As System.Windows.Forms.Button
    Friend WithEvents ssPixelCorrectionStatus As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLbl As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLblRsp As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatuslblrcv As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tmrWaitResp As System.Windows.Forms.Timer
    Friend WithEvents tmrProcessResponse As System.Windows.Forms.Timer

End Class
