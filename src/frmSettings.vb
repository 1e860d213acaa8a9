''' <summary>
''' Port selection dialog: lists the serial ports of this machine, a port name can also be typed.
''' </summary>
Public Class frmSettings
    Inherits System.Windows.Forms.Form

    Friend WithEvents cboComPort As System.Windows.Forms.ComboBox
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents lblComPort As System.Windows.Forms.Label

    ''' <summary>
    ''' The port list is filled once here, so ports attached later show only in a new form.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property comPort As String
        Get
            ' Trimmed; DropDown style lets the text name a port absent from the list.
            Return cboComPort.Text.Trim
        End Get
        Set(ByVal value As String)
            cboComPort.Text = value
        End Set
    End Property

    Private Sub InitializeComponent()
        Me.lblComPort = New System.Windows.Forms.Label
        Me.cboComPort = New System.Windows.Forms.ComboBox
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.SuspendLayout()
        Me.lblComPort.Location = New System.Drawing.Point(12, 15)
        Me.lblComPort.Size = New System.Drawing.Size(70, 21)
        Me.lblComPort.Text = "Serial port"
        Me.cboComPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        Me.cboComPort.Location = New System.Drawing.Point(88, 12)
        Me.cboComPort.Name = "cboComPort"
        Me.cboComPort.Size = New System.Drawing.Size(160, 21)
        Me.cboComPort.Items.AddRange(System.IO.Ports.SerialPort.GetPortNames())
        Me.OK_Button.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OK_Button.Location = New System.Drawing.Point(88, 48)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(75, 23)
        Me.OK_Button.Text = "OK"
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(173, 48)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(75, 23)
        Me.Cancel_Button.Text = "Cancel"
        Me.AcceptButton = Me.OK_Button
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(262, 84)
        Me.Controls.Add(Me.lblComPort)
        Me.Controls.Add(Me.cboComPort)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Cancel_Button)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSettings"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "LanneVo-Setup"
        Me.ResumeLayout(False)
    End Sub

End Class
