' Drives a camera module over a serial link in two protocols, picked by the RBPanasonic and
' RBSanyo radio buttons or by a parameter. Panasonic commands are ASCII text framed by
' SendPanasonic; Sanyo commands are byte arrays checksummed by SendSanyo. Both go out through
' SendToCameraModule, and replies come back as strings from ReceiveCameraResponse.
' WriteFirmwareToCamera runs a fixed sequence: enter flash mode, EraseFlash, WriteDataToFlash to
' stream S2 records in blocks of up to 256 bytes, then compare GetFlashChecksum with a checksum
' computed from the file. WriteDefinitionToEEProm instead writes one EEPROM byte per
' "address,data" line through WriteEEPromByte. All steps report to the txtResponse log and
' elapsed-time clock through UpdateProgressStatus and return RTN_GOOD, RTN_ERROR or RTN_TIMEOUT.
Imports System.IO
Imports System.IO.Ports
Imports System.Runtime.InteropServices
Imports LanneVo.modGP_MH322API

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Module Variables

    Public Function WriteEEPromByte(ByVal sAddress As String, ByVal sData As String) As Integer
        'Returns  0 - OK write to EEProm
        'Else error code
        ' -1-Illegal Address
        ' -2  No Response
        ' -3  Write Fail
        Dim nIndex2 As Integer
        ' Character layout of the Panasonic template, counted from zero: 4-7 hold the address,
        ' 12-13 the data and 15-16 the checksum, and all three are overwritten in place below.
        Dim bWriteCommand() As Byte = System.Text.Encoding.ASCII.GetBytes("%WE:0000:01:00:00")
        ' Sanyo template: bytes 3-6 take one address nibble each, 7-8 the two data nibbles, and
        ' byte 9 is the checksum slot that SendSanyo fills, since it is called with Size 11.
        Dim bSanyoCommand() As Byte = {160, 25, 1, 0, 0, 0, 0, 0, 0, 0, DNE}
        Dim sChecksum As String = ""
        Dim sResponse As String = ""
        Dim nIndex As Integer
        Dim nResponseTimeout As Integer

        ' Only RBPanasonic decides the protocol; whenever it is unchecked, the Sanyo branch runs.
        If RBPanasonic.Checked Then
            'Set Address and data fields
            nIndex = sAddress.Length
            ' The address is right-aligned into the four zero characters, so "8" becomes
            ' "%WE:0008" and "4A8" becomes "%WE:04A8". An empty address or one longer than four
            ' returns RTN_ERROR before anything is sent.
            Select Case nIndex
                Case 4
                    bWriteCommand(4) = Asc(sAddress.Substring(0, 1))
                    bWriteCommand(5) = Asc(sAddress.Substring(1, 1))
                    bWriteCommand(6) = Asc(sAddress.Substring(2, 1))
                    bWriteCommand(7) = Asc(sAddress.Substring(3, 1))
                Case 3
                    bWriteCommand(5) = Asc(sAddress.Substring(0, 1))
                    bWriteCommand(6) = Asc(sAddress.Substring(1, 1))
                    bWriteCommand(7) = Asc(sAddress.Substring(2, 1))
                Case 2
                    bWriteCommand(6) = Asc(sAddress.Substring(0, 1))
                    bWriteCommand(7) = Asc(sAddress.Substring(1, 1))
                Case 1
                    bWriteCommand(7) = Asc(sAddress.Substring(0, 1))
                Case Else
                    WriteEEPromByte = RTN_ERROR
                    Exit Function
            End Select

            nIndex2 = sData.Length

            ' Data is right-aligned the same way into the two data characters, so "5" is sent as
            ' "05".
            Select Case nIndex2
                Case 1
                    bWriteCommand(13) = Asc(sData.Substring(0, 1))
                Case 2
                    bWriteCommand(12) = Asc(sData.Substring(0, 1))
                    bWriteCommand(13) = Asc(sData.Substring(1, 1))
            End Select

            ' The checksum is the data value XOR &HAA written as two hex digits. For example, "3C"
            ' gives &H96, and "00" gives "AA", the value fixed in SetParityMode's command. The
            ' padding below turns a one-digit result such as &HF into "0F".
            sChecksum = Hex(Convert.ToInt32(sData, 16) Xor 170)

            'Be sure we have MSB+LSB
            If sChecksum.Length < 2 Then sChecksum = "0" & sChecksum
            'Now calculate checksum
            bWriteCommand(15) = Asc(sChecksum.Substring(0, 1))
            bWriteCommand(16) = Asc(sChecksum.Substring(1, 1))
            Threading.Thread.Sleep(10)
            SendPanasonic(bWriteCommand)
            nResponseTimeout = 10
            ' Success needs a reply that contains "WE:OK"; any other reply is logged and gives
            ' RTN_ERROR. A missing reply logs "Timeout" and gives RTN_TIMEOUT.
            If ReceiveCameraResponse(sResponse, nResponseTimeout, 10) = RTN_GOOD Then
                If (sResponse.ToUpper.Contains("WE:")) AndAlso (sResponse.ToUpper.Contains("WE:OK")) Then
                    WriteEEPromByte = RTN_GOOD
                Else
                    UpdateProgressStatus(sResponse)
                    WriteEEPromByte = RTN_ERROR
                End If
            Else
                UpdateProgressStatus("Timeout")
                WriteEEPromByte = RTN_TIMEOUT
            End If
        Else 'Sanyo Functions
            'Set Address and data fields
            nIndex = sAddress.Length
            Select Case nIndex
                Case 4
                    ' Sanyo carries numeric nibble values rather than ASCII, so "04A8" becomes the
                    ' bytes 0, 4, 10, 8. A non-hex character makes Convert.ToInt32 throw, and the
                    ' exception leaves this function.
                    bSanyoCommand(3) = Convert.ToInt32(sAddress.Substring(0, 1), 16)
                    bSanyoCommand(4) = Convert.ToInt32(sAddress.Substring(1, 1), 16)
                    bSanyoCommand(5) = Convert.ToInt32(sAddress.Substring(2, 1), 16)
                    bSanyoCommand(6) = Convert.ToInt32(sAddress.Substring(3, 1), 16)
                Case 3
                    bSanyoCommand(4) = Convert.ToInt32(sAddress.Substring(0, 1), 16)
                    bSanyoCommand(5) = Convert.ToInt32(sAddress.Substring(1, 1), 16)
                    bSanyoCommand(6) = Convert.ToInt32(sAddress.Substring(2, 1), 16)
                Case 2
                    bSanyoCommand(5) = Convert.ToInt32(sAddress.Substring(0, 1), 16)
                    bSanyoCommand(6) = Convert.ToInt32(sAddress.Substring(1, 1), 16)
                Case 1
                    bSanyoCommand(6) = Convert.ToInt32(sAddress.Substring(0, 1), 16)
                Case Else
                    WriteEEPromByte = RTN_ERROR
                    Exit Function
            End Select

            nIndex2 = sData.Length
            Select Case nIndex2
                Case 1
                    bSanyoCommand(8) = Convert.ToInt32(sData.Substring(0, 1), 16)
                Case 2
                    bSanyoCommand(7) = Convert.ToInt32(sData.Substring(0, 1), 16)
                    bSanyoCommand(8) = Convert.ToInt32(sData.Substring(1, 1), 16)
            End Select
            Threading.Thread.Sleep(10)
            ' Size 11 makes SendSanyo sum bytes 0-8 and store the checksum in byte 9 of
            ' bSanyoCommand before it is sent.
            SendSanyo(bSanyoCommand, 11)
            nResponseTimeout = 10
            If ReceiveCameraResponse(sResponse, nResponseTimeout, 10) = RTN_GOOD Then
                ' A Sanyo write counts as done only when the reply ends in "FA"; any other reply
                ' returns -3 rather than RTN_ERROR.
                If sResponse.ToUpper.EndsWith("FA") Then
                    WriteEEPromByte = RTN_GOOD
                Else
                    UpdateProgressStatus(sResponse)
                    WriteEEPromByte = -3
                End If
            Else
                UpdateProgressStatus("Timeout")
                WriteEEPromByte = RTN_TIMEOUT
            End If
        End If
    End Function

    Public Function ResetModule(Optional ByVal bForceParity As Boolean = False) As Integer
        'Returns  0 - OK Module Reset
        'Else error code
        ' -1-Illegal Response

        Dim tStartTime As Date = Now
        ' The reset command is sent once; the function does not read a reply and returns only the
        ' send result.
        Dim bPanasonicCommand() As Byte = System.Text.Encoding.ASCII.GetBytes("GC7:0021761")
        Dim bSanyoCommand() As Byte = {160, 1, 13, 82, DNE}
        Dim nResetResponce As Integer = 0
        Dim nTotalTime As Integer = 40

        If RBPanasonic.Checked = True Then
            UpdateProgressStatus(" Reset..")
            nResetResponce = SendPanasonic(bPanasonicCommand)
        Else
            UpdateProgressStatus(".Reset..")
            nResetResponce = SendSanyo(bSanyoCommand, 5)
        End If

        ' The wait after a reset is 40 seconds by default and 15 when bForceParity is set.
        If bForceParity Then
            nTotalTime = 15
        End If
        Try
            ' The loop counts down on the status strip in whole seconds. DoEvents and the 100 ms
            ' sleep keep the form painting, and UpdateProgressStatus("") refreshes the elapsed
            ' clock without adding log lines. An exception ends the wait early after a message
            ' box.
            While (DateDiff(DateInterval.Second, tStartTime, Now()) < (nTotalTime))
                SS_Status.Items(0).Text = "Reset camera waiting .. " & (nTotalTime - DateDiff(DateInterval.Second, tStartTime, Now())) & " seconds"
                SS_Status.Refresh()
                Application.DoEvents()
                Threading.Thread.Sleep(100)
                UpdateProgressStatus("")
            End While
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "LanneVoP-ResetModule")
        End Try
        SS_Status.Items(0).Text = ""
        ResetModule = nResetResponce
    End Function

    ''' <summary>
    ''' The protocol comes from bPanasonic rather than the radio buttons. Both branches write 00 to
    ''' EEPROM address 0408, and the status line uses WriteDefinitionToEEProm's "address &gt; data"
    ''' form, with a leading space or dot marking the protocol.
    ''' </summary>
    Public Function SetParityMode(Optional ByVal bPanasonic As Boolean = True) As Integer
        'Returns  0 - OK
        'Else error code
        ' -1-Illegal Response
        Dim bPanasonicCommand() As Byte = System.Text.Encoding.ASCII.GetBytes("%WE:0408:01:00:AA")
        ' The checksum slot already holds 58. Take DNE as &HFF, as SendSanyo's note states: bytes
        ' 0-8 sum to 198 (&HC6), XOR &HFF gives &H39, plus 1 gives &H3A, which is 58. So SendSanyo
        ' rewrites the same value.
        Dim bSanyoCommand() As Byte = {160, 25, 1, 0, 4, 0, 8, 0, 0, 58, DNE}
        Dim sResponse As String = ""
        Dim nResponseTimeout As Integer

        If bPanasonic Then
            UpdateProgressStatus(" 0408 > 00")
            If SendPanasonic(bPanasonicCommand) = RTN_GOOD Then
                nResponseTimeout = 10
                If ReceiveCameraResponse(sResponse, nResponseTimeout, 10) = RTN_GOOD Then
                    If sResponse.ToUpper.Contains("%WE:OK") Then
                        UpdateProgressStatus("OK")
                        SetParityMode = RTN_GOOD
                    Else
                        UpdateProgressStatus(sResponse)
                        SetParityMode = RTN_ERROR
                    End If
                Else
                    UpdateProgressStatus("Timeout")
                    SetParityMode = RTN_ERROR
                End If
            Else
                UpdateProgressStatus("Write Error")
                SetParityMode = RTN_ERROR
            End If
        Else
            UpdateProgressStatus(".0408 > 00")
            If SendSanyo(bSanyoCommand, 11) = RTN_GOOD Then
                nResponseTimeout = 10
                If ReceiveCameraResponse(sResponse, nResponseTimeout, 10) = RTN_GOOD Then
                    ' Success here only needs "FA" somewhere in the reply, where WriteEEPromByte
                    ' needs the reply to end with it.
                    If sResponse.ToUpper.Contains("FA") Then
                        UpdateProgressStatus("OK")
                        SetParityMode = RTN_GOOD
                    Else
                        UpdateProgressStatus(sResponse)
                        SetParityMode = RTN_ERROR
                    End If
                Else
                    UpdateProgressStatus("Timeout")
                    SetParityMode = RTN_ERROR
                End If
            Else
                UpdateProgressStatus("Write Error")
                SetParityMode = RTN_ERROR
            End If
        End If

    End Function

    Public Function GetFlashChecksum(ByRef nChecksum As Integer) As Integer
        'Returns  0 - OK
        'Else error code
        ' -1-Failed to get checksum
        ' -2  No Response
        Dim bPanasonicCommand() As Byte = System.Text.Encoding.ASCII.GetBytes("%RFS")
        Dim sResponse As String = ""
        Dim nResponseTimeout As Integer

        ' Only the Panasonic protocol is used for the checksum read, whatever the radio buttons
        ' say. A send failure gives RTN_ERROR, while a missing reply gives RTN_TIMEOUT.
        If SendPanasonic(bPanasonicCommand) = RTN_GOOD Then

            If bLogDataAll Then UpdateProgressStatus(" Get Checksum ")
            nResponseTimeout = 12
            If ReceiveCameraResponse(sResponse, nResponseTimeout, 20) = RTN_GOOD Then
                If sResponse.ToUpper.Contains("%RFS:") Then
                    ' The eight hex digits after the first colon are parsed as a 32-bit value. For
                    ' example, "%RFS:0012ABCD" yields &H0012ABCD. A reply with fewer than eight
                    ' characters after the colon makes Substring throw.
                    nChecksum = Convert.ToInt32(sResponse.Substring(sResponse.IndexOf(":") + 1, 8), 16)
                    If bLogDataAll Then UpdateProgressStatus(" " & sResponse.Substring(sResponse.IndexOf(":") + 1, 8))
                    GetFlashChecksum = RTN_GOOD
                Else
                    GetFlashChecksum = RTN_ERROR
                End If
            Else
                GetFlashChecksum = RTN_TIMEOUT
            End If
        Else
            GetFlashChecksum = RTN_ERROR
        End If

    End Function

    Public Function EraseFlash() As Integer
        'Returns  0 - OK
        'Else error code
        ' -1-Failed to erase Flash
        Dim bPanasonicCommand() As Byte = System.Text.Encoding.ASCII.GetBytes("%EF:000000")
        Dim sResponse As String = ""
        Dim nResponseTimeout As Integer
        Dim nIndex As Integer = 0

        ' With bLogDataAll off, the log gets one "Erase Flash" line and a final "OK"; with it on,
        ' every block address and its reply is logged instead.
        If Not bLogDataAll Then UpdateProgressStatus(" Erase Flash ")
        'Loop through data block
        For nIndex = 4 To 14
            ' Character 5 of "%EF:000000" is set to the ASCII digit for the block. The + binds
            ' before &, so nIndex 4 gives "&h34" ("4") and the command "%EF:040000". From 10 on,
            ' the offset of 31 jumps past ":" through "@", so 10 gives "&h41" ("A") and 14 gives
            ' "&h45" ("E"). Blocks &H40000 through &HE0000 are therefore erased in order.
            If nIndex < 10 Then
                bPanasonicCommand(5) = "&h" & 30 + nIndex
            Else
                bPanasonicCommand(5) = "&h" & 31 + nIndex    'Skip "&h3A - ":" Char
            End If

            ' Each block must be acknowledged with "%EF:OK" before the next is sent. The first
            ' failure returns RTN_ERROR, and later blocks are not erased.
            If SendPanasonic(bPanasonicCommand) = RTN_GOOD Then
                If bLogDataAll Then UpdateProgressStatus(" Erase Flash " & Hex(nIndex) & "0000")
                nResponseTimeout = 10
                If ReceiveCameraResponse(sResponse, nResponseTimeout, 10) = RTN_GOOD Then
                    If sResponse.ToUpper.Contains("%EF:OK") Then
                        If bLogDataAll Then UpdateProgressStatus("OK")
                    Else
                        UpdateProgressStatus(sResponse)
                        EraseFlash = RTN_ERROR
                        Exit Function
                    End If
                Else
                    UpdateProgressStatus("Timeout")
                    EraseFlash = RTN_ERROR
                    Exit Function
                End If
            Else
                UpdateProgressStatus("Write Failed")
                EraseFlash = RTN_ERROR
                Exit Function
            End If
        Next nIndex
        If bLogDataAll = False Then UpdateProgressStatus("OK")
        EraseFlash = RTN_GOOD
    End Function

    Public Function WriteDataToFlash(ByVal sFullFilePath As String, Optional ByVal bLineCountOnly As Boolean = False) As Integer
        'Returns value greater than 0 - # of lines writen
        'Else error code
        ' -1-Failed to open \ read load file
        ' -2  Failed to write buffer to Flash Memory
        ' -3  Failed to write to Flash Memory
        Dim nWriteBuffer(1024) As Byte
        Dim nIndex As Integer = 0
        Dim sData As String = ""
        Dim nWriteCount As Integer = 0
        Dim sLoadLine As String = ""
        Dim nStartAddress As Integer = 0
        Dim nLastAddress As Integer = 0
        Dim nCurrentAddress As Integer = 0
        Dim nLineCount As Integer = 0
        Dim nBufferIndex As Integer = 0
        Dim nToWriteCount As Integer = 0
        Dim nBufferSize As Integer = 256

        ' The reader is opened before the Try, so a missing or unreadable file throws out of this
        ' function instead of returning RTN_ERROR.
        Dim srLoadFile As StreamReader = New StreamReader(sFullFilePath)

        Try
            'Check for counting request
            If bLineCountOnly Then
                ' Count-only mode never touches the port; it returns how many lines are longer
                ' than six characters, and the file is not otherwise checked.
                While srLoadFile.EndOfStream = False
                    sLoadLine = srLoadFile.ReadLine()
                    If sLoadLine.Length > 6 Then nWriteCount += 1
                End While
                srLoadFile.Close()
                Return (nWriteCount)
            End If
            UpdateProgressStatus(" Write Flash Data")
            'If we get this far then is the file root
            While srLoadFile.EndOfStream = False
                UpdateProgressStatus("")
                sLoadLine = srLoadFile.ReadLine()
                ' nLineCount first holds the line length for the size check and is later reused
                ' for buffer-size sums.
                nLineCount = sLoadLine.Length
                ' Ignore incomming data greater than 204 bytes(Theoretic max)
                ' S2 command = 10 + (108 *2) + 2= 228
                ' but we have known real max of 67 DATA bytes
                ' S2 command = 10 + (67 *2) + 2= 148
                ' Add 52 bytes for error margin
                ' S2 command = 10 + (115 *2) + 2= 200
                If nLineCount > 200 Then
                    SS_Status.Items(0).Text = "Load file currupted, load aborted"
                    srLoadFile.Close()
                    Return RTN_ERROR
                End If
                If nLineCount = 0 Then 'Nothing
                    Me.Text = MyExeName & " " & Format(PBLoadProgress.Value / PBLoadProgress.Maximum, "Percent") & " Complete"
                    PBLoadProgress.Value += 1
                Else
                    'This is not an end of file record - we have DATA we need to write
                    If sLoadLine.ToUpper.StartsWith("S2") Then 'New data to load
                        ' In an S2 record, characters 2-3 are the byte count and 4-9 the 24-bit
                        ' address, so data begins at character 10.
                        sData = sLoadLine.Substring(2, 2)
                        ' The Like pattern matches when any character is not a hex digit, so a
                        ' true result means the field is corrupt and loading stops.
                        If sData Like "*[!0-9A-Fa-f]*" Then
                            SS_Status.Items(0).Text = "Load file currupted-Bad count, load aborted"
                            srLoadFile.Close()
                            Return RTN_ERROR
                        End If
                        ' The byte count covers three address bytes and one checksum byte, so data
                        ' bytes = count - 4. For example, count "14" (20) gives 16 data bytes. The
                        ' record's own trailing checksum is not read.
                        nToWriteCount = Convert.ToInt32(sData, 16) - 4
                        sData = sLoadLine.Substring(4, 6)
                        If sData Like "*[!0-9A-Fa-f]*" Then
                            SS_Status.Items(0).Text = "Load file currupted-Bad address, load aborted"
                            srLoadFile.Close()
                            Return RTN_ERROR
                        End If
                        nLastAddress = Convert.ToInt32(sData, 16)

                        'Start data loading evaluation
                        If nBufferIndex = 0 Then 'First load
                            ' The first record after an empty buffer fixes nStartAddress, the
                            ' flash address of buffer byte 0.
                            nStartAddress = nLastAddress
                            For nIndex = 0 To nToWriteCount - 1
                                sData = sLoadLine.Substring(10 + (nIndex * 2), 2)
                                If sData Like "*[!0-9A-Fa-f]*" Then
                                    SS_Status.Items(0).Text = "Load file currupted-Bad data, load aborted"
                                    srLoadFile.Close()
                                    Return RTN_ERROR
                                End If
                                nWriteBuffer(nBufferIndex + nIndex) = Convert.ToInt32(sData, 16)
                            Next nIndex
                        Else 'If added addressing is needed yet check if exceeds buffer space
                            ' nCurrentAddress holds the address of the last byte already buffered,
                            ' so the difference is 1 exactly when the new record continues
                            ' straight on from the previous one.
                            nCurrentAddress = nLastAddress - nCurrentAddress
                            nLineCount = nBufferIndex + nToWriteCount

                            ' For a gap, nLineCount is recomputed as the buffer length if it were
                            ' padded up to the new address, which decides between padding in place
                            ' and flushing.
                            If nCurrentAddress <> 1 Then 'If Greater than 1 then address is changing unless extended address
                                nLineCount = nBufferIndex + nCurrentAddress
                                ' A gap too wide for the 256-byte block pads the rest of the block
                                ' with DNE up to byte 256, writes the whole block at
                                ' nStartAddress, and starts a new block at the record's address.
                                If nLineCount > nBufferSize Then
                                    nLineCount = nBufferSize - nBufferIndex
                                    For nIndex = 0 To nLineCount - 1
                                        nWriteBuffer(nBufferIndex + nIndex) = DNE
                                    Next nIndex
                                    ' nIndex is one past the last padded position when the For
                                    ' loop ends, so adding it moves nBufferIndex to exactly
                                    ' nBufferSize.
                                    nBufferIndex = nBufferIndex + nIndex
                                    'Write to flash the first part
                                    If WriteFlashData(nStartAddress, nBufferIndex, nWriteBuffer) <> RTN_GOOD Then
                                        SS_Status.Items(0).Text = "(0)Record Write failed, load aborted"
                                        srLoadFile.Close()
                                        Return RTN_ERROR
                                    End If
                                    'Now setup for next Location
                                    nStartAddress = nLastAddress
                                    ' A fresh block is started with this record's data at index 0;
                                    ' nBufferIndex is advanced by the shared step after the
                                    ' branches.
                                    nBufferIndex = 0
                                    For nIndex = 0 To nToWriteCount - 1
                                        sData = sLoadLine.Substring(10 + (nIndex * 2), 2)
                                        If sData Like "*[!0-9A-Fa-f]*" Then
                                            SS_Status.Items(0).Text = "Load file currupted-Bad data, load aborted"
                                            srLoadFile.Close()
                                            Return RTN_ERROR
                                        End If
                                        'Append to load buffer
                                        nWriteBuffer(nBufferIndex + nIndex) = Convert.ToInt32(sData, 16)
                                    Next nIndex
                                Else
                                    'Append addressing to buffer and add new data
                                    nCurrentAddress = nCurrentAddress - 1
                                    ' A small gap is filled with DNE bytes. For example, last byte
                                    ' &H4000F and a new record at &H40020 give a difference of 17,
                                    ' so 16 filler bytes cover &H40010-&H4001F.
                                    For nIndex = 0 To nCurrentAddress - 1
                                        nWriteBuffer(nBufferIndex + nIndex) = DNE
                                    Next nIndex
                                    nBufferIndex = nBufferIndex + nIndex
                                    ' After padding, the record may still not fit. In that case
                                    ' the padded block is written and the record starts a new
                                    ' block at its own address, which drops the padding just
                                    ' added.
                                    nLineCount = nBufferIndex + nToWriteCount
                                    'Test if new buffer size is greater than available buffer
                                    If nLineCount > nBufferSize Then
                                        'Must write buffer to Flash and re-load and larger buffer
                                        If WriteFlashData(nStartAddress, nBufferIndex, nWriteBuffer) <> RTN_GOOD Then
                                            SS_Status.Items(0).Text = "(1)Record Write failed, load aborted"
                                            srLoadFile.Close()
                                            Return RTN_ERROR
                                        End If
                                        ' Array.Clear zeroes all 1025 bytes so that no bytes from
                                        ' the flushed block stay in the reused buffer.
                                        System.Array.Clear(nWriteBuffer, 0, nWriteBuffer.Length)
                                        nStartAddress = nLastAddress
                                        nBufferIndex = 0
                                    End If
                                    'Now add new data
                                    For nIndex = 0 To nToWriteCount - 1
                                        sData = sLoadLine.Substring(10 + (nIndex * 2), 2)
                                        If sData Like "*[!0-9A-Fa-f]*" Then
                                            SS_Status.Items(0).Text = "Load file currupted-Bad data, load aborted"
                                            srLoadFile.Close()
                                            Return RTN_ERROR
                                        End If
                                        'Append to load buffer
                                        nWriteBuffer(nBufferIndex + nIndex) = Convert.ToInt32(sData, 16)
                                    Next nIndex
                                End If
                            Else
                                ' A contiguous record that would push the block past 256 bytes
                                ' first flushes the current block, so a block holds whole records
                                ' and is never split.
                                If nLineCount > nBufferSize Then
                                    'Must write buffer to Flash and re-load and larger buffer
                                    If WriteFlashData(nStartAddress, nBufferIndex, nWriteBuffer) <> RTN_GOOD Then
                                        SS_Status.Items(0).Text = "(2)Record Write failed, load aborted"
                                        srLoadFile.Close()
                                        Return RTN_ERROR
                                    End If
                                    System.Array.Clear(nWriteBuffer, 0, nWriteBuffer.Length)
                                    nStartAddress = nLastAddress
                                    nBufferIndex = 0
                                End If

                                'Now add new data
                                For nIndex = 0 To nToWriteCount - 1
                                    sData = sLoadLine.Substring(10 + (nIndex * 2), 2)
                                    If sData Like "*[!0-9A-Fa-f]*" Then
                                        SS_Status.Items(0).Text = "Load file currupted-Bad data, load aborted"
                                        srLoadFile.Close()
                                        Return RTN_ERROR
                                    End If
                                    'Append to load buffer
                                    nWriteBuffer(nBufferIndex + nIndex) = Convert.ToInt32(sData, 16)
                                Next nIndex
                            End If
                        End If
                        ' This shared step counts the record's data bytes into the block for every
                        ' S2 branch, including the ones that just restarted at index 0.
                        nBufferIndex = nBufferIndex + nToWriteCount
                        ' For example, 16 bytes at &H40000 leave nCurrentAddress at &H4000F, so
                        ' the next record at &H40010 gives a difference of 1.
                        nCurrentAddress = nLastAddress + (nToWriteCount - 1)
                    ElseIf sLoadLine.ToUpper.StartsWith("S8") Then 'Last Block of data
                        ' Only an S8 record writes the final partial block; records other than S2
                        ' and S8 are skipped but still advance the progress bar.
                        If WriteFlashData(nStartAddress, nBufferIndex, nWriteBuffer) <> RTN_GOOD Then
                            SS_Status.Items(0).Text = "(3)Record Write failed, load aborted"
                            srLoadFile.Close()
                            Return RTN_ERROR
                        End If
                    Else
                        'Simply ignore this data- No need to write to Flash Memory
                    End If
                    'If higher lever recall is not triggered then
                    'Update small loading progress indicators here on low level
                    Me.Text = MyExeName & " " & Format(PBLoadProgress.Value / PBLoadProgress.Maximum, "Percent") & " Complete"
                    ' PBLoadProgress advances once for every line read, empty lines included, and
                    ' the form title shows the fraction done as a percentage.
                    PBLoadProgress.Value += 1
                End If
            End While

            'End overall loading progress here on low level
            Me.Text = MyExeName & " " & Format(PBLoadProgress.Value / PBLoadProgress.Maximum, "Percent") & " Complete"
            srLoadFile.Close()
            UpdateProgressStatus(" Flash Write Complete")
        Catch ex As Exception
            ' Any exception, such as a Substring past the end of a short record or a progress
            ' value above Maximum, is shown on the status strip and returns RTN_ERROR after a
            ' one-second pause.
            SS_Status.Items(0).Text = ex.Message & ", load aborted"
            srLoadFile.Close()
            Threading.Thread.Sleep(1000)
            Return RTN_ERROR
        End Try
        Return RTN_GOOD
    End Function

    Public Function WriteDefinitionToEEProm(ByVal sFullFilePath As String, Optional ByVal bLineCountOnly As Boolean = False) As Integer
        'Returns value greater than 0 - # of lines writen
        'Else error code
        ' -1-Failed to open \ read load file
        ' -2  Failed to write buffer to Flash Memory
        ' -3  Failed to write to Flash Memory
        Dim sLoadLine As String = ""
        Dim nWriteCount As Integer = 0
        Dim sData As String = ""
        Dim bLoadAll01 As Boolean = True
        Dim sAddress As String = ""
        Dim sValue As String = ""
        Dim nToWriteCount As Integer = 0
        Dim nResult As Integer = RTN_ERROR
        Dim sDos As String = " "

        ' sDos is the log prefix that marks the protocol, a space for Panasonic and a dot for
        ' Sanyo, matching ResetModule and SetParityMode.
        If RBSanyo.Checked Then sDos = "."
        ' The reader opens the path in gFullFileDefinitionPath, which is also what
        ' WriteDefinitionFileToCamera passes in.
        Dim srLoadFile As StreamReader = New StreamReader(gFullFileDefinitionPath)

        Try
            'Check for counting request
            If bLineCountOnly Then
                While srLoadFile.EndOfStream = False
                    UpdateProgressStatus("")
                    sData = srLoadFile.ReadLine()
                    If sData.Length > 6 Then nWriteCount += 1
                End While
                srLoadFile.Close()
                Return (nWriteCount)
            End If
            ' The port is opened only if it is closed, using the Sanyo setting when RBSanyo is
            ' checked.
            If Not SerialPortLoad.IsOpen Then
                If OpenCommunications(RBSanyo.Checked) <> RTN_GOOD Then srLoadFile.Close() : Return RTN_ERROR 'For now we use dealer mode
            End If
            'Process file
            While srLoadFile.EndOfStream = False

                sLoadLine = srLoadFile.ReadLine()
                nToWriteCount = sLoadLine.Length
                ' Ignore incomming data greater than 204 bytes(Theoretic max)
                ' But we have known real max of 50 DATA bytes
                ' Strings are respresented as 10 + (50 *2) + 2= 112
                ' Add 100 bytes for error margin
                ' S2 command = 10 + (140 *2) + 2= 200
                If nToWriteCount > 200 Then
                    SS_Status.Items(0).Text = "Definition file currupted, load aborted"
                    srLoadFile.Close()
                    Return RTN_ERROR
                End If
                If nToWriteCount = 0 Then 'Nothing
                    Me.Text = MyExeName & " " & Format(PBLoadProgress.Value / PBLoadProgress.Maximum, "Percent") & " Complete"
                    PBLoadProgress.Value += 1
                Else
                    'This is not an end of file record - we have DATA we need to write
                    If sLoadLine.IndexOf(",") = 4 Then 'New data to load
                        ' A valid line is "AAAA,DD" with an optional ",..." tail; the address is
                        ' exactly the four characters before the first comma.
                        sAddress = sLoadLine.Substring(0, sLoadLine.IndexOf(","))
                        If sAddress Like "*[!0-9A-Fa-f]*" Then
                            SS_Status.Items(0).Text = "Address field invalid - Not ASCII Hex, load aborted"
                            srLoadFile.Close()
                            Return RTN_ERROR
                        End If
                        sValue = sLoadLine.Substring(sLoadLine.IndexOf(",") + 1)
                        ' The value must be exactly two characters or two characters followed by a
                        ' comma. For example, "0408,00,parity" writes 00 to 0408, while "0408,0"
                        ' or "0408,000" aborts.
                        If sValue.IndexOf(",") = 2 Or sValue.Length = 2 Then
                            If sValue.Length > 2 Then
                                sData = sValue.Substring(0, sValue.IndexOf(","))
                            Else
                                sData = sValue
                            End If
                            If sData Like "*[!0-9A-Fa-f]*" Then
                                SS_Status.Items(0).Text = "Data field invalid - - Not ASCII Hex, load aborted"
                                srLoadFile.Close()
                                Return RTN_ERROR
                            End If
                            UpdateProgressStatus(sDos & sAddress & " > " & sData)
                            ' Each line becomes one WriteEEPromByte call, so the protocol used is
                            ' whichever radio button is checked at that moment.
                            nResult = WriteEEPromByte(sAddress, sData)
                            If nResult <> RTN_GOOD Then 'If 1st time after change of modes failed then go back to origonal parity mode
                                ' bLoadAll01 is True only while the first record is being handled.
                                ' Only a failure on that first record, with Sanyo selected, gets a
                                ' retry after StartFlashWriteParity(True), reopening the port with
                                ' OpenCommunications(False) and switching the log prefix to a
                                ' space.
                                If bLoadAll01 = True Then
                                    If RBSanyo.Checked Then
                                        StartFlashWriteParity(True)
                                        Threading.Thread.Sleep(10)
                                        If OpenCommunications(False) = RTN_GOOD Then
                                            sDos = " "
                                            UpdateProgressStatus(sDos & sAddress & " > " & sData)
                                            nResult = WriteEEPromByte(sAddress, sData)
                                            If nResult = RTN_GOOD Then
                                                bLoadAll01 = False
                                                UpdateProgressStatus("OK")
                                                ' A successful retry jumps to Write_Next_record,
                                                ' which skips the progress update for that record.
                                                GoTo Write_Next_record
                                            End If
                                        End If
                                    End If
                                End If
                                bLoadAll01 = False
                                UpdateProgressStatus("NG")
                                srLoadFile.Close()
                                ' A write that still fails closes the file and returns
                                ' WriteEEPromByte's own code, which can be RTN_ERROR, RTN_TIMEOUT
                                ' or -3.
                                Return (nResult)
                            Else
                                bLoadAll01 = False
                                UpdateProgressStatus("OK")
                            End If
                            bLoadAll01 = False
                        Else
                            SS_Status.Items(0).Text = "Data field invalid - Not length of 2, load aborted"
                            srLoadFile.Close()
                            Return RTN_ERROR
                        End If
                    Else
                        SS_Status.Items(0).Text = "Address field invalid - Not length of 4, load aborted"
                        srLoadFile.Close()
                        Return RTN_ERROR
                    End If
                    'End of current record write
                    Me.Text = MyExeName & " " & Format(PBLoadProgress.Value / PBLoadProgress.Maximum, "Percent") & " Complete"
                    PBLoadProgress.Value += 1
                End If
Write_Next_record:
            End While
            'End overall loading progress here on low level
            Me.Text = MyExeName & " " & Format(PBLoadProgress.Value / PBLoadProgress.Maximum, "Percent") & " Complete"
            srLoadFile.Close()
        Catch ex As Exception
            SS_Status.Items(0).Text = ex.Message & ", load aborted"
            srLoadFile.Close()
            Threading.Thread.Sleep(1000)
            Return RTN_ERROR
        End Try
        Return RTN_GOOD
    End Function

    Public Function SendPanasonic(ByRef Data() As Byte) As Integer
        'Gets the the address where the string is to be sent
        Dim bSendData() As Byte = {&H0, &H0}
        Dim ncount As Integer = 0
        ' New Byte(Data.Length + 1) creates Data.Length + 2 bytes, one more at each end. For
        ' example, "%RFS" goes out as 02 25 52 46 53 03, with STX first and ETX last.
        bSendData = New Byte(Data.Length + 1) {}

        'Add header byte &H2
        bSendData(0) = &H2
        'add Data allign adding 1 each time
        For ncount = 1 To Data.Length
            bSendData(ncount) = Data(ncount - 1)
        Next ncount

        'Add header footer &H3
        bSendData(bSendData.Length - 1) = &H3

        Return (SendToCameraModule(bSendData, bSendData.Length, True, True))
    End Function

    Public Function SendSanyo(ByVal Data() As Byte, ByVal Size As Integer, Optional ByVal bChecksum As Boolean = True) As Integer
        Dim Checksum As Byte = 0
        Dim nCount As Integer = 0
        If bChecksum Then
            ' The sum covers bytes 0 to Size - 3, wrapped at 8 bits. It is then XORed with DNE,
            ' incremented and masked to 7 bits. Taking DNE as &HFF, this is the two's complement
            ' of the sum kept to 7 bits.
            For nCount = 0 To Size - 3 ' Skip 8th and 9th byte(Placeholder for Checksum) 
                Checksum = CByte((CInt(Checksum) + Data(nCount)) And &HFF)
            Next nCount
            Checksum = Checksum Xor DNE '&HFF
            Checksum = CByte((CInt(Checksum) + 1) And &HFF)
            Checksum = Checksum And &H7F
            ' The checksum goes in the byte before the last. Arrays are reference types, so this
            ' changes the caller's array even though Data is ByVal.
            Data(Size - 2) = Checksum
        End If
        Return (SendToCameraModule(Data, Size, False, True))
    End Function

    Private Function CheckParityMode(Optional ByVal bUseActiveMode As Boolean = False) As Integer
        ' Sanyo read of address 0408 with Size 9. Bytes 0-6 sum to 166 (&HA6), and with DNE as
        ' &HFF the checksum is &H5A, which is 90, the value already placed.
        Dim bSanyoCommand() As Byte = {&H80, 25, 1, 0, 4, 0, 8, 90, DNE}
        'Byte array sent to the camera via the serial port
        Dim bPanasonicCommand() As Byte = System.Text.Encoding.ASCII.GetBytes("%RE:0408:01")
        Dim sResponce As String = ""

        ' In the default call the port is opened with the Sanyo setting whatever the radio buttons
        ' say; bUseActiveMode makes it follow RBSanyo instead.
        If bUseActiveMode Then 'Use dealer Mode
            If OpenCommunications(RBSanyo.Checked) <> RTN_GOOD Then Return RTN_ERROR 'For now we use dealer mode
        Else
            If OpenCommunications(True) <> RTN_GOOD Then Return RTN_ERROR 'For now we use dealer mode
        End If

        If RBSanyo.Checked Then
            If SendSanyo(bSanyoCommand, 9) = RTN_GOOD Then
                If ReceiveCameraResponse(sResponce, 10, 10) = RTN_GOOD Then
                    ' A Sanyo reply that starts with "C0" and ends with "FA" means the camera
                    ' answers in the Sanyo mode, reported as "Normal Mode". Any other outcome
                    ' falls through to StartFlashWriteParity(True) and the Panasonic probe.
                    If sResponce.StartsWith("C0") And sResponce.EndsWith("FA") Then
                        UpdateProgressStatus("Normal Mode")
                        Return RTN_GOOD
                    End If
                End If
            End If
            StartFlashWriteParity(True)
        End If
        ' The Panasonic probe reopens the port with the Panasonic setting. Any reply containing
        ' "%RE:" is reported as "Safe Mode"; this is also the only probe when RBPanasonic is
        ' selected.
        If OpenCommunications(False) = RTN_GOOD Then
            If SendPanasonic(bPanasonicCommand) = RTN_GOOD Then
                If ReceiveCameraResponse(sResponce, 10, 10) = RTN_GOOD Then
                    If sResponce.ToUpper.Contains("%RE:") Then
                        UpdateProgressStatus("Safe Mode")
                        Return RTN_GOOD
                    End If
                End If
            End If
        End If
        Return RTN_ERROR
    End Function

    Private Function WriteFirmwareToCamera() As Integer
        Dim nCheckSum As UInt32 = 0
        Dim nHexCheckSum As UInt32 = 0

        ' BtnStart is disabled here, and this method never enables it again on any return path.
        BtnStart.Enabled = False

        If lblLoadFileName.Text.Length > 0 Then

            SS_Status.Items(0).Text = "Prepare camera for Update"
            SS_Status.Refresh()
            ' Each step runs only if the one before returned RTN_GOOD. The first failure leads to
            ' the single RTN_ERROR at the end, with no step undone.
            If SetFlashWriteMode(True) = RTN_GOOD Then

                SS_Status.Items(0).Text = "Erase Flash"
                SS_Status.Refresh()

                'Erase flash
                If EraseFlash() = RTN_GOOD Then
                    ' File Data
                    SS_Status.Items(0).Text = "Write firmware to camera"
                    SS_Status.Refresh()
                    If WriteDataToFlash(sLoadFilePath) = RTN_GOOD Then 'Standard data loading routine

                        If bLogDataAll Then SS_Status.Items(0).Text = "Get Checksum from camera"
                        ' A 500 ms pause comes after the last flash write and before the checksum
                        ' request; the later pauses spread out the status messages.
                        Threading.Thread.Sleep(500)
                        If GetFlashChecksum(nCheckSum) = RTN_GOOD Then
                            If bLogDataAll Then SS_Status.Items(0).Text = "Calculate local checksum " & Hex(nCheckSum)
                            SS_Status.Refresh()
                            Threading.Thread.Sleep(500)
                            ' CAM_START_ADDR is 0x40000, the first address EraseFlash clears.
                            ' CAM_END_ADDR is 0xEFFFB, four below 0xEFFFF, where the last erased
                            ' block ends.
                            If CalculateBlockChecksum(sLoadFilePath, CAM_START_ADDR, CAM_END_ADDR, nHexCheckSum) = RTN_GOOD Then
                                If bLogDataAll Then SS_Status.Items(0).Text = "Verify checksum Camera( " & Hex(nCheckSum) & ")= Update(" & Hex(nHexCheckSum) & ")"
                                SS_Status.Refresh()
                                Threading.Thread.Sleep(500)

                                ' Only an exact match between the camera's checksum and the one
                                ' computed from the file leads to SetFlashWriteMode(False) and
                                ' success.
                                If nHexCheckSum = nCheckSum Then
                                    UpdateProgressStatus(" Checksums Match")
                                    SS_Status.Items(0).Text = "End Flash Mode"
                                    SS_Status.Refresh()

                                    Threading.Thread.Sleep(500)
                                    If SetFlashWriteMode(False) = RTN_GOOD Then
                                        SS_Status.Items(0).Text = "End Flash write Processing"
                                        SS_Status.Refresh()
                                        Threading.Thread.Sleep(500)
                                        Return RTN_GOOD
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return RTN_ERROR
    End Function

    Private Function WriteDefinitionFileToCamera() As Integer
        ' An empty definition file name label returns RTN_ERROR without opening any file.
        If lblDefinitionFileName.Text.Length > 0 Then
            SS_Status.Items(0).Text = "Load Definition Config File"
            SS_Status.Refresh()
            Return (WriteDefinitionToEEProm(gFullFileDefinitionPath))
        End If
        Return RTN_ERROR
    End Function

    Public Sub UpdateProgressStatus(Optional ByVal sMessage As String = "")
        Dim nSeconds As Long = 0
        Dim nMinutes As Long = 0
        Dim nHours As Long = 0

        ' An empty message adds nothing to the log; the elapsed clock below is refreshed on every
        ' call, which is why loops call this with "".
        If sMessage.Length > 0 Then
            txtResponse.AppendText(sMessage & vbCrLf)
            txtResponse.SelectionStart = txtResponse.Text.Length
        End If
        nHours = 0
        nMinutes = 0
        ' The clock counts from dLoadElapsTime and is split into hours, minutes and seconds. For
        ' example, 3725 s gives 1 h with 125 s left, then 2 min with 5 s left, shown as
        ' "01:02:05".
        nSeconds = DateDiff(DateInterval.Second, dLoadElapsTime, Now())
        If nSeconds > 3599 Then
            nHours = nSeconds \ 3600
            nSeconds = nSeconds - (nHours * 3600)
        End If
        If nSeconds > 59 Then
            nMinutes = nSeconds \ 60
            nSeconds = nSeconds - (nMinutes * 60)
        End If

        SS_Status.Items(1).Text = Format(nHours, "00") & ":" & Format(nMinutes, "00") & ":" & Format(nSeconds, "00")

    End Sub

    Private Sub AdvancedToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdvancedToolStripMenuItem.Click
        ' The menu check state toggles between a 493-pixel and a 735-pixel form width, showing or
        ' hiding whatever lies beyond the narrow width.
        If AdvancedToolStripMenuItem.Checked Then
            AdvancedToolStripMenuItem.Checked = False
            Me.Width = 493
        Else
            AdvancedToolStripMenuItem.Checked = True
            Me.Width = 735
        End If
    End Sub

End Class
