' Runs a serial firmware load from a form timer. Each tick of tmrProcess reads the device reply
' held in LastSerialResponse, moves the transfer forward, and finally reports the result and shuts
' the load down. Products whose grid row has FPGA in column 4 talk in text: GETNEXTRECORD,
' password and save prompts, and E0/E4 codes, with SendNextFPGARecord, SendFPGADataRecord and
' Receive_FPGADataResponse. Other products send two-digit numeric codes, handled with
' SendNextRecord and Receive_DataResponse, plus XON/XOFF pausing that switches TmrReceive on and
' off. The handler shares form fields with those methods: sDataRecord holds the record in flight,
' nLoadedFileSize counts acknowledged characters, and bFirmwareTransferComplete, bLoadfailed or
' bUserCancel end the load. As soon as any of those flags is set, the same tick closes the port
' and load file and re-enables Start.
Option Explicit On
Imports System.IO
Imports System.IO.Ports


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


    
    ''' <summary>
    ''' The handler updates controls directly and calls Thread.Sleep, so it runs on the form's
    ''' thread; the sleeps and 60-second wait loops below stall the form until they return.
    ''' </summary>
    Private Sub tmrProcess_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrProcess.Tick

        ' Kept after the Select so the end-of-load message can tell a NAK code apart from other
        ' invalid responses.
        Dim nSerialPortResponseCode As Integer = 0
        Dim sLastMessage As String = ""
        ' Working values for the hh:mm:ss elapsed display built near the end of the tick.
        Dim nTotalLoadSeconds As Int64 = 0
        Dim nLoadHours As Int64 = 0
        Dim nLoadMinutes As Int64 = 0
        ' Set only when the numeric path runs out of retries on an unrecognised code; it picks the
        ' failure text shown at the end.
        Dim bVerifyFailureCause As Boolean = False
        Dim dTimeNow As Date
        Dim nDataCount As Int64 = 0
        ' A negative selection index marks the load failed at once, so every later
        ' DGV_Products.Rows lookup in this tick only runs with a valid index.
        If nProductLoadSelectIndex < 0 Then bLoadfailed = True
        ' At least two characters are needed because the numeric path reads a two-character code,
        ' and a single character is left to wait for more data.
        If Not bFirmwareTransferComplete And Not bLoadfailed And Not bUserCancel And (LastSerialResponse.Length > 1) Then
            If DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).FormattedValue.ToString.ToUpper.Contains("FPGA") = False Then
                ' The first two characters are read as a decimal number; for example a buffer of
                ' "0600" gives code 6 and leaves "00" behind.
                nSerialPortResponseCode = Convert.ToInt16(LastSerialResponse.Substring(0, 2))
                ' Removing the consumed code lets a later tick handle any further codes that
                ' arrived together with this one.
                LastSerialResponse = LastSerialResponse.Substring(2)
                Select Case nSerialPortResponseCode
                    Case ACK 'A - ACKNOWLEDGE
                        ' The bar first shows the count acknowledged before this record;
                        ' ProgressBar.Value throws if it goes outside Minimum..Maximum, so
                        ' nLoadedFileSize must stay within that range.
                        PBLoadProgress.Value = nLoadedFileSize
                        PnlStatus.BackColor = Color.Green
                        PnlStatus.Refresh()
                        ' In the Intel HEX layout (colon, two length digits, four address digits,
                        ' two type digits), index 8 is the low digit of the record type, so "1"
                        ' here marks the end-of-file record.
                        If sDataRecord.StartsWith(":") Then
                            If sDataRecord.Substring(8, 1) = "1" Then
                                bFirmwareTransferComplete = True
                            End If
                        End If
                        If bFirmwareTransferComplete Then
                            Exit Select
                        End If
                        ' While XOFF is active, the ACK is only noted here; the record's length is
                        ' counted and the next record is sent when XON arrives (see the XON case).
                        bACK_Received = True
                        If bXOFF_Active Then
                            Exit Select
                        End If
                        bACK_Received = False
                        ' Progress is counted in characters of the sent record text, compared with
                        ' nLoadFileLength.
                        nLoadedFileSize += sDataRecord.Length
                        PBLoadProgress.Value = nLoadedFileSize
                        PBLoadProgress.Refresh()
                        ' The % in the format string multiplies by 100; for example 512 of 2048
                        ' gives 0.25 and the title ends " 25% Complete".
                        Me.Text = MyExeName & Format((nLoadedFileSize / nLoadFileLength), " 00% Complete")
                        sDataRecord = ""
                        ' The load only ends here when the totals are exactly equal; otherwise the
                        ' next record is requested.
                        If nLoadedFileSize = nLoadFileLength Then
                            bFirmwareTransferComplete = True
                            Exit Select
                        End If
                        SendNextRecord()
                    Case XOFF 'S - XOFF
                        PnlStatus.BackColor = Color.Red
                        PnlStatus.Refresh()
                        ' The ACK case checks this flag to decide whether to hold back the next
                        ' record.
                        bXOFF_Active = True
                        TmrReceive.Enabled = True 'Start the receive timer
                    Case XON 'Q - XON
                        PnlStatus.BackColor = Color.White
                        PnlStatus.Refresh()
                        bXOFF_Active = False
                        TmrReceive.Enabled = False
                        ' Finishes an ACK that was held back during XOFF, with the same counting
                        ' and send steps as the ACK case.
                        If bACK_Received Then
                            bACK_Received = False
                            nLoadedFileSize += sDataRecord.Length
                            PBLoadProgress.Value = nLoadedFileSize
                            PBLoadProgress.Refresh()
                            Me.Text = MyExeName & Format((nLoadedFileSize / nLoadFileLength), " 00% Complete")
                            sDataRecord = ""
                            If bFirmwareTransferComplete Then Exit Select
                            SendNextRecord()
                        End If
                    Case ESC 'BREAK
                        bACK_Received = False
                        bXOFF_Active = False
                        'Resend Last Loaded Record
                        Try
                            ' The port is closed before the baud rate changes and then reopened;
                            ' if this fails, the message box reports it but SendNextRecord still
                            ' runs.
                            If SerialPortLoad.IsOpen Then SerialPortLoad.Close()
                            SerialPortLoad.BaudRate = 57600
                            SerialPortLoad.Open()
                        Catch ex As Exception
                            MsgBox("Serial port unavailable. " & ex.Message, MsgBoxStyle.Exclamation, "LanneVo-tmrProcess")
                        End Try
                        ' The light yellow date label appears wherever the port is switched to
                        ' 57600.
                        lblDate.BackColor = Color.LightYellow
                        lblDate.Refresh()
                        sDataRecord = ""
                        SendNextRecord()
                    Case DNE 'FF - 87
                        PnlStatus.BackColor = Color.MidnightBlue
                        PnlStatus.Refresh()
                        bFirmwareTransferComplete = True
                    Case TIMEOUT 'NAK or NACK
                        TmrReceive.Enabled = False 'Stop the receive timer
                        ' During XOFF, a record that is not an Intel HEX line (no leading colon)
                        ' is dropped before the retry; sDataRecord(0) needs at least one
                        ' character.
                        If bXOFF_Active = True And sDataRecord(0) <> ":" Then sDataRecord = "" 'Start over if XOFF is running
                        PnlStatus.BackColor = Color.Violet
                        PnlStatus.Refresh()
                        ' The handler only reads nSendRetryCount; it never increments it, and the
                        ' baud switch below resets it to 0.
                        If nSendRetryCount <= 2 Then
                            PnlStatus.BackColor = Color.White
                            PnlStatus.Refresh()
                            bXOFF_Active = False
                            bACK_Received = False
                            'Resend Last Loaded Record
                            Try
                                ' A "#" record on its first retry at 19200 baud moves the port to
                                ' 57600 and clears both buffers and the stored responses, so the
                                ' retry starts clean.
                                If nSendRetryCount = 1 And sDataRecord.StartsWith("#") = True Then
                                    If SerialPortLoad.BaudRate = 19200 Then
                                        nSendRetryCount = 0
                                        If SerialPortLoad.IsOpen = True Then SerialPortLoad.Close()
                                        SerialPortLoad.BaudRate = 57600
                                        SerialPortLoad.Open()
                                        lblDate.BackColor = Color.LightYellow
                                        SerialPortLoad.DiscardInBuffer()
                                        SerialPortLoad.DiscardOutBuffer()
                                        LastSerialResponse = ""
                                        LastErrorResponse = ""
                                    End If
                                End If
                            Catch ex As Exception
                                MsgBox("Serial port unavailable. " & ex.Message, MsgBoxStyle.Exclamation, "LanneVo-tmrProcess")
                            End Try
                            SendNextRecord()
                        Else
                            ' With retries used up, the failure reason is stored so the
                            ' end-of-load message can show it.
                            bFirmwareTransferComplete = True
                            bLoadfailed = True
                            sLoadFailureReason = "Device communication timeout"
                        End If
                    ' Code 00 only keeps the timer running so the next tick reads more input.
                    Case 0
                        tmrProcess.Enabled = True
                    ' Any unrecognised code is retried up to three times before the load is
                    ' declared failed.
                    Case Else
                        PnlStatus.BackColor = Color.Violet
                        PnlStatus.Refresh()
                        If nSendRetryCount <= 3 Then
                            PnlStatus.BackColor = Color.White
                            PnlStatus.Refresh()
                            bXOFF_Active = False
                            bACK_Received = False
                            LastSerialResponse = ""
                            Try
                                SerialPortLoad.DiscardInBuffer()
                            Catch ex As Exception
                                MsgBox("Serial port unavailable. " & ex.Message, MsgBoxStyle.Exclamation, "LanneVo-tmrProcess")
                            End Try
                            ' Both timers are stopped before SendNextRecord, so this handler gets
                            ' no more ticks unless something switches tmrProcess back on.
                            TmrReceive.Enabled = False
                            tmrProcess.Enabled = False
                            SendNextRecord()
                        Else
                            tmrProcess.Enabled = False
                            TmrReceive.Enabled = False
                            bFirmwareTransferComplete = True
                            ' Marks the failure as a verification-type failure; the message at the
                            ' end then depends on whether this last code was NAK.
                            bVerifyFailureCause = True
                            bLoadfailed = True
                        End If
                End Select
            Else
                ' The text checks below run in order and the first match wins, so a reply that
                ' contains several keywords is handled by the earliest one.
                If LastSerialResponse.ToUpper.Contains("GETNEXTRECORD(CR)") Then
                    ' The record just sent counts as delivered once the device asks for the next
                    ' one.
                    nLoadedFileSize += sDataRecord.Length
                    PBLoadProgress.Value = nLoadedFileSize
                    PBLoadProgress.Refresh()
                    Me.Text = MyExeName & Format((nLoadedFileSize / nLoadFileLength), " 00% Complete")
                    If nVideoDownLoadType = 2 Or XOFF Then
                        tmrProcess.Enabled = False
                        ' nToggleCount is never reset in this handler, so after 50 requests the
                        ' panel switches between green and white on every request.
                        nToggleCount += 1
                        If nToggleCount > 50 Then
                            If PnlStatus.BackColor = Color.Green Then
                                PnlStatus.BackColor = Color.White
                            Else
                                PnlStatus.BackColor = Color.Green
                            End If
                            PnlStatus.Refresh()
                        End If
                        If (nVideoDownLoadType = 2) And (sDataRecord.Length > 0) Then
                            ' In the Motorola S-record layout, "S3" carries a 32-bit address as
                            ' the 8 hex digits after the type and count fields; for example
                            ' "S31500001000…" gives address 4096.
                            If sDataRecord(1) = "3" Then
                                nDataCount = Val("&h" & (sDataRecord.Substring(4, 8).ToString))
                                ' The first address seen becomes the minimum; an address of 0
                                ' leaves it at 0, so the next S3 record replaces it.
                                If nMinimumVideoAddress = 0 Then nMinimumVideoAddress = nDataCount
                                If nDataCount > nMaximumVideoAddress Then nMaximumVideoAddress = nDataCount
                            End If
                            If sDataRecord(1) = "9" Then
                                ' The reply is read into LastSerialResponse after
                                ' Receive_FPGADataResponse, so it is cleared first so an old reply
                                ' cannot pass the checks that follow.
                                LastSerialResponse = ""
                                dTimeNow = Now
                                Try
                                    ' Busy-waits, checking the port, until more than one byte is
                                    ' waiting or 60 whole seconds have passed by DateDiff.
                                    Do While DateDiff(DateInterval.Second, dTimeNow, Now) < 60 'Allow 60 seconds for response.
                                        If SerialPortLoad.BytesToRead > 1 Then Exit Do
                                    Loop
                                Catch ex As Exception
                                    MsgBox("Serial port unavailable. " & ex.Message, MsgBoxStyle.Exclamation, "LanneVo-tmrProcess")
                                End Try


                                Receive_FPGADataResponse()

                                If LastSerialResponse.Length > 1 Then
                                    sLastMessage = "Last record response "
                                    ' E0 after the last data record means the device is ready; the
                                    ' file's next line should then be the flash-write command,
                                    ' which starts with "U".
                                    If LastSerialResponse.ToUpper.Contains("E0") Then
                                        'Load Last record before doing the verification
                                        Try
                                            If rdrLoadFile.EndOfStream = False Then
                                                sDataRecord = rdrLoadFile.ReadLine
                                            Else
                                                sLastMessage = "Last record is missing"
                                                LastSerialResponse = ""
                                                bLoadfailed = True
                                                sDataRecord = ""
                                            End If
                                        Catch ex As Exception
                                            MsgBox("Last record read failed :" & ex.Message, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "LanneVo - tmrProcess")
                                            bLoadfailed = True
                                            sDataRecord = ""
                                        End Try
                                        If bLoadfailed = False And sDataRecord.StartsWith("U") Then
                                            LastSerialResponse = ""
                                            tmrProcess.Enabled = False
                                            SS_Status.Items.Item(0).Text = " Video flash Write .. Please wait"
                                            SS_Status.Refresh()
                                            ' The wait and read below only run if the send reports
                                            ' success; otherwise bFirmwareTransferComplete stays
                                            ' False and the check further down fails the load.
                                            If SendFPGADataRecord(sDataRecord, False, False) Then
                                                dTimeNow = Now
                                                Try
                                                    Do While DateDiff(DateInterval.Second, dTimeNow, Now) < 60 'Allow 60 seconds for response.
                                                        If SerialPortLoad.BytesToRead > 1 Then Exit Do
                                                    Loop
                                                Catch ex As Exception
                                                    MsgBox("Serial port unavailable. " & ex.Message, MsgBoxStyle.Exclamation, "LanneVo-tmrProcess")
                                                End Try

                                                Receive_FPGADataResponse() 'Need to allow for COMMAND : Serial command in progress , please wait

                                                ' A "please wait" reply that does not yet carry E0
                                                ' gets one more 60-second wait and read before it is
                                                ' judged.
                                                If LastSerialResponse.Length > 11 Then
                                                    If LastSerialResponse.ToUpper.Contains("PLEASE WAIT") And (LastSerialResponse.ToUpper.Contains("E0") = False) Then
                                                        LastSerialResponse = ""
                                                        dTimeNow = Now
                                                        Try
                                                            Do While DateDiff(DateInterval.Second, dTimeNow, Now) < 60 'Allow 60 seconds for response.
                                                                If SerialPortLoad.BytesToRead > 1 Then Exit Do
                                                            Loop
                                                        Catch ex As Exception
                                                            MsgBox("Serial port unavailable. " & ex.Message, MsgBoxStyle.Exclamation, "LanneVo-tmrProcess")
                                                        End Try
                                                        Receive_FPGADataResponse()
                                                    End If
                                                End If

                                                If LastSerialResponse.Length > 2 Then
                                                    If LastSerialResponse.ToUpper.Contains("E0") Then
                                                        SS_Status.Items.Item(0).Text = " Video flash Update complete"
                                                        SS_Status.Refresh()
                                                        bFirmwareTransferComplete = True
                                                    Else
                                                        'Retry
                                                        SS_Status.Items.Item(0).Text = " Retry Video flash Write .. Please wait"
                                                        SS_Status.Refresh()
                                                        ' The retry puts "GOOD" right after the first
                                                        ' character; for example "U1234" becomes
                                                        ' "UGOOD1234".
                                                        sDataRecord = sDataRecord.Substring(0, 1) & "GOOD" & sDataRecord.Substring(1)
                                                        LastSerialResponse = ""
                                                        If SendFPGADataRecord(sDataRecord, False, False) Then
                                                            dTimeNow = Now
                                                            Try
                                                                Do While DateDiff(DateInterval.Second, dTimeNow, Now) < 60 'Allow 60 seconds for response.
                                                                    If SerialPortLoad.BytesToRead > 1 Then Exit Do
                                                                Loop
                                                            Catch ex As Exception
                                                                MsgBox("Serial port unavailable. " & ex.Message, MsgBoxStyle.Exclamation, "LanneVo-tmrProcess")
                                                            End Try


                                                            Receive_FPGADataResponse()
                                                            ' A retry reply of more than two characters that
                                                            ' lacks E0 sets neither flag here, so the check
                                                            ' further down fails the load.
                                                            If LastSerialResponse.Length > 2 Then
                                                                If LastSerialResponse.ToUpper.Contains("E0") Then
                                                                    SS_Status.Items.Item(0).Text = " Video flash Update complete"
                                                                    bFirmwareTransferComplete = True
                                                                End If
                                                            Else
                                                                MsgBox(CboProducts.Text & " Video flash Update failed. " & "Invalid or no response" & LastSerialResponse.ToString & " ", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "LanneVo-Start")
                                                                SS_Status.Items.Item(0).Text = " Video flash Update failed. " & "Invalid or no response" & LastSerialResponse.ToString
                                                                bLoadfailed = True
                                                            End If
                                                        End If
                                                    End If
                                                    sDataRecord = ""
                                                End If
                                            End If
                                        Else
                                            sLastMessage = "Start Flash Update failed. Invalid Flash Update Record" & " (" & sDataRecord & ")"
                                        End If
                                    Else
                                        sLastMessage = "Last record failed - " & LastSerialResponse.ToString
                                    End If
                                Else
                                    sLastMessage = "Last record failed - No response"
                                End If
                                ' Every way out of the last-record branch ends here: if the flash
                                ' write did not complete, the gathered message is shown and the
                                ' load is marked failed.
                                If bFirmwareTransferComplete = False Then
                                    SS_Status.Items.Item(0).Text = sLastMessage & " " & LastSerialResponse.ToString
                                    MsgBox("Last record failed " & sLastMessage & " " & LastSerialResponse.ToString & ")", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "LanneVo - tmrProccess")
                                    bLoadfailed = True
                                End If
                            End If
                        End If
                    Else
                        If nVideoDownLoadType = 1 And sDataRecord(1) = "9" Then  'Time to get ready to start the Verify Process
                        End If
                    End If
                    ' A finished or failed load stops here; otherwise the next file record is
                    ' requested.
                    If Not bLoadfailed And Not bFirmwareTransferComplete Then
                        sDataRecord = ""
                        SendNextFPGARecord()
                    End If
                ElseIf LastSerialResponse.ToUpper.Contains("ENTER Y TO SAVE TO FLASH") Then
                    ' Stops the timer while the confirmation is sent and the 2-second pause
                    ' passes, so the handler does not run again in between; it is switched back on
                    ' once the reply is read.
                    tmrProcess.Enabled = False
                    SendFPGADataRecord("Y", False, False) 'Confirm Flash Update
                    Threading.Thread.Sleep(2000)
                    LastSerialResponse = ""
                    Receive_FPGADataResponse()
                    tmrProcess.Enabled = True
                ElseIf LastSerialResponse.ToUpper.Contains("ENTER PASSWORD") Then
                    tmrProcess.Enabled = False
                    ' Answers the password prompt with the same "GOOD" text that the retry path
                    ' puts into the flash-write record.
                    SendFPGADataRecord("GOOD", False, False) 'Send Flash Update PassWord
                    Threading.Thread.Sleep(2000)
                    LastSerialResponse = ""
                    Receive_FPGADataResponse()
                    tmrProcess.Enabled = True
                ElseIf LastSerialResponse.ToUpper.Contains("FLASH UPDATING -- PLEASE WAIT") Then
                    SS_Status.Items.Item(0).Text = "Flash updating -- PLEASE WAIT"
                    SS_Status.Refresh()
                    ' "WAITING" is a marker that makes the next tick take the WAITING branch and
                    ' poll for the device's next message instead of repeating this one.
                    LastSerialResponse = "WAITING"
                    tmrProcess.Enabled = True
                ElseIf LastSerialResponse.ToUpper.Contains("FLASH UPDATED SUCCESSFULLY") Then
                    SS_Status.Items.Item(0).Text = "Flash updated successfully"
                    SS_Status.Refresh()
                    dTimeNow = Now
                    ' Blocks for 5 seconds before the load is reported as successful.
                    Threading.Thread.Sleep(5000) 'Wait for Video to come back up
                    bFirmwareTransferComplete = True
                ElseIf LastSerialResponse.ToUpper.Contains("WAITING") Then
                    Try
                        If SerialPortLoad.BytesToRead > 0 Then
                            LastSerialResponse = ""
                            Receive_FPGADataResponse()
                            tmrProcess.Enabled = True
                        End If
                    Catch ex As Exception
                        MsgBox("Serial port unavailable. " & ex.Message, MsgBoxStyle.Exclamation, "LanneVo-tmrProcess")
                    End Try
                    tmrProcess.Enabled = True
                ElseIf LastSerialResponse.ToUpper.Contains("E0") Then
                    Try
                        If rdrLoadFile.EndOfStream = False Then
                            sDataRecord = rdrLoadFile.ReadLine
                        Else
                            sLastMessage = "Last record is missing"
                            LastSerialResponse = ""
                            bLoadfailed = True
                            sDataRecord = ""
                        End If
                    Catch ex As Exception
                        MsgBox("Last record read failed :" & ex.Message, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "LanneVo - tmrProcess")
                        bLoadfailed = True
                        sDataRecord = ""
                    End Try
                    ' Only a line starting with "U" is sent as the flash-write command; any other
                    ' line just sets sLastMessage.
                    If bLoadfailed = False And sDataRecord.StartsWith("U") Then
                        LastSerialResponse = ""
                        tmrProcess.Enabled = False
                        SS_Status.Items.Item(0).Text = " Video flash Write .. Please wait"
                        SS_Status.Refresh()
                        If SendFPGADataRecord(sDataRecord, False, False) Then
                            dTimeNow = Now
                            Try
                                Do While DateDiff(DateInterval.Second, dTimeNow, Now) < 60 'Allow 60 seconds for response.
                                    If SerialPortLoad.BytesToRead > 1 Then Exit Do
                                Loop
                            Catch ex As Exception
                                MsgBox("Serial port unavailable. " & ex.Message, MsgBoxStyle.Exclamation, "LanneVo-tmrProcess")
                            End Try
                            Receive_FPGADataResponse()

                            If LastSerialResponse.Length > 2 Then
                                If LastSerialResponse.ToUpper.Contains("E0") Then
                                    SS_Status.Items.Item(0).Text = " Video flash Update complete"
                                    SS_Status.Refresh()
                                    bFirmwareTransferComplete = True
                                Else
                                    'Retry
                                    SS_Status.Items.Item(0).Text = " Retry Video flash Write .. Please wait"
                                    SS_Status.Refresh()
                                    ' Same retry as the last-record branch: "GOOD" goes in after
                                    ' the first character of the record.
                                    sDataRecord = sDataRecord.Substring(0, 1) & "GOOD" & sDataRecord.Substring(1)

                                    LastSerialResponse = ""
                                    If SendFPGADataRecord(sDataRecord, False, False) Then
                                        dTimeNow = Now
                                        Try
                                            Do While DateDiff(DateInterval.Second, dTimeNow, Now) < 60 'Allow 60 seconds for response.
                                                If SerialPortLoad.BytesToRead > 1 Then Exit Do
                                            Loop
                                        Catch ex As Exception
                                            MsgBox("Serial port unavailable. " & ex.Message, MsgBoxStyle.Exclamation, "LanneVo-tmrProcess")
                                        End Try
                                        Receive_FPGADataResponse()
                                        If LastSerialResponse.Length > 2 Then
                                            If LastSerialResponse.ToUpper.Contains("E0") Then
                                                SS_Status.Items.Item(0).Text = " Video flash Update complete"
                                                bFirmwareTransferComplete = True
                                            End If
                                        Else
                                            MsgBox(CboProducts.Text & " Video flash Update failed. " & "Invalid or no response" & LastSerialResponse.ToString & " ", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "LanneVo-Start")
                                            SS_Status.Items.Item(0).Text = " Video flash Update failed. " & "Invalid or no response" & LastSerialResponse.ToString
                                            bLoadfailed = True
                                        End If
                                    End If
                                End If
                                sDataRecord = ""
                            End If
                        End If
                    Else
                        sLastMessage = "Start Flash Update failed. Invalid Flash Update Record" & " (" & sDataRecord & ")"
                    End If
                ElseIf LastSerialResponse.ToUpper.Contains("E4") Then 'Transmission error
                    SS_Status.Items.Item(0).Text = LastSerialResponse
                    bLoadfailed = True
                Else 'Bad Response
                    SS_Status.Items.Item(0).Text = LastSerialResponse
                    bLoadfailed = True
                End If

            End If

        End If

        nLoadHours = 0
        nLoadMinutes = 0
        ' Elapsed time since dLoadElapsTime is split into parts; for example 3725 seconds gives 1
        ' hour, then 125 seconds give 2 minutes, leaving 5 seconds, shown as 01:02:05.
        nTotalLoadSeconds = DateDiff(DateInterval.Second, dLoadElapsTime, Now)
        If nTotalLoadSeconds > 3599 Then
            nLoadHours = nTotalLoadSeconds \ 3600
            nTotalLoadSeconds -= (nLoadHours * 3600)
        End If
        If (nTotalLoadSeconds) > 59 Then
            nLoadMinutes = nTotalLoadSeconds \ 60
            nTotalLoadSeconds -= (nLoadMinutes * 60)
        End If
        Me.SS_Status.Items(1).Text = Format(nLoadHours, "00") & ":" & Format(nLoadMinutes, "00") & ":" & Format(nTotalLoadSeconds, "00")
        ' The end message checks cancel first, then failure, then success, so a cancelled load
        ' reports cancel even if another flag is also set.
        If bFirmwareTransferComplete Or bLoadfailed Or bUserCancel Then
            tmrProcess.Enabled = False
            TmrReceive.Enabled = False
            ' Both timers are already stopped, so this one-second pause cannot let another tick
            ' start before the message and cleanup.
            System.Threading.Thread.Sleep(1000)
            If bUserCancel Then
                SS_Status.Items.Item(0).Text = "Load Canceled"
            ElseIf bLoadfailed Then
                If bVerifyFailureCause Then
                    ' Only reached after the retry limit on an unrecognised code; the message
                    ' depends on whether that last code equals NAK.
                    If nSerialPortResponseCode <> NAK Then
                        SS_Status.Items.Item(0).Text = "Load Failed due to invalid device response"
                    Else
                        SS_Status.Items.Item(0).Text = "Load Failed due to load File Verification mismatch"
                    End If
                ElseIf (sLoadFailureReason.Length > 0) Then
                    SS_Status.Items.Item(0).Text = "Load Failed: " & sLoadFailureReason
                Else
                    SS_Status.Items.Item(0).Text = "Load Failed"
                End If
                SS_Status.Refresh()
            ElseIf bFirmwareTransferComplete Then
                ' On success the bar is filled to its maximum whatever total was counted.
                PBLoadProgress.Value = PBLoadProgress.Maximum
                Me.Text = MyExeName & " 100% Complete"
                SS_Status.Items.Item(0).Text = "Load Successful"
                SS_Status.Refresh()
            End If
        Else
            Try
                ' A port found closed while the load is still running fails the load; bLoadfailed
                ' is set, so the cleanup block below runs in this same tick.
                If (SerialPortLoad.IsOpen = False) Then
                    If (tmrProcess.Enabled = False) Then bLoadfailed = bLoadfailed
                    If (DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).FormattedValue.ToString.ToUpper.Contains("FPGA") = False) Then
                        ' Builds a two-digit code, "0" followed by 7, in the same form the numeric
                        ' path reads.
                        LastSerialResponse = "0" & (7).ToString
                    Else
                        ' The FPGA form of the timeout reply; none of the text checks above match
                        ' it.
                        LastSerialResponse = "TIMEOUT(CR)"
                    End If
                    SS_Status.Items.Item(0).Text = "Load failed: Serial Port closed."
                    SS_Status.Refresh()
                    bLoadfailed = True
                End If
            Catch ex As Exception
                MsgBox("Serial port unavailable. " & ex.Message, MsgBoxStyle.Exclamation, "LanneVo-tmrProcess")
            End Try
            ' With nothing left to handle, numeric products poll the port through
            ' Receive_DataResponse; FPGA products are read elsewhere and get no poll here.
            If LastSerialResponse.Length = 0 Then
                If DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).FormattedValue.ToString.ToUpper.Contains("FPGA") = False Then
                    Receive_DataResponse(True)
                End If
            End If
        End If

        ' Runs once the load has ended: it releases the port and load file, resets the controls,
        ' and re-enables Start.
        If bFirmwareTransferComplete Or bLoadfailed Or bUserCancel Then
            Try
                If SerialPortLoad.IsOpen Then
                    SerialPortLoad.Close()
                    SerialPortLoad.Dispose()
                End If
            Catch ex As Exception
                MsgBox("Serial port unavailable. " & ex.Message, MsgBoxStyle.Exclamation, "LanneVo-tmrProcess")
            End Try

            ' Errors while closing the reader are ignored so the control reset below still runs.
            Try
                If Not (rdrLoadFile Is Nothing) Then
                    rdrLoadFile.Close()
                    rdrLoadFile.Dispose()
                End If
            Catch ex As Exception

            End Try
            TmrReceive.Enabled = False
            tmrProcess.Enabled = False
            PnlStatus.BackColor = Color.White
            PnlStatus.Refresh()
            BtnStart.Enabled = True
            BtnStart.Text = "Start"
            ToolTips.SetToolTip(BtnStart, "Start firmware load")
            ' Turns the controls turned off for the load back on, so the user can start another
            ' load.
            DisableForLoad(False)
            ' End stops the process at once, so no code after this point runs when the user asked
            ' to exit during the load.
            If bUserExit Then End
        End If

    End Sub

End Class
