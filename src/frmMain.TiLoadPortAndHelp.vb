' Lets the user pick a firmware file for the selected product row, then streams it to the device
' over SerialPortLoad, and also handles the serial-port and help menus. BtnNewLoadFile_Click fills
' sLoadFilePath and enables BtnStart. StartTI_Load then reads the whole file, sends a start
' command, waits for a READY reply and writes the bytes in 16-byte blocks through WriteTiBlock,
' each of which must be answered with ACK. It then appends a two-byte checksum and waits for a
' final ACK. Progress and failure are shared through form fields such as bLoadfailed, bUserCancel,
' LastSerialResponse and the status strip, and SelectSerialPort and CheckSerial test-open a chosen
' port and roll the setting back when that fails.
Imports System.IO
Imports System.IO.Ports
Imports System.Threading

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Form Variables"
#End Region
#Region "Form Constants"
#End Region

#Region "TI Firmware Load Code"
    ''' <summary>
    ''' Builds a file filter from the product grid row at nProductLoadSelectIndex and lets the user
    ''' pick a file. When CheckLoadFile passes it, the name and folder go back into the row, the
    ''' grid's table is saved to XML, and the load fields that StartTI_Load uses are filled. Column
    ''' 2 holds the folder, column 1 the file name, column 4 the processor type and column 5 a
    ''' file-name prefix.
    ''' </summary>
    Private Sub BtnNewLoadFile_Click(sender As System.Object, e As System.EventArgs) Handles BtnNewLoadFile.Click
        Dim sLoadFileTypes As String = ""
        Dim dlgOpenFile As OpenFileDialog = New OpenFileDialog

        If nProductLoadSelectIndex > -1 Then
            'Use Select Product Load--------------------------------------------------------------------------------
            BtnStart.Enabled = False
            ' Clearing the previous selection first means a cancelled or rejected pick leaves
            ' BtnStart disabled and no stale path or length behind.
            sLoadFilePath = ""
            nLoadFileLength = 0
            lblDate.Text = ""
            lblPath.Text = ""
            lblLoadFileName.Text = ""
            SS_Status.Items.Item(0).Text = ""
            SS_Status.Items.Item(1).Text = ""
            PnlStatus.BackColor = Color.White
            PnlStatus.Refresh()
            ' When btnSetLoadFileName is shown, selection goes through DoSetFirmwareLoadFile and
            ' the dialog below is skipped.
            If btnSetLoadFileName.Visible Then
                'Cant upload without password
                Call DoSetFirmwareLoadFile()
                Exit Sub
            End If
            Try
                With dlgOpenFile
                    If nProductLoadSelectIndex = -1 Then
                        MsgBox("Product not selected")
                        Exit Sub
                    End If
                    ' Start browsing in the folder last saved for this product, or in the
                    ' program's folder when none is stored.
                    If DGV_Products.Rows(nProductLoadSelectIndex).Cells(2).Value <> "" Then
                        .InitialDirectory = CStr(DGV_Products.Rows(nProductLoadSelectIndex).Cells(2).Value)
                    Else
                        .InitialDirectory = My.Application.Info.DirectoryPath
                    End If
                    ' The processor type text picks the file extension. In factory test mode any
                    ' file with that extension is offered; otherwise only names beginning with the
                    ' product's prefix are offered.
                    If DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).FormattedValue.ToString.ToUpper.Contains("ADSP-21479") _
                    Or DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).FormattedValue.ToString.ToUpper.Contains("ADSP-21489") Then
                        'Processor is Audio Transformer   
                        If bFactoryTestMode Then
                            sLoadFileTypes = "*.ldr"
                        Else
                            sLoadFileTypes = DGV_Products.Rows(nProductLoadSelectIndex).Cells(5).Value.ToString & "*.ldr"
                        End If
                    ElseIf DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).FormattedValue.ToString.ToUpper.Contains("TMS320C5535") Then
                        'Camera processor
                        If bFactoryTestMode Then
                            sLoadFileTypes = "*.bin"
                        Else
                            sLoadFileTypes = DGV_Products.Rows(nProductLoadSelectIndex).Cells(5).Value.ToString & "*.bin"
                        End If
                    ElseIf DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).FormattedValue.ToString.ToUpper.Contains("FPGA") Then
                        'FPGA processor
                        If bFactoryTestMode Then
                            sLoadFileTypes = "*.flash"
                        Else
                            sLoadFileTypes = DGV_Products.Rows(nProductLoadSelectIndex).Cells(5).Value.ToString & "*.flash"
                        End If
                    Else
                        'Microcontroller processor
                        If bFactoryTestMode Then
                            sLoadFileTypes = "*.hex"
                        Else
                            sLoadFileTypes = DGV_Products.Rows(nProductLoadSelectIndex).Cells(5).Value.ToString & "*.hex"
                            ' Column 5 may list several prefixes joined by '+'. For example
                            ' 'AB+CD' gives 'AB+CD*.hex', which becomes 'AB*.hex; CD*.hex', two
                            ' patterns in one filter.
                            sLoadFileTypes = sLoadFileTypes.Replace("+", "*.hex; ")
                        End If
                    End If
                    ' The filter text is a description, a bar, then the pattern list.
                    .Filter = "Load Files (" & sLoadFileTypes & ") | " & sLoadFileTypes

                    .CheckFileExists = True
                    .CheckPathExists = True
                    .Title = "Select " & DGV_Products.Rows(nProductLoadSelectIndex).Cells(0).Value.ToString & " Load File"
                    .ShowDialog()
                    ' An empty FileName means the dialog was cancelled, and nothing else changes.
                    If (.FileName <> "") Then
                        If CheckLoadFile(.FileName) Then
                            ' Splits the full path at its last separator: the name goes to column
                            ' 1 and the folder to column 2.
                            DGV_Products.Rows(nProductLoadSelectIndex).Cells(1).Value = .FileName.Substring(.FileName.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
                            DGV_Products.Rows(nProductLoadSelectIndex).Cells(2).Value = .FileName.Substring(0, .FileName.LastIndexOf(IO.Path.DirectorySeparatorChar))
                            ' Commits any pending cell edit so the table written next holds the
                            ' new values.
                            If DGV_Products.IsCurrentRowDirty() = True Then DGV_Products.EndEdit()
                            CType(DGV_Products.DataSource, DataTable).WriteXml(sUserApplicationDirectory & "\LanneVo_ProductInfo.xml")
                            sLoadFilePath = .FileName
                            ' The length and date are read from the chosen file itself, not from
                            ' the grid.
                            nLoadFileLength = FileLen(.FileName)
                            lblDate.Text = FileDateTime(.FileName)
                            lblLoadFileName.Text = CStr(DGV_Products.Rows(nProductLoadSelectIndex).Cells(1).Value)
                            lblPath.Text = CStr(DGV_Products.Rows(nProductLoadSelectIndex).Cells(2).Value)
                            BtnStart.Enabled = True
                        End If
                    End If
                    dlgOpenFile.Dispose()
                    dlgOpenFile = Nothing
                End With
            Catch ex As Exception
                MsgBox("Load File Select failed. " & ex.Message, MsgBoxStyle.Exclamation, "LanneVo-BtnNewLoadFile_Click")
            End Try
            ' End Select Product Load-------------------------------------------------------------------------
           
        End If
    End Sub
    ''' <summary>
    ''' Runs the whole firmware transfer on the calling thread, refreshing controls by hand so
    ''' progress shows; the outcome is left in bLoadfailed and the status strip. Steps in order:
    ''' read the file, send the start command, wait for a reply within 10 seconds, confirm READY,
    ''' stream 16-byte blocks, send the checksum, then wait up to 240 seconds for the install ACK.
    ''' </summary>
    Private Sub StartTI_Load(ByVal sLoadFilePath As String)
        Dim sTransferBlock As String = ""
        Dim dTimeoutStart As DateTime = Now
        Dim nELapseTime As Integer = 0
        Dim nTotalAddress As ULong = 0
        Dim sFirmwareLoadCmd As String = ""
        Dim nOutputChar As Integer = 0
        Dim nBlockCount As Integer = 0
        Dim ELapseTime As DateTime = Now
        Dim nELapseSec As Long = 0
        Dim nInstallHour As Long = 0
        Dim nInstallMin As Long = 0
        Dim nInstallSec As Long = 0
        Dim nLastInstallSec As Long = 0

        Try
            ' ReadAllBytes replaces the array with one exactly the file's length, so TiLoadFile
            ' indexes 0 to TiLoadSize-1 hold the image.
            TiLoadSize = FileLen(sLoadFilePath)
            'Initialize array
            ReDim TiLoadFile(CInt(TiLoadSize))
            'fill array
            TiLoadFile = File.ReadAllBytes(sLoadFilePath)
        Catch ex As Exception
            ' Any failure reading the file ends the load before anything is sent to the device.
            MsgBox(CboProducts.Text & " Failed. " & ex.Message, MsgBoxStyle.Exclamation, "LanneVo-StartTI_Load")
            SS_Status.Items.Item(0).Text = CboProducts.Text & " Failed. " & ex.Message
            SS_Status.Refresh()
            bLoadfailed = True
            Exit Sub
        End Try
        PBLoadProgress.Value = 0
        ' Progress is counted in bytes, matching nTotalAddress below.
        PBLoadProgress.Maximum = TiLoadSize
        PnlStatus.BackColor = Color.White
        PnlStatus.Refresh()
        bLoadfailed = False
        bUserCancel = False
        tmrProcess.Enabled = False
        sDataRecord = ""
        Me.Text = MyExeName
        ELapseTime = Now
        ' BtnStart doubles as the cancel button during the transfer; a press is seen through
        ' bUserCancel, which is checked after each block.
        BtnStart.Text = "Cancel"
        ToolTips.SetToolTip(BtnStart, "Cancel firmware load")
        bUserCancel = False
        BtnStart.Enabled = True

        LastSerialResponse = ""
        LastErrorResponse = ""
        'Prepare Load start command
        If sLoadFilePath.ToLower.Contains("mixamp_") Or sLoadFilePath.ToLower.Contains("audiobridge_") Then
            ' The start command carries the byte count and is chosen by a product name found in
            ' the file path: 'bl' for one group of names, 'ml' for the microphone names.
            sFirmwareLoadCmd = "bl " & TiLoadSize.ToString
        ElseIf sLoadFilePath.ToLower.Contains("easymic") Or sLoadFilePath.ToLower.Contains("tablemic") Or sLoadFilePath.ToLower.Contains("ceilingmic") Then
            sFirmwareLoadCmd = "ml " & TiLoadSize.ToString
        End If


        ELapseTime = Now
        SS_Status.Items.Item(0).Text = " Sending Firmware Load request. Please Wait..."
        SS_Status.Refresh()
        Call SendFPGADataRecord(sFirmwareLoadCmd, False, True)
        dTimeoutStart = Now
        Try
            nELapseTime = 0
            ' Polls for up to 10 seconds, checking only when the whole-second count changes, and
            ' stops early once more than four bytes are waiting.
            While DateDiff(DateInterval.Second, dTimeoutStart, Now) < 10
                If DateDiff(DateInterval.Second, dTimeoutStart, Now) <> nELapseTime Then
                    nELapseTime = CInt(DateDiff(DateInterval.Second, dTimeoutStart, Now))
                    If SerialPortLoad.BytesToRead > 4 Then Exit While
                End If
            End While
        Catch ex As Exception
            MsgBox(CboProducts.Text & " Read Record failed :" & ex.Message, MsgBoxStyle.Exclamation, "LanneVo-StartTI_Load")
            SS_Status.Items.Item(0).Text = CboProducts.Text & " Read Record failed :" & ex.Message
            SS_Status.Refresh()
            bLoadfailed = True
            Exit Sub
        End Try
        SS_Status.Items.Item(0).Text = " Firmware Load request response pending. Please Wait..."
        SS_Status.Refresh()
        ' The checks below examine LastSerialResponse after this call. Nothing there means
        ' timeout. Text containing 4199 is shown as the device's own failure message, cut from its
        ' last 4199 and stripped of line breaks and '>' prompts.
        Call Receive_FPGADataResponse()
        If LastSerialResponse.Length = 0 Then
            MsgBox(CboProducts.Text & " Device start Firmware load failed. Timeout ", MsgBoxStyle.Exclamation, "LanneVo-StartTI_Load")
            SS_Status.Items.Item(0).Text = CboProducts.Text & " Device start Firmware load failed. Timeout "
            SS_Status.Refresh()
            bLoadfailed = True
            Exit Sub
        ElseIf LastSerialResponse.ToUpper.Contains("4199") Then
            LastSerialResponse = LastSerialResponse.Substring(LastSerialResponse.LastIndexOf("4199"))
            LastSerialResponse = LastSerialResponse.Replace(ControlChars.Cr, " ")
            LastSerialResponse = LastSerialResponse.Replace(ControlChars.Lf, " ")
            LastSerialResponse = LastSerialResponse.Replace(">", " ")
            LastSerialResponse = LastSerialResponse.Trim
            SS_Status.Items.Item(0).Text = CboProducts.Text & " Load failed. " & LastSerialResponse
            SS_Status.Refresh()
            bLoadfailed = True
            Exit Sub
        End If

        Try
            ' This wait reuses dTimeoutStart, so both waits share one 10-second window; it keeps
            ' reading until a reply contains READY.
            While DateDiff(DateInterval.Second, dTimeoutStart, Now) < 10
                If DateDiff(DateInterval.Second, dTimeoutStart, Now) <> nELapseTime Then
                    nELapseTime = CInt(DateDiff(DateInterval.Second, dTimeoutStart, Now))
                    If SerialPortLoad.BytesToRead > 0 Then
                        Call Receive_FPGADataResponse()
                    End If
                    If LastSerialResponse.Length > 0 AndAlso LastSerialResponse.ToUpper.Contains("READY") Then
                        SS_Status.Items.Item(0).Text = " Firmware Load request accepted. Please Wait..."
                        SS_Status.Refresh()
                        Exit While
                    End If
                End If
            End While
            ' Leaving the loop without READY is a failure, reported as a timeout when nothing at
            ' all was received.
            If LastSerialResponse.Length > 0 Then
                If Not LastSerialResponse.ToUpper.Contains("READY") Then
                    MsgBox(CboProducts.Text & " Device start Firmware load failed. ", MsgBoxStyle.Exclamation, "LanneVo-StartTI_Load")
                    SS_Status.Items.Item(0).Text = CboProducts.Text & " Device start Firmware load failed. "
                    SS_Status.Refresh()
                    bLoadfailed = True
                    Exit Sub
                End If
            Else
                MsgBox(CboProducts.Text & " Device start Firmware load failed. Timeout ", MsgBoxStyle.Exclamation, "LanneVo-StartTI_Load")
                SS_Status.Items.Item(0).Text = CboProducts.Text & " Device start Firmware load failed. Timeout "
                SS_Status.Refresh()
                bLoadfailed = True
                Exit Sub
            End If
        Catch ex As Exception
            MsgBox(CboProducts.Text & " Read Record failed :" & ex.Message, MsgBoxStyle.Exclamation, "LanneVo-StartTI_Load")
            SS_Status.Items.Item(0).Text = CboProducts.Text & " Read Record failed :" & ex.Message
            SS_Status.Refresh()
            bLoadfailed = True
            Exit Sub
        End Try
        'Recieved ready send firmware 
        TiLoadChecksum = 0
        nBlockCount = 0
        SS_Status.Items.Item(0).Text = " Firmware Load request accepted. Please Wait..."
        SS_Status.Refresh()
        ' Each pass takes one byte and adds it to a 16-bit running sum. Bytes gather in
        ' sTransferBlock until the 16th (nBlockCount 15), when the block is written and must be
        ' acknowledged. For a 40-byte file, bytes 0-15 and 16-31 go as blocks, and 32-39 stay
        ' pending for the remainder write after the loop.
        While nTotalAddress < TiLoadSize And bLoadfailed = False
            'setup send buffer
            nOutputChar = TiLoadFile(CInt(nTotalAddress))
            ' Chr keeps each byte value 0-255 as one character, and the string is written to the
            ' port in that form.
            sTransferBlock &= Chr(nOutputChar)
            TiLoadChecksum += nOutputChar
            TiLoadChecksum = TiLoadChecksum And 65535
            If nBlockCount = 15 Then
                'send block
                If WriteTiBlock(sTransferBlock) = 0 Then
                    'Write failed
                    bLoadfailed = True
                    ' nTotalAddress has not advanced yet here, so it points at the block's last
                    ' byte; dividing by 16 gives about the block number.
                    SS_Status.Items.Item(0).Text = "Write Firmware block " & Format((nTotalAddress / 16), "0.") & " failed"
                    SS_Status.Refresh()
                End If
                PnlStatus.Refresh()
                nBlockCount = 0
                sTransferBlock = ""
                nTotalAddress += 1
                ' The progress value is the number of bytes sent so far.
                PBLoadProgress.Value = CInt(nTotalAddress)
                SS_Status.Refresh()
                'check if user canceled
                If bUserCancel Then
                    SS_Status.Items.Item(0).Text = "User requested Firmware load cancel"
                    SS_Status.Refresh()
                    bLoadfailed = True
                Else
                    ' The % in the format multiplies the fraction by 100, so 512 of 1024 bytes
                    ' shows ' 50% Complete'.
                    Me.Text = MyExeName & Format((nTotalAddress / TiLoadSize), " 00% Complete")
                    Me.Refresh()
                End If
                nInstallHour = 0
                nInstallMin = 0
                ' Splits the elapsed seconds into h:m:s. For 3725 seconds that is 1 hour, then 125
                ' gives 2 minutes, leaving 5, shown as 01:02:05.
                nELapseSec = DateDiff(DateInterval.Second, ELapseTime, Now)
                If nELapseSec > 3599 Then
                    nInstallHour = nELapseSec \ 3600
                    nELapseSec -= nInstallHour * 3600
                End If
                If nELapseSec > 59 Then
                    nInstallMin = nELapseSec \ 60
                    nELapseSec -= nInstallMin * 60
                End If
                SS_Status.Items.Item(0).Text = "Block " & CStr(nTotalAddress \ 16) & " of " & CStr(TiLoadSize \ 16) & " Transfered"
                SS_Status.Items.Item(1).Text = Format(nInstallHour, "00") & ":" & Format(nInstallMin, "00") & ":" & Format(nELapseSec, "00")
                SS_Status.Refresh()
            Else
                nTotalAddress += 1
                nBlockCount += 1
            End If
        End While
        ' Only a run that reached the end of the file without a failure or cancel finishes the
        ' transfer.
        If bLoadfailed = False And nTotalAddress = TiLoadSize Then
            'Finished send remainder of block if there is one
            If nBlockCount = 0 Then
                'no partial block to send
            ElseIf WriteTiBlock(sTransferBlock) = 0 Then
                'Write failed
                bLoadfailed = True
                SS_Status.Items.Item(0).Text = "Write Firmware last block failed"
                SS_Status.Refresh()
            End If

            If bLoadfailed = False Then
                'Send byte_swapped checksum
                TiLoadChecksum = (TiLoadChecksum Xor 65535)
                TiLoadChecksum = TiLoadChecksum And 65535
                TiLoadChecksum += 1
                sTransferBlock = Chr((TiLoadChecksum And 65280) >> 8)
                sTransferBlock &= Chr(TiLoadChecksum And 255)
                SS_Status.Items.Item(0).Text = "Checksum=" & Hex(Asc(sTransferBlock.Substring(0, 1))) & " " & Hex(Asc(sTransferBlock.Substring(1, 1)))
                If WriteTiBlock(sTransferBlock) = 0 Then
                    'Write failed
                    bLoadfailed = True
                    SS_Status.Items.Item(0).Text = "Write Firmware checksum failed"
                    SS_Status.Refresh()
                End If
            End If
            If bLoadfailed = False Then
                'Receive install successful response
                LastSerialResponse = ""
                SS_Status.Items.Item(0).Text = " Please Wait.. Installing Firmware"
                SS_Status.Refresh()
                dTimeoutStart = Now
                ' Failure is preset, so only an ACK (Chr(ACK)) within 240 seconds clears it. Timing
                ' out or reading any other character leaves the load marked failed.
                bLoadfailed = True
                While DateDiff(DateInterval.Second, dTimeoutStart, Now) < 240
                    ' Each character read replaces LastSerialResponse; a character other than ACK
                    ' does not end the wait, which goes on until an ACK arrives or 240 seconds
                    ' pass.
                    If SerialPortLoad.BytesToRead > 0 Then
                        LastSerialResponse = Convert.ToChar(SerialPortLoad.ReadChar).ToString
                        If LastSerialResponse.Substring(0, 1) = Chr(ACK) Then
                            SS_Status.Items.Item(0).Text = "Firmware Load and Install Successful"
                            Me.Text = MyExeName & " 100% Complete"
                            Me.Refresh()
                            bLoadfailed = False
                            Exit Sub
                        End If
                    End If
                    nInstallHour = 0
                    nInstallMin = 0
                    ' Elapsed time counts from the start of the transfer, not from this wait. The
                    ' display and the lime/white flash of PnlStatus change only when a new second
                    ' is reached.
                    nELapseSec = DateDiff(DateInterval.Second, ELapseTime, Now)
                    If nELapseSec > 3599 Then
                        nInstallHour = nELapseSec \ 3600
                        nELapseSec -= nInstallHour * 3600
                    End If
                    If nELapseSec > 59 Then
                        nInstallMin = nELapseSec \ 60
                        nInstallSec = nELapseSec - (nInstallMin * 60)
                    Else
                        nInstallSec = nELapseSec
                    End If
                    If nLastInstallSec <> nInstallSec Then
                        SS_Status.Items.Item(1).Text = Format(nInstallHour, "00") & ":" & Format(nInstallMin, "00") & ":" & Format(nInstallSec, "00")
                        SS_Status.Refresh()
                        nLastInstallSec = nInstallSec
                        If PnlStatus.BackColor = Color.Lime Then
                            PnlStatus.BackColor = Color.White
                        Else
                            PnlStatus.BackColor = Color.Lime
                        End If
                        PnlStatus.Refresh()
                    End If
                End While
                ' Reached only when 240 seconds pass without an ACK.
                SS_Status.Items.Item(0).Text = "Firmware Load Failed"
                Me.Text = MyExeName
                SS_Status.Refresh()
                Me.Refresh()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Writes one block and, by default, waits up to nMaxWaitTime seconds for one reply character.
    ''' Returns -1 when that character is ACK. Returns 0 when it is something else or no reply
    ''' arrives, because Exit Function then leaves the default 0. When not waiting, or when the port
    ''' is closed or the block is empty, it returns -1. On an exception it sets bLoadfailed, which
    ''' stops StartTI_Load's send loop even though -1 is returned.
    ''' </summary>
    Private Function WriteTiBlock(ByVal sOutputTiBlock As String, Optional ByVal bWaitResponse As Boolean = True, Optional ByVal nMaxWaitTime As Integer = 5) As Integer
        PnlStatus.BackColor = Color.Green
        PnlStatus.Refresh()
        If sOutputTiBlock.Length > 0 Then
            Try
                If SerialPortLoad.IsOpen Then
                    ' Clearing both buffers first keeps stale bytes from being read as this
                    ' block's reply.
                    Call SerialPortLoad.DiscardInBuffer()
                    Call SerialPortLoad.DiscardOutBuffer()
                    LastSerialResponse = ""
                    LastErrorResponse = ""
                    SerialPortLoad.Write(sOutputTiBlock)
                    If bWaitResponse Then
                        If ReadTiBlockResponse(nMaxWaitTime) Then
                            If LastSerialResponse.Length > 0 Then
                                If LastSerialResponse.Substring(0, 1) = Chr(ACK) Then
                                    PnlStatus.BackColor = Color.White
                                    PnlStatus.Refresh()
                                    Return (-1)
                                Else
                                    Return (0)
                                End If
                            End If
                        End If
                        Exit Function
                    End If
                    Return (-1)
                End If
            Catch ex As Exception
                MsgBox("Send Firmware data to device failed. Error: " & ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "LanneVo-WriteTiBlock")
                SS_Status.Items(0).Text = "Load Failed"
                bLoadfailed = True
                TmrReceive.Enabled = False
            End Try
        End If
        Return (-1)
    End Function
    ''' <summary>
    ''' Waits up to nMaxWaitSeconds for the first byte, showing pnlWait red while waiting, then
    ''' appends every byte already waiting to LastSerialResponse. Returns False on a timeout with
    ''' nothing read, and on an exception, which also sets LastSerialResponse to TIMEOUT.
    ''' </summary>
    Private Function ReadTiResponse(Optional ByVal nMaxWaitSeconds As Integer = 5) As Boolean
        Dim StartTime As DateTime = Now
        Dim tmpString As String = ""

        Try
            pnlWait.BackColor = Color.Red
            pnlWait.Refresh()
            ' This is a busy loop. DateDiff counts whole-second boundaries, so the wait ends once
            ' that count passes nMaxWaitSeconds.
            Do Until SerialPortLoad.BytesToRead > 0
                If DateDiff(DateInterval.Second, StartTime, Now) > nMaxWaitSeconds Then
                    Return (False)
                End If
            Loop
            pnlWait.BackColor = Color.White
            pnlWait.Refresh()
            StartTime = Now
            While SerialPortLoad.BytesToRead > 0
                tmpString = Convert.ToChar(SerialPortLoad.ReadChar()).ToString
                LastSerialResponse &= tmpString
            End While
            Return (True)
        Catch ex As Exception
            SS_Status.Items(0).Text = "Read Failed: " & ex.Message
            SS_Status.Refresh()
            LastSerialResponse = "TIMEOUT"
            Return (False)
        End Try
    End Function
    ''' <summary>
    ''' Works like ReadTiResponse but reads exactly one character, which is all that WriteTiBlock
    ''' inspects for the ACK.
    ''' </summary>
    Private Function ReadTiBlockResponse(Optional ByVal nMaxWaitSeconds As Integer = 5) As Boolean
        Dim StartTime As DateTime = Now
        Dim tmpString As String = ""

        Try
            pnlWait.BackColor = Color.Red
            pnlWait.Refresh()
            Do Until SerialPortLoad.BytesToRead > 0
                If DateDiff(DateInterval.Second, StartTime, Now) > nMaxWaitSeconds Then
                    Return (False)
                End If
            Loop
            pnlWait.BackColor = Color.White
            pnlWait.Refresh()
            StartTime = Now
            tmpString = Convert.ToChar(SerialPortLoad.ReadChar()).ToString
            LastSerialResponse &= tmpString
            Return (True)
        Catch ex As Exception
            SS_Status.Items(0).Text = "Read Failed: " & ex.Message
            SS_Status.Refresh()
            LastSerialResponse = "TIMEOUT"
            Return (False)
        End Try
    End Function
#End Region

#Region "Select Serial Port"
    Private Sub SetupToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SetupToolStripMenuItem.Click
        Call SelectSerialPort()
    End Sub
    ''' <summary>
    ''' Opens frmSettings only when no firmware upgrade is running and the product list is enabled,
    ''' or after an earlier port error. A new port is kept only when CheckSerial can open it;
    ''' otherwise, or on Cancel, the previous CommPort is restored.
    ''' </summary>
    Private Sub SelectSerialPort()
        Dim PortForm As frmSettings
        Dim OldComPort As String = CommPort
        If (bFirmwareUpgradeActive = False And CboProducts.Enabled) Or bCommPortSelectError Then
            'Use select product setup
            PortForm = New frmSettings
            PortForm.comPort = ModSettings.CommPort
            ' Places the dialog a fifth of the way across and a third of the way down the main
            ' form.
            PortForm.Left = CInt(Me.Left + (Me.Width / 5))
            PortForm.Top = CInt(Me.Top + (Me.Height / 3))
            If PortForm.ShowDialog = Windows.Forms.DialogResult.OK Then
                ModSettings.CommPort = PortForm.comPort
                If CheckSerial Then
                    ' Settings are saved only after the port has passed the test.
                    SaveApplicationInfoSettings()
                    PortForm.Dispose()
                    CboProducts.Enabled = True
                    SetupToolStripMenuItem.Text = "&Setup " & ModSettings.CommPort
                    bCommPortSelectError = False
                Else
                    ModSettings.CommPort = OldComPort
                    PortForm.Dispose()
                End If
            Else
                ModSettings.CommPort = OldComPort
                PortForm.Dispose()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Tests the configured port by opening it through OpenSerialCommunications and closing it at
    ''' once; the connection used for a transfer is opened when a load starts. Any exception sets
    ''' bCommPortSelectError, which lets SelectSerialPort open the settings dialog again next time.
    ''' </summary>
    Private Function CheckSerial() As Boolean
        'comm port is initialized in Start Load
        If CboProducts.SelectedIndex = -1 AndAlso CboProducts.Items.Count > 0 Then
            CboProducts.SelectedIndex = 0
            nProductLoadSelectIndex = 0
        End If
        Try
            If OpenSerialCommunications() Then
                SerialPortLoad.Close()
                bCommPortSelectError = False
                Return (True)
            End If
        Catch ex As Exception
            bCommPortSelectError = True
        End Try
        Return (False)
    End Function
#End Region

#Region "Help And About Info"
    Private Sub AboutToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        Dim dlgAbout As New AboutBox
        dlgAbout.ShowDialog()
        dlgAbout.Dispose()
    End Sub
    Private Sub InstructionsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles InstructionsToolStripMenuItem.Click
        ' bInstructionsActive allows only one instructions window at a time, and a product must be
        ' selected for the window to open.
        If ModSettings.bInstructionsActive = False And CType(CboProducts.SelectedIndex, Integer) > -1 Then
            dlgInstructions = New frmInstructions
            ModSettings.bInstructionsActive = True
            With dlgInstructions
                .SelectedProductName = CType(CboProducts.SelectedItem, String)
                .Show()
            End With
        End If
    End Sub
#End Region

End Class
