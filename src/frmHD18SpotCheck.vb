Option Strict On
Option Explicit On

Public Class frmHD18SpotCheck
    'command strings: HEX FORMAT
    Private nSequenceID As Integer = 0
    Private sResponseData As String = ""
    ''' <summary>
    ''' Counts consecutive read ticks with no incoming byte. The limits are more than 3 in steps 1
    ''' and 3, more than 10 in step 2, and more than 4800 in step 4.
    ''' </summary>
    Private nRespWaitcycles As Long = 0
    Private nMaxWaitcycles As Long = 0

    Private dstart As DateTime = Now()
    Private bErrorMessageActive As Boolean = False

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' The start button stays disabled for the whole run, so the dialog refuses to close until
        ' a run ends.
        If btnPixelCorrection.Enabled Then
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        Else
            MsgBox("Pixel correction needs to be canceled - Dip 10 down, to proceed", MsgBoxStyle.Exclamation, "LanneVo-Pixel Correction")
        End If
    End Sub

    Private Sub btnPixelCorrection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPixelCorrection.Click
        nSequenceID = 0 'initiate pixel corrrection by sending out the 1st command
        dstart = Now() 'get start time when pixel correction is initiated
        Me.ssPixelCorrectionStatus.Items(0).Text = ""
        Me.ssPixelCorrectionStatus.Items(1).Text = ""
        Me.ssPixelCorrectionStatus.Items(0).ForeColor = Color.Black
        Me.btnPixelCorrection.Enabled = False
        Me.Cancel_Button.Enabled = False
        ' The first tick runs step 0, which sends the opening command.
        tmrWaitResp.Enabled = True
    End Sub

    Private Sub tmrWaitResp_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrWaitResp.Tick
        Dim nseconds As Integer = 0
        Dim nminutes As Integer = 0
        Dim diff As Long
        '========================================================================================================================================
        'Sequence of events
        'PC1: Send the command "8101080402ff" and wait for the response "8101080424ff"
        'PC2: Wait until " 90 41 FF" response is received. This tells us that PC has started. This may take up to a minute
        'PC3: wait until " 90 51 FF" response is received. This tells us that PC check is done. This may take up to a minute
        'PC4: Now send "810108020dff" nand then wait for response to change to " 90 41 FF"
        'PC5: when " 90 51 FF" is received - PC is complete and to be celebrated!
        '========================================================================================================================================
        'send the command
        '"8101080402ff"
        'response:"8101080424 ff"
        Select Case nSequenceID
            Case 0 'start
                tmrProcessResponse.Enabled = False

                If frmMain.SendSerialData("8101080402ff", ssPixelCorrectionStatus) Then
                    nSequenceID = 1
                    ssPixelCorrectionStatus.Items(0).ForeColor = Color.Black
                    ssPixelCorrectionStatus.Items(0).Text = "Waiting for Pixel Correction Pending(a): Wait..."
                    ' Reset before reading starts, so the step 1 timeout counts from this send.
                    nRespWaitcycles = 0
                    tmrProcessResponse.Enabled = True
                Else
                    ' Step 10 falls to Case Else, which stops both timers, re-enables the buttons
                    ' and shows the failure.
                    nSequenceID = 10
                End If
            Case 1
                If (sResponseData.Contains("90 41 FF")) Then 'and 1 more hex char before 81 01 08 02 04 24 ff= 12char
                    ssPixelCorrectionStatus.Items(0).ForeColor = Color.Black
                    ssPixelCorrectionStatus.Items(0).Text = "Waiting for Pixel Correction Pending(c): Wait..."
                    nSequenceID = 2
                ElseIf nRespWaitcycles > 3 Then
                    nSequenceID = 10
                End If
            Case 2
                If (sResponseData.Contains("90 51 FF")) Then
                    ssPixelCorrectionStatus.Items(0).ForeColor = Color.Black
                    ssPixelCorrectionStatus.Items(0).Text = "Waiting for Pixel Correction Pending: Wait..."
                    ' Cleared before the second command, so the "90 41 FF" from the first phase
                    ' cannot satisfy step 3.
                    sResponseData = ""
                    tmrProcessResponse.Enabled = False
                    If frmMain.SendSerialData("810108020Dff", ssPixelCorrectionStatus) Then
                        nSequenceID = 3
                        nRespWaitcycles = 0
                        tmrProcessResponse.Enabled = True
                        ssPixelCorrectionStatus.Items(0).ForeColor = Color.Black
                        ssPixelCorrectionStatus.Items(0).Text = "Pixel Correction Active(a): Wait..."
                    Else
                        nSequenceID = 10
                    End If
                ElseIf nRespWaitcycles > 10 Then
                    nSequenceID = 10
                End If
            Case 3 'wait for PC to start checking...
                If (sResponseData.Contains("90 41 FF")) Then
                    'PC has started
                    ssPixelCorrectionStatus.Items(0).ForeColor = Color.Black
                    ssPixelCorrectionStatus.Items(0).Text = "Pixel Correction Active(c): Wait..."
                    ' Step 4 then looks for "90 51 FF" only among bytes received after the start
                    ' reply.
                    sResponseData = ""
                    nSequenceID = 4
                    nRespWaitcycles = 0
                    tmrProcessResponse.Enabled = True
                ElseIf (sResponseData.Contains("90 61 41")) Then
                    nSequenceID = 10 'error
                ElseIf nRespWaitcycles > 3 Then
                    ' A silent timeout here shows the DIP 10 message first, then goes to the
                    ' failure state.
                    nSequenceID = 6 'No response - Probably cancel button was pressed 
                End If
            Case 4
                If (sResponseData.Contains("90 51 FF")) Then
                    nSequenceID = 5  'PC DONE!!!
                ElseIf (sResponseData.Contains("90 61 41")) Then
                    nSequenceID = 10 'error
                ElseIf nRespWaitcycles > 4800 Then
                    nSequenceID = 6
                End If
            Case 5
                tmrProcessResponse.Enabled = False
                tmrWaitResp.Enabled = False
                Me.Cancel_Button.Enabled = True
                Me.btnPixelCorrection.Enabled = True
                sResponseData = ""
                ssPixelCorrectionStatus.Items(0).ForeColor = Color.Green
                ssPixelCorrectionStatus.Items(0).Text = "Pixel Correction Complete"

            Case 6
                ' The modal box keeps messages pumping, so this timer goes on ticking while it is
                ' open; the flag stops each of those ticks from opening another box. The step
                ' moves to 10 only after the box is closed.
                If Not bErrorMessageActive Then
                    bErrorMessageActive = True
                    MsgBox("Camera Pixel correction failed: Set DIP 10 down to cancel pixel correction", MsgBoxStyle.Critical, "LanneVo-Pixel Correction Failed")
                    nSequenceID = 10
                    nRespWaitcycles = 0
                    bErrorMessageActive = False
                End If
            Case Else
                tmrProcessResponse.Enabled = False
                tmrWaitResp.Enabled = False
                Me.Cancel_Button.Enabled = True
                Me.btnPixelCorrection.Enabled = True
                sResponseData = ""
                ssPixelCorrectionStatus.Items(0).ForeColor = Color.Red
                ssPixelCorrectionStatus.Items(0).Text = "Pixel Correction Failed"
        End Select
        'get elapsed time
        diff = DateDiff(DateInterval.Second, dstart, Now())

        'convert to time format mm:ss
        nminutes = CType(diff \ 60, Integer)
        ' Example: 125 seconds gives 2 minutes and 5 seconds, shown as "02:05".
        nseconds = CType((diff - (nminutes * 60)), Integer)

        'update the timer label
        Me.ssPixelCorrectionStatus.Items(1).Text = Format(nminutes, "00") & ":" & Format(nseconds, "00")

        'refresh the status strip
        Me.ssPixelCorrectionStatus.Refresh()


    End Sub

    Private Sub tmrProcessResponse_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrProcessResponse.Tick
        Dim sResponse As String = ""

        If frmMain.SerialPortLoad.BytesToRead > 0 Then
            ' Drains every pending byte in a single tick.
            Do While frmMain.SerialPortLoad.BytesToRead > 0 'make sure to process all received data
                sResponse = Hex(frmMain.SerialPortLoad.ReadByte())
                If sResponse.Length = 1 Then
                    ' Each byte becomes two upper-case hex digits and a space, so 0x0A gives "0A "
                    ' and 0xFF gives "FF ". The Contains checks above depend on this exact form.
                    sResponseData &= "0" & sResponse & " "
                Else
                    sResponseData &= sResponse & " "
                End If
                ' Any received byte restarts the wait count, so timeouts measure silence rather
                ' than total run time.
                nRespWaitcycles = 0
            Loop
        Else
            nRespWaitcycles += 1
        End If
    End Sub
End Class
