Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InstructionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PBLoadProgress As System.Windows.Forms.ProgressBar
    Friend WithEvents OpenLoadFileDlg As System.Windows.Forms.OpenFileDialog
    Friend WithEvents lblLoadFileName As System.Windows.Forms.Label
    Friend WithEvents BtnStart As System.Windows.Forms.Button
    Friend WithEvents DGV_Products As System.Windows.Forms.DataGridView
    Friend WithEvents BtnNewLoadFile As System.Windows.Forms.Button
    Friend WithEvents CboProducts As System.Windows.Forms.ComboBox
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents SerialPortLoad As System.IO.Ports.SerialPort
    Friend WithEvents tmrSend As System.Windows.Forms.Timer
    Friend WithEvents tmrProcess As System.Windows.Forms.Timer
    Friend WithEvents lblPath As System.Windows.Forms.Label
    Friend WithEvents SS_Status As System.Windows.Forms.StatusStrip
    Friend WithEvents TSS_Status As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TSS_ElapsTime As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents BtnSetLoadMode As System.Windows.Forms.Button
    Friend WithEvents pnlWait As System.Windows.Forms.Panel
    Friend WithEvents PnlStatus As System.Windows.Forms.Panel
    Private WithEvents TmrReceive As System.Windows.Forms.Timer
    Friend WithEvents ResetProductsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents rbtnCamera As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnControl As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents MigrateProductsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DGV_Old_Products As System.Windows.Forms.DataGridView
    Friend WithEvents CommandModeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolTips As System.Windows.Forms.ToolTip
    Friend WithEvents rbtnAudio As System.Windows.Forms.RadioButton
    Friend WithEvents tmr_TiResponse As System.Windows.Forms.Timer
    Friend WithEvents tmrFPGA_BlockWrite As System.Windows.Forms.Timer
    Friend WithEvents rBbtnPartNo As System.Windows.Forms.RadioButton
    Friend WithEvents CboPartNumbers As System.Windows.Forms.ComboBox
    Friend WithEvents DGV_PartNumbers As System.Windows.Forms.DataGridView
    Friend WithEvents rBbtnDiscontinued As System.Windows.Forms.RadioButton
    Friend WithEvents lblDefinitionFileName As System.Windows.Forms.Label
    Friend WithEvents btnClearDefintionFileName As System.Windows.Forms.Button
    Friend WithEvents btnSetDefintionFileName As System.Windows.Forms.Button
    Friend WithEvents btnSetLoadFileName As System.Windows.Forms.Button
    Friend WithEvents btnClearLoadFileName As System.Windows.Forms.Button
    Friend WithEvents txtResponse As System.Windows.Forms.TextBox
    Friend WithEvents RBSanyo As System.Windows.Forms.RadioButton
    Friend WithEvents RBPanasonic As System.Windows.Forms.RadioButton
    Friend WithEvents AdvancedToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
