' Switches a camera into serial load mode over the configured comm port, and records a timeout
' marker when a serial read times out. The click handler disables controls, opens the port, sends
' a load query, checks the reply and, if it qualifies, sends a set-mode command and checks that
' reply too. It then closes the port and re-enables controls. Replies are read from
' ModSettings.LastSerialResponse, which the timer handler overwrites with a timeout marker.
Imports System.IO.Ports
Imports System.Text
Imports System.IO
Imports System.Threading

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Controls disabled here are re-enabled either on an open failure or at the end, so every exit
    ''' after the port opens passes through the cleanup block.
    ''' </summary>
    Private Sub BtnSetLoadMode_Click(sender As System.Object, e As System.EventArgs) Handles BtnSetLoadMode.Click
        Me.BtnNewLoadFile.Enabled = False
        Me.HelpToolStripMenuItem.Enabled = False
        Me.FileToolStripMenuItem.Enabled = False
        Me.tmrProcess.Enabled = False

        Me.SS_Status.Items(0).Text = "Open Camera Communication"
        Me.SS_Status.Refresh()

        Try
            ' SerialPort throws if PortName is changed while the port is open, so an open port is
            ' closed before it is reconfigured.
            If Me.SerialPortLoad.IsOpen Then Me.SerialPortLoad.Close()
            Me.SerialPortLoad.DataBits = 8
            Me.SerialPortLoad.Parity = IO.Ports.Parity.None
            Me.SerialPortLoad.StopBits = IO.Ports.StopBits.One
            Me.SerialPortLoad.BaudRate = 9600

            'actual set comm port
            Me.SerialPortLoad.PortName = ModSettings.CommPort

            Me.SerialPortLoad.RtsEnable = False
            Me.SerialPortLoad.DtrEnable = False
            Me.SerialPortLoad.Handshake = IO.Ports.Handshake.None
            ' Code page 1252 maps each byte value to one character, so raw bytes pass through the
            ' string encoding unchanged.
            Me.SerialPortLoad.Encoding = System.Text.Encoding.GetEncoding(1252)
            Me.SerialPortLoad.Open()          'open serial Port'
            ' bCommPortSelectError records whether this open attempt succeeded.
            bCommPortSelectError = False
        Catch ex As Exception
            MsgBox("Open serial communications failed. Error: " & ex.Message, MsgBoxStyle.Critical, "LanneVo-Set Load Mode")
            bCommPortSelectError = True
            ' The buttons and menus disabled above are given back before leaving.
            Me.BtnNewLoadFile.Enabled = True
            Me.HelpToolStripMenuItem.Enabled = True
            Me.FileToolStripMenuItem.Enabled = True
            Exit Sub
        End Try

        Me.SS_Status.Items(0).Text = "Send Serial Load Query"
        Me.SS_Status.Refresh()

        If SendHexData("89090800ff") Then
            If Receive_ASCII_HEX_Data("Wait Serial Load Query Resp") Then

                ' An empty reply means the query got no answer; replies that are present but
                ' unqualified skip straight to cleanup.
                If ModSettings.LastSerialResponse.Length > 0 Then

                    ' Replies are hex text, two characters per byte, so Substring(4, 2) is the
                    ' third byte; for "905003FF" it gives "03", which selects the set-mode step.
                    If ModSettings.LastSerialResponse.Length > 6 AndAlso ModSettings.LastSerialResponse.Substring(4, 2) = "03" Then

                        Me.SS_Status.Items(0).Text = "Set Serial Load Mode"
                        Me.SS_Status.Refresh()
                        If SendHexData("8901080002ff") Then
                            If Receive_ASCII_HEX_Data("Wait Serial Load Set Resp") Then

                                ' Length above 9 guarantees characters 8 and 9, the fifth byte,
                                ' exist before they are read.
                                If ModSettings.LastSerialResponse.Length > 9 Then
                                    ' Success needs the second byte to be 41 or 42 and the fifth
                                    ' to be 51 or 52, for example "9041FFFF51".
                                    If (ModSettings.LastSerialResponse.Substring(2, 2) = "41" Or ModSettings.LastSerialResponse.Substring(2, 2) = "42") And (ModSettings.LastSerialResponse.Substring(8, 2) = "51" Or ModSettings.LastSerialResponse.Substring(8, 2) = "52") Then
                                        MsgBox("This CeilingView Camera Ready. Cycle camera power, select serial bootload file, the click start", MsgBoxStyle.Exclamation, "LanneVo-Set Load Mode")
                                        ' The button is hidden only after an accepted set-mode
                                        ' reply.
                                        Me.BtnSetLoadMode.Visible = False
                                    End If
                                Else
                                    MsgBox("No or invalid response.", MsgBoxStyle.Exclamation, "LanneVo-Set Load Mode")
                                End If

                            End If

                        End If

                    End If

                Else
                    MsgBox("No response to Load Query. The Serial Loader not supported or already in Serial Loader Mode", MsgBoxStyle.Exclamation, "LanneVo-Set Load Mode")
                End If

            End If

        End If

        ' The port is closed and disposed only if open; failures here are reported but do not stop
        ' the controls from being restored.
        Try
            If Me.SerialPortLoad.IsOpen Then
                Me.SerialPortLoad.Close()
                Me.SerialPortLoad.Dispose()
            End If
        Catch ex As Exception
            MsgBox("Serial port unavailable. " & ex.Message, MsgBoxStyle.Exclamation, "LanneVo-Set Load Mode")
        End Try
        Me.BtnSetLoadMode.Enabled = True
        Me.CboProducts.Enabled = True
        Me.BtnNewLoadFile.Enabled = True
        Me.HelpToolStripMenuItem.Enabled = True
        Me.FileToolStripMenuItem.Enabled = True
    End Sub


    ''' <summary>
    ''' An index of -1 means no product row is selected, which gives the "TIMEOUT(CR)" marker;
    ''' otherwise the fifth cell decides: FPGA products get that marker, others get "0" followed by
    ''' TIMEOUT.
    ''' </summary>
    Private Sub TmrReceive_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TmrReceive.Tick

        If nProductLoadSelectIndex > -1 Then

            If Not DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).FormattedValue.ToString().ToUpper().Contains("FPGA") Then

                ModSettings.LastSerialResponse = "0" + TIMEOUT.ToString()

            Else

                ModSettings.LastSerialResponse = "TIMEOUT(CR)"

            End If

        Else

            ModSettings.LastSerialResponse = "TIMEOUT(CR)"

        End If


        Me.SS_Status.Items(0).Text = "Read Timeout."
        Me.SS_Status.Refresh()
    End Sub

End Class
