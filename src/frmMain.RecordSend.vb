' Drives a record-by-record load of a text load file into a device over SerialPortLoad, alongside
' serial helpers that write hex or length-prefixed bytes and read replies back as text.
' SendNextRecord is called once per step and keeps its place in shared form state: sDataRecord
' holds the pending record, sFirstRecord holds a record set aside at the start, and bLoadVerified,
' bLoadfailed and nSendRetryCount track the run. Each real transmission goes through
' SendDataRecord, which clears the port buffers and LastSerialResponse before writing and then
' waits in Receive_DataResponse. Control records beginning ";" are often not sent; a synthetic
' acknowledgement is written into LastSerialResponse instead, and tmrProcess is re-enabled so the
' timer-driven loop keeps going. Failures set bLoadfailed and return False.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Returns True when a record was handed on (sent, or acknowledged synthetically) and False at
    ''' end of file, on abort or on a failed send. Only the first branch reads a new line, and only
    ''' when both sDataRecord and sFirstRecord are empty. A pending ";" record is answered
    ''' synthetically. Any other pending record is resent as a retry.
    ''' </summary>
    Private Function SendNextRecord() As Boolean
        Dim bstatus As Boolean = False

        Dim actionResults As String = ""
        Dim loadResults As String = ""


        ' Both buffers empty means the next line must be read, so the retry counter starts again
        ' from zero here and nowhere else.
        If sDataRecord.Length = 0 And sFirstRecord.Length = 0 Then
            SS_Status.Items.Item(0).Text = ""
            nSendRetryCount = 0
            ' Device verification runs once per load; the flag is set before checking, so an abort
            ' or a declined prompt does not bring it back on later calls.
            If bLoadVerified = False Then
                bLoadVerified = True
                ' Column 7 of the selected product row holds the expected device text, and a
                ' DBNull there sends control to the upgrade prompt instead. The check also needs a
                ' "VerifyMask" column in the grid.
                If IsDBNull(DGV_Products.Rows.Item(nProductLoadSelectIndex).Cells(7).Value) = False Then
                    If DGV_Products.Columns.Contains("VerifyMask") = True Then
                        actionResults = DGV_Products.Rows.Item(nProductLoadSelectIndex).Cells(0).Value.ToString
                        loadResults = DGV_Products.Rows.Item(nProductLoadSelectIndex).Cells(1).Value.ToString
                        Dim lExpectedInfo As String = CStr(DGV_Products.Rows.Item(nProductLoadSelectIndex).Cells(7).Value)

                        ' For a "(Motor)" row whose column 1 text does not already contain the
                        ' expected text, clearing it skips both the file check and the device
                        ' query below.
                        If actionResults.Contains("(Motor)") = True And loadResults.Contains(lExpectedInfo) = False Then
                            lExpectedInfo = "" 'motors only interested in the PIC chip type
                            'load file mask already adjusted in Get MotherBoard type
                        End If

                        ' First the load file is checked against the expected text. Only after it
                        ' passes is the device asked, with ";" plus that text, and the reply
                        ' compared with fixed codes.
                        If Len(lExpectedInfo) > 0 Then
                            If GetLoadFileVerification(sLoadFilePath, lExpectedInfo) = False Then
                                'load file is not compatible. Stop load
                                sLoadFailureReason = "Requested load file not compatible."
                                bLoadfailed = True
                                Return False

                            Else
                                TmrReceive.Enabled = False
                                tmrProcess.Enabled = False
                                LastSerialResponse = ""
                                SendDataRecord(";" & lExpectedInfo, True)
                                Dim tstamp As DateTime

                                SS_Status.Items.Item(0).Text = "Verify Device load"
                                SS_Status.Refresh()
                                ' The loop polls until LastSerialResponse holds at least six
                                ' characters or ten whole seconds pass. Both timers are disabled
                                ' beforehand so the timer handlers do not act on the same response
                                ' during this wait.
                                tstamp = Now()
                                'wait for response 
                                Do Until DateDiff(DateInterval.Second, tstamp, Now) >= 10
                                    If LastSerialResponse.Length >= 6 Then Exit Do
                                Loop

                                ' A reply of exactly "07" aborts as no response. If the reply is
                                ' still under six characters, Receive_DataResponse is called once
                                ' more before the exact-match tests.
                                If LastSerialResponse = "07" Then
                                    'not understood . 
                                    sLoadFailureReason = "Device did not respond."
                                    bLoadfailed = True
                                    Return False

                                Else
                                    If LastSerialResponse.Length < 6 Then Call Receive_DataResponse(False)
                                    ' The comparisons are exact string matches on the text
                                    ' gathered in LastSerialResponse. Any other reply aborts the
                                    ' load with the not-compatible reason.
                                    If LastSerialResponse = "19220617" Then
                                        SS_Status.Items.Item(0).Text = "Device load verified Ok"
                                        SS_Status.Refresh()
                                        tstamp = Now()
                                        Do Until DateDiff(DateInterval.Second, tstamp, Now) >= 2
                                        Loop

                                        ' The reply is cleared after a match so it cannot be read
                                        ' as the acknowledgement of the first data record. The
                                        ' second accepted code counts only for one listed column 0
                                        ' product or for "(Motor)" rows.
                                        LastSerialResponse = ""
                                    ElseIf LastSerialResponse = "190617" And (actionResults.Contains("ClearVIEW HD-USB(Camera/Control)") = True Or actionResults.Contains("(Motor)")) Then
                                        SS_Status.Items.Item(0).Text = "Device load verified as exception"
                                        SS_Status.Refresh()
                                        tstamp = Now()
                                        Do Until DateDiff(DateInterval.Second, tstamp, Now) >= 2
                                        Loop
                                        LastSerialResponse = ""
                                    Else
                                        'not expected. Stop load
                                        sLoadFailureReason = "Requested load file not compatible."
                                        bLoadfailed = True
                                        Return False

                                    End If

                                        'end of verification process for loads that can be verified
                                End If

                            End If
                        End If
                    End If

                Else
                    ' A Yes answer resets the product table and ends this load as failed. No or
                    ' Cancel does nothing here, so the load goes on without verification.
                    If MsgBox("Product info file is not compatible with application. Upgrade Product info file Now?", MsgBoxStyle.Critical Or MsgBoxStyle.YesNoCancel, "LanneVo-SendNextRecord") = MsgBoxResult.Yes Then
                        bFirmwareUpgradeActive = False
                        ResetProductsNow(False)
                        SS_Status.Items.Item(0).Text = "Product info file updated"
                        SS_Status.Refresh()
                        bLoadfailed = True
                        Return False
                    End If

                End If

            End If
            Try
                ' Reaching the end of the stream returns False without setting bLoadfailed. That
                ' leaves the caller to treat it as the normal end of records.
                If rdrLoadFile.EndOfStream = False Then
                    sDataRecord = rdrLoadFile.ReadLine
                    ' On the first line of a factory-test load, a line not starting with ";" is
                    ' set aside in sFirstRecord and replaced by ";Serial_Load". The serial-load
                    ' handling therefore runs before the saved record is sent. An empty line makes
                    ' the index throw, which the Catch below reports as a read error.
                    If bFirstRecord = True Then
                        bFirstRecord = False
                        If sDataRecord(0) <> ";" Then
                            If bFactoryTestMode = True Then
                                sFirstRecord = sDataRecord
                                sDataRecord = ";Serial_Load"

                            Else
                            End If
                        Else
                        End If
                    Else
                    End If

                    ' Records starting ";" or "#" are control lines. Each prefix branch below
                    ' either performs a special exchange or sets a synthetic acknowledgement made
                    ' of XON, "0", ACK and XOFF, then returns without a normal send.
                    If sDataRecord(0) = ";" Or sDataRecord(0) = "#" Then 'end of all records, send dummy to cause ACK type response
                        LastSerialResponse = ""
                        tmrProcess.Enabled = False
                        ' Serial_Load first pauses about one second. With bFactorySpeedOverride
                        ' set and a column 4 chip identifier matching one of the three listed, it
                        ' performs the speed-change exchange. Otherwise it just moves on to the
                        ' saved first record.
                        If sDataRecord.StartsWith(";Serial_Load") Or sDataRecord.StartsWith("; Serial_Load") Then
                            Dim tstamp As DateTime
                            SS_Status.Items.Item(0).Text = "Starting Serial Load ... Please wait.. "
                            SS_Status.Refresh()
                            SS_Status.Show()
                            tstamp = Now()
                            Do Until DateDiff(DateInterval.Second, tstamp, Now) >= 1
                            Loop


                            TmrReceive.Enabled = False
                            tmrProcess.Enabled = False
                            LastSerialResponse = ""


                            If bFactorySpeedOverride = True And (DGV_Products.Rows.Item(nProductLoadSelectIndex).Cells(4).Value = "DSPIC33FJ256GP710" Or DGV_Products.Rows.Item(nProductLoadSelectIndex).Cells(4).Value = "PIC24HJ256GP206A" Or DGV_Products.Rows.Item(nProductLoadSelectIndex).Cells(4).Value = "PIC18F67K22") Then
                                SS_Status.Items.Item(0).Text = "Starting Speed override ... Please wait.. "
                                SS_Status.Refresh()
                                SS_Status.Show()
                                ' The leading ";" becomes "#", so ";Serial_Load" is sent as
                                ' "#Serial_Load".
                                sDataRecord = "#" + sDataRecord.Substring(1)

                                'end with a high speed validator ending
                                LastSerialResponse = ""
                                bstatus = SendDataRecord(sDataRecord)
                                TmrReceive.Enabled = False
                                tmrProcess.Enabled = False
                                If bstatus = False Then
                                    LastSerialResponse = ""
                                End If
                                ' The wait lasts until eleven whole seconds pass or any byte
                                ' arrives. The countdown shows 10 minus elapsed seconds, so it
                                ' reads 10 at the start and 0 in the last second.
                                tstamp = Now()
                                Do Until DateDiff(DateInterval.Second, tstamp, Now) >= 11
                                    SS_Status.Items.Item(0).Text = "Speed change Waiting.. " + (10 - DateDiff(DateInterval.Second, tstamp, Now)).ToString + " seconds"
                                    SS_Status.Refresh()
                                    SS_Status.Show()
                                    If SerialPortLoad.BytesToRead > 0 Then Exit Do
                                Loop
                                SS_Status.Items.Item(0).Text = ""
                                SS_Status.Refresh()
                                SS_Status.Show()
                                If SerialPortLoad.BytesToRead > 0 Then
                                    bstatus = Receive_DataResponse(True)
                                    TmrReceive.Enabled = False
                                    tmrProcess.Enabled = False
                                End If

                                ' If nothing was read, the port is closed and reopened at 57600
                                ' baud, and the same "#" record is sent once more with the same
                                ' wait.
                                If LastSerialResponse.Length = 0 Then
                                    Try
                                        If SerialPortLoad.IsOpen = True Then SerialPortLoad.Close()
                                        SerialPortLoad.BaudRate = 57600
                                        SerialPortLoad.Open()
                                    Catch ex As Exception
                                        MsgBox("Serial port unavailable. " + ex.Message, MsgBoxStyle.Exclamation, "LanneVo-tmrProcess")
                                    End Try
                                    lblDate.BackColor = Color.LightYellow


                                    LastSerialResponse = ""
                                    bstatus = SendDataRecord(sDataRecord)
                                    TmrReceive.Enabled = False
                                    tmrProcess.Enabled = False
                                    If bstatus = False Then
                                        LastSerialResponse = ""
                                    End If
                                    tstamp = Now()
                                    Do Until DateDiff(DateInterval.Second, tstamp, Now) >= 11
                                        SS_Status.Items.Item(0).Text = "Re-Try Speed change Waiting.. " + (10 - DateDiff(DateInterval.Second, tstamp, Now)).ToString + " seconds"
                                        SS_Status.Refresh()
                                        SS_Status.Show()
                                        If SerialPortLoad.BytesToRead > 0 Then Exit Do
                                    Loop
                                    SS_Status.Items.Item(0).Text = ""
                                    SS_Status.Refresh()
                                    SS_Status.Show()
                                    If SerialPortLoad.BytesToRead > 0 Then bstatus = Receive_DataResponse(False)

                                End If

                                ' A reply containing "27" is followed by a pause of about three
                                ' seconds. Any reply without "06" then has "0", ACK and XON
                                ' appended, so the text the caller examines always contains an ACK
                                ' code.
                                If LastSerialResponse.Contains("27") = True Then
                                    'accepts speed change command
                                    SS_Status.Items.Item(0).Text = "Device accepts Speed change"
                                    SS_Status.Refresh()
                                    SS_Status.Show()
                                    'wait for approx 3 sec
                                    tstamp = Now()
                                    Do Until DateDiff(DateInterval.Second, tstamp, Now) >= 3
                                        SS_Status.Refresh()
                                        SS_Status.Show()
                                    Loop

                                End If
                                'check if response is ack
                                If LastSerialResponse.Contains("06") = False Then LastSerialResponse += "0" + ACK.ToString + XON.ToString


                                TmrReceive.Enabled = False
                                tmrProcess.Enabled = False


                                Return bstatus
                            Else


                                ' Without the speed override, the saved first record takes the
                                ' place of the Serial_Load line. If there is none, the
                                ' ";Serial_Load" line itself stays pending and gets the synthetic
                                ' acknowledgement instead of being sent.
                                If sFirstRecord.Length > 0 Then
                                    sDataRecord = sFirstRecord
                                    sFirstRecord = ""

                                End If

                                ' A record not starting with ";" falls out of the Try to the
                                ' format check and the final SendDataRecord call.
                                If sDataRecord(0) <> ";" Then
                                    'incorrect rec0 open load file, save current record,  send serial load command
                                Else   'not expecting ";" if record  0 
                                    'end of all records, send dummy to cause ACK type response
                                    LastSerialResponse = XON.ToString + "0" + ACK.ToString + XOFF.ToString
                                    'restart timer for response from last rec
                                    tmrProcess.Enabled = True
                                    Return True
                                End If
                            End If

                        ElseIf sDataRecord.StartsWith(";LOW") Or sDataRecord.StartsWith("; LOW") Or sDataRecord.StartsWith("; Hi") Or sDataRecord.StartsWith("; Lo") Then
                            'must be a low speed record ';LOW_SPEED' or ';LOW 57600' message for  PC side msg

                            If DGV_Products.Rows.Item(nProductLoadSelectIndex).Cells(4).Value = "DSPIC33FJ256GP710" Or DGV_Products.Rows.Item(nProductLoadSelectIndex).Cells(4).Value = "PIC24HJ256GP206A" Then
                                'end with a high speed validator ending

                                SS_Status.Items.Item(0).Text = "Starting Boot initialization ... Please wait.. "
                                ' For the two listed chip identifiers the low/high speed line is
                                ' actually sent. The wait then lasts up to eleven seconds or until
                                ' more than five bytes are waiting, and any waiting bytes are
                                ' read.
                                SS_Status.Refresh()
                                SS_Status.Show()
                                bstatus = SendDataRecord(sDataRecord)
                                TmrReceive.Enabled = False
                                If bstatus = False Then
                                    LastSerialResponse = ""
                                End If
                                Dim tstamp As DateTime = Now()
                                Do Until DateDiff(DateInterval.Second, tstamp, Now) >= 11
                                    SS_Status.Items.Item(0).Text = "Init Boot Waiting.. " + (10 - DateDiff(DateInterval.Second, tstamp, Now)).ToString + " seconds"
                                    SS_Status.Refresh()
                                    SS_Status.Show()
                                    If SerialPortLoad.BytesToRead > 5 Then Exit Do
                                Loop
                                SS_Status.Items.Item(0).Text = ""
                                SS_Status.Refresh()
                                SS_Status.Show()
                                tmrProcess.Enabled = True
                                If SerialPortLoad.BytesToRead > 0 Then
                                    bstatus = Receive_DataResponse(True)
                                    TmrReceive.Enabled = False
                                    tmrProcess.Enabled = False
                                End If
                                'response should be 0 since this initializes boot from code
                                If DGV_Products.Rows.Item(nProductLoadSelectIndex).Cells(0).Value = "Controlview xhd" Or DGV_Products.Rows.Item(nProductLoadSelectIndex).Cells(0).Value = "AutoPresenter" Then
                                    ' For the two listed column 0 product names, a reply without
                                    ' "06" is replaced by the synthetic acknowledgement and the
                                    ' step counts as success whatever the send returned.
                                    If LastSerialResponse.Contains("06") = False Then LastSerialResponse = XON.ToString + "0" + ACK.ToString + XOFF.ToString
                                    bstatus = True
                                End If
                                'restart timer only if a response was expected, don't restart timer if waiting for second response
                                tmrProcess.Enabled = True
                                Return bstatus
                            Else
                                'end of all records, send dummy to cause ACK type response
                                LastSerialResponse = XON.ToString + "0" + ACK.ToString + XOFF.ToString
                                'restart timer for response from last rec
                                tmrProcess.Enabled = True
                                Return True
                            End If
                            'not expecting ";" if record  0 or 1,  send current record

                        ElseIf sDataRecord(0) = ";" Then
                            'end of all records, send dummy to cause ACK type response
                            LastSerialResponse = XON.ToString + "0" + ACK.ToString + XOFF.ToString
                            'restart timer for response from last rec
                            tmrProcess.Enabled = True
                            ' Any other ";" line, including the trailing end-of-records line, is
                            ' answered with the synthetic acknowledgement and never sent.
                            Return True

                        Else
                            ' A "#" line that matches none of the prefixes returns False without
                            ' setting bLoadfailed.
                            Return False
                        End If
                    End If
                Else
                    Return False
                End If
            Catch ex As Exception
                ' This also catches the index error from an empty line, so a blank line in the
                ' file ends the load here.
                MsgBox("File Read error (" & ex.Message & ") Load terminated", MsgBoxStyle.Exclamation, "LanneVo-Send Record")
                SS_Status.Items.Item(0).Text = "Load Failed"
                bLoadfailed = True
                TmrReceive.Enabled = False
                Return False
            End Try

            ' A line that survives the branches above must begin with ":" or ";". Anything else is
            ' treated as a corrupt file.
            If (sDataRecord Is Nothing) = True Or sDataRecord.Length = 0 Or (sDataRecord(0) <> ":" And sDataRecord(0) <> ";") Then

                MsgBox("Load File corrupted. Load terminated", MsgBoxStyle.Exclamation, "LanneVo-Send Record")
                SS_Status.Items.Item(0).Text = "Load Failed"
                bLoadfailed = True
                TmrReceive.Enabled = False
                Return False
            End If

        ElseIf sDataRecord.Length > 0 AndAlso (sDataRecord(0) = ";" Or sDataRecord(0) = ";") Then
            ' A pending ";" record at this point gets the synthetic acknowledgement again, with
            ' the receive timer running instead of tmrProcess.
            LastSerialResponse = XON.ToString + "0" + ACK.ToString + XOFF.ToString
            TmrReceive.Enabled = True
            Return (True)

        Else
            ' The count grows on every resend of the same pending record. Example: the counter
            ' reaches 11 on the eleventh resend in a row, and the load aborts instead of sending.
            nSendRetryCount += 1
            If nSendRetryCount > 10 Then
                MsgBox("Send retry failed. Load terminated", MsgBoxStyle.Exclamation, "LanneVo-Send Record")
                SS_Status.Items.Item(0).Text = "Load Failed"
                bLoadfailed = True
                TmrReceive.Enabled = False
                Return False

            Else
                SS_Status.Items.Item(0).Text = sDataRecord & " Retry " & nSendRetryCount.ToString
                SS_Status.Refresh()
            End If
        End If

        ' This is reached from the retry path when only the saved first record is pending. The
        ' saved record is moved into sDataRecord so that it, and not an empty string, is sent.
        If sDataRecord.Length = 0 And sFirstRecord.Length > 0 Then
            sDataRecord = sFirstRecord
            sFirstRecord = ""
        End If

        Return SendDataRecord(sDataRecord)


    End Function

    ''' <summary>
    ''' Writes one record terminated by a carriage return, then returns whatever
    ''' Receive_DataResponse reports. The optional flag is passed on unchanged to
    ''' Receive_DataResponse. A closed port returns False with no message and without setting
    ''' bLoadfailed.
    ''' </summary>
    Private Function SendDataRecord(ByVal sSendRecord As String, Optional ByVal bReStartProcessTimer As Boolean = True) As Boolean
        tmrProcess.Enabled = False
        ' Surrounding whitespace is trimmed so the device sees only the record text followed by
        ' CR.
        Dim schkString As String = sSendRecord.Trim + ControlChars.Cr
        If schkString.Length > 0 Then
            Try
                If SerialPortLoad.IsOpen = True Then
                    ' Old input and the previous response text are discarded first, so the reply
                    ' examined belongs to this record only.
                    SerialPortLoad.DiscardInBuffer()
                    SerialPortLoad.DiscardOutBuffer()
                    LastSerialResponse = ""
                    LastErrorResponse = ""
                    SerialPortLoad.Write(schkString)
                    Return Receive_DataResponse(bReStartProcessTimer)

                End If

            Catch ex As Exception
                MsgBox("Send data to device failed. Error: " + ex.Message, MsgBoxStyle.Critical, "LanneVo-SendData")
                SS_Status.Items.Item(0).Text = "Load Failed"
                bLoadfailed = True
                TmrReceive.Enabled = False
            End Try
        End If
        Return False

    End Function

    ''' <summary>
    ''' Sends sData as raw bytes, two hex digits per byte. For example "0A1F" writes the characters
    ''' for 0x0A and 0x1F.
    ''' </summary>
    Public Function SendHexData(ByVal sData As String) As Boolean
        Dim ncount As Integer = 0
        Dim nbyte As Integer = 0

        Try
            SerialPortLoad.DiscardInBuffer()
            SerialPortLoad.DiscardOutBuffer()
            LastSerialResponse = ""
            LastErrorResponse = ""
            Try
                ncount = 0
                While ncount < sData.Length
                    ' An odd-length string makes Substring throw on the last pair after the
                    ' earlier bytes have already been written. The inner Catch then returns False.
                    nbyte = Val("&h" + sData.Substring(ncount, 2))
                    SerialPortLoad.Write(Chr(nbyte))
                    ncount += 2
                End While
            Catch ex As Exception
                SS_Status.Items.Item(0).Text = "Write Failed: " + ex.Message
                SS_Status.Refresh()
                Return False
            End Try
        Catch ex As Exception
            SS_Status.Items.Item(0).Text = "Port error: " + ex.Message
            SS_Status.Refresh()
            Return False
        End Try


        Return True

    End Function

    ''' <summary>
    ''' Opens the port at 9600 baud, then sends bytes 1 through nWriteData(0) - 1. The first byte is
    ''' a count that includes itself: with nWriteData(0) = 5, bytes 1 to 4 are written and byte 0 is
    ''' not.
    ''' </summary>
    Public Function SendBinaryData(ByVal nWriteData() As Byte) As Integer
        Dim ncount As Integer = 0

        Try
            OpenSerialForSerialCommands(9600)
            SerialPortLoad.DiscardInBuffer()
            SerialPortLoad.DiscardOutBuffer()
            LastSerialResponse = ""
            LastErrorResponse = ""
            Try
                For ncount = 1 To CInt(nWriteData(0)) - 1
                    SerialPortLoad.Write(Chr(nWriteData(ncount)))
                Next

            Catch ex As Exception
                SS_Status.Items.Item(0).Text = "Write Failed: " + ex.Message
                SS_Status.Refresh()
                Return -1
            End Try
        Catch ex As Exception
            SS_Status.Items.Item(0).Text = "Port error: " + ex.Message
            SS_Status.Refresh()
            Return -1
        End Try


        Return 0

    End Function

    ''' <summary>
    ''' Reads a reply and returns it as text, writing progress to the given StatusStrip. It first
    ''' waits for any byte, giving up with "" once the elapsed whole seconds exceed 10. It then
    ''' keeps reading until no byte arrives within about one second of the previous one.
    ''' </summary>
    Public Function Receive_Binary_Serial_Data(ByVal nAsciiResp As Boolean, ByVal sStatus As String, ByRef ostatus As StatusStrip) As String
        Dim ncount As Integer = 0
        Dim nbyte As Integer = 0

        Dim schar As String = ""
        Dim sresponse As String = ""
        Dim tstamp As DateTime = Now()

        ostatus.Items.Item(0).Text = sStatus
        Try
            ' BytesToRead is converted to Boolean, so the loop ends as soon as the count is
            ' nonzero.
            Do Until SerialPortLoad.BytesToRead
                ostatus.Items.Item(0).Text = sStatus
                ostatus.Refresh()
                If DateDiff(DateInterval.Second, tstamp, Now) > 10 Then
                    ostatus.Items.Item(0).Text = "Read Timeout."
                    ostatus.Refresh()
                    Return ""
                End If
            Loop

            Do While (SerialPortLoad.BytesToRead > 0)
                nbyte = SerialPortLoad.ReadByte()
                ' In ASCII mode, bytes 32 to 127 are added as characters, and only those bytes
                ' skip the ncount increment below.
                If nAsciiResp = True And nbyte >= 32 And nbyte <= 127 Then
                    schar = Chr(nbyte)
                    sresponse += schar
                Else
                    schar = Hex(nbyte)

                    If nAsciiResp = True Then
                        ' In ASCII mode a non-printable byte is shown only if it is the first
                        ' non-printable byte, is not hex 2, is the last byte waiting, and is not
                        ' hex 3 or D. It then appears as bracketed hex, for example 0x6 as "[06]
                        ' ". All other non-printable bytes are dropped.
                        If ncount = 0 And schar <> "2" And (SerialPortLoad.BytesToRead = 0 And schar <> "3" And schar <> "D") Then
                            If schar.Length = 1 Then
                                sresponse += "[0" & schar & "] "
                            Else
                                sresponse += "[" & schar & "] "
                            End If
                        End If
                    Else
                        ' In binary mode every byte becomes two hex digits and a space. For
                        ' example 0x6 and 0x41 give "06 41 ".
                        If schar.Length = 1 Then
                            sresponse += "0" + schar + " "
                        Else
                            sresponse += schar + " "
                        End If

                    End If
                    ncount += 1
                End If
                ' The next byte is waited for up to a second after the last one.
                tstamp = Now()
                Do
                    If SerialPortLoad.BytesToRead Then Exit Do
                Loop Until DateDiff(DateInterval.Second, tstamp, Now) >= 1
            Loop
            ostatus.Items.Item(0).Text = ""

            Return sresponse
        Catch ex As Exception
            ostatus.Items.Item(0).Text = "Read Failed: " + ex.Message
            ostatus.Refresh()

        End Try

        ' Reached only after an exception. The status text shows the error and the caller gets an
        ' empty string, the same as on timeout.
        Return ""

    End Function

    ''' <summary>
    ''' Adds each waiting byte to LastSerialResponse as two hex digits without clearing it first, so
    ''' repeated calls build on the earlier text. Returns False on timeout or read error.
    ''' </summary>
    Public Function Receive_ASCII_HEX_Data(ByVal sStatus As String) As Boolean
        Dim sresponse As String = ""
        Dim tstamp As DateTime = Now()

        Try

            ' The wait for the first byte matches Receive_Binary_Serial_Data: it continues while
            ' the elapsed whole seconds are 10 or fewer.
            Do Until SerialPortLoad.BytesToRead
                SS_Status.Items.Item(0).Text = sStatus
                SS_Status.Refresh()
                If DateDiff(DateInterval.Second, tstamp, Now) > 10 Then
                    SS_Status.Items.Item(0).Text = "Read Timeout."
                    SS_Status.Refresh()
                    Return False
                End If
            Loop

            ' Only bytes already in the buffer are taken, with no pause for late bytes. For
            ' example bytes 0x06 and 0x1B add "061B".
            Do While (SerialPortLoad.BytesToRead > 0)
                sresponse = Hex(SerialPortLoad.ReadByte())
                If sresponse.Length = 1 Then LastSerialResponse += "0"
                LastSerialResponse += sresponse
            Loop

            ' Success leaves the last status text in place; it is not cleared as in
            ' Receive_Binary_Serial_Data.
            Return True

        Catch ex As Exception
            SS_Status.Items.Item(0).Text = "Read Failed: " + ex.Message
            SS_Status.Refresh()

        End Try

        Return False

    End Function

End Class
