' Flashes a video load file to a device over SerialPortLoad, and keeps the part number and product
' lists and the chosen load file in step on the form. The load first confirms the device's
' identity, then checks the file's header lines, then reopens the file and streams it block by
' block while tracking progress and elapsed time. Sending pauses while bXOFF_Active is set, and
' CheckFlowControl clears that flag when an XON byte arrives. Selecting a part number filters the
' product list, and choosing a load file stores its folder back into the product grid.
Option Strict Off
Option Explicit On
Imports System.IO
Imports System.IO.Ports
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sends one block and returns True only when a non-blank trimmed block was written to an open
    ''' port. Blank input, a closed port or a write exception all return False, and an exception
    ''' also sets bLoadfailed and stops TmrReceive. The block is sent without its surrounding
    ''' whitespace.
    ''' </summary>
    Private Function WriteFPGA_Block(sDataBlock As Object) As Boolean
        Dim sPacket As String
        ' tmrProcess is switched off on every call, including calls that send nothing.
        tmrProcess.Enabled = False
        sPacket = sDataBlock.Trim
        If sPacket.Length > 0 Then
            Try
                If SerialPortLoad.IsOpen = True Then
                    ' The previous block is let finish going out before the buffers are cleared.
                    ' Clearing both buffers and the last responses makes later replies belong to
                    ' this block only. Any flow control byte still unread is dropped here too.
                    Do While SerialPortLoad.BytesToWrite > 0
                        Threading.Thread.Sleep(1)
                    Loop
                    SerialPortLoad.DiscardInBuffer()
                    SerialPortLoad.DiscardOutBuffer()
                    LastSerialResponse = ""
                    LastErrorResponse = ""
                    SerialPortLoad.Write(sPacket)
                    Return True
                End If
            Catch ex As Exception
                MsgBox("Send Video data to device failed. Error: " & ex.Message, MsgBoxStyle.Critical, "LanneVo-SendData")
                SS_Status.Items(0).Text = "Load Failed"
                bLoadfailed = True
                TmrReceive.Enabled = False
            End Try
        End If
        ' Reached for blank input, a closed port, or after the Catch has run.
        Return False
    End Function

    ''' <summary>
    ''' Returns True only when the device's identity reply and the file name share the expected
    ''' marker, the file header passes, and every block up to end of file is written. Each failing
    ''' path closes the port and any open reader before it returns False.
    ''' </summary>
    Private Function FPGA_V4_AckLoad(sLoadFile As String) As Boolean
        Dim sRecord As String = ""
        Dim sTag As String = ""
        Dim nTotRecordsRead As Int32
        Dim bInvalidFileLoad As Boolean
        Dim nReadLinesCnt As Int32


        nReadLinesCnt = 0
        bInvalidFileLoad = False
        ' Cleared here so that only a cancel raised during this load stops the loop below.
        bUserCancel = False
        If OpenSerialCommunications() = False Then
            MsgBox(CboProducts.Text & " Failed. Serial communication not available.", MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
            Return False
        Else
            Try
                SS_Status.Items(0).Text = "Identify Video Loaded"
                SS_Status.Refresh()
                ' get current firmware level
                If SendFPGADataRecord("V", True, False) Then
                    ' An empty reply after a send that reported success is handled as no response
                    ' from the device.
                    If LastSerialResponse.Length > 0 Then
                        ' A reply shorter than ten characters is taken as incomplete, so the
                        ' request is sent once more and the new reply is used.
                        If LastSerialResponse.Length < 10 Then
                            'peek at print version and request it again
                            SendFPGADataRecord("V", True, False)
                        End If
                        ' Both the reply and the load file name must contain the marker, compared
                        ' without regard to case. If either one lacks it, the load stops before
                        ' any of the file is read.
                        If LastSerialResponse.ToUpper.Contains("_CCU_FIBER_") = True And sLoadFile.ToUpper.Contains("_CCU_FIBER_") = True Then
                            SS_Status.Items(0).Text = "Video Load Verified"
                            SS_Status.Refresh()
                        Else
                            SS_Status.Items(0).Text = "Video Load Mismatch, Load Failed"
                            SS_Status.Refresh()
                            If SerialPortLoad.IsOpen Then
                                SerialPortLoad.Close()
                            End If
                            Return False
                        End If
                    Else
                        MsgBox(CboProducts.Text & " Failed. Video Device did not respond to idenity request.", MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
                        If SerialPortLoad.IsOpen Then
                            SerialPortLoad.Close()
                        End If
                        Return False
                    End If
                Else
                    MsgBox(CboProducts.Text & " Failed. Video Device did not respond to idenity request.", MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
                    If SerialPortLoad.IsOpen Then
                        SerialPortLoad.Close()
                    End If
                    Return False
                End If
            Catch ex As Exception
                MsgBox(CboProducts.Text & " Failed. " & ex.Message, MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
                If SerialPortLoad.IsOpen Then
                    SerialPortLoad.Close()
                End If
                Return False
            End Try
            SS_Status.Items(0).Text = "Video Loaded Matches"
            SS_Status.Refresh()
            ' A short pause after the identity exchange and before the file is read.
            Threading.Thread.Sleep(250)

            'preread file for valid configuration file
            Try 'open file

                rdrLoadFile = File.OpenText(sLoadFile)
                SS_Status.Items(0).Text = "Verify Load File"
                SS_Status.Refresh()
                Do While Not rdrLoadFile.EndOfStream
                    sRecord = rdrLoadFile.ReadLine
                    nReadLinesCnt += 1
                    ' Either of the two tag strings must appear within the first ten lines.
                    ' Upper-casing the line lets lowercase hex digits in the file still match.
                    If sRecord.ToUpper.Contains("5143555F4343555F434154355F") Or sRecord.ToUpper.Contains("5143555F4343555F574952454C4553535F") Then
                        Exit Do
                    Else
                        If nReadLinesCnt > 10 Then 'if not found after 10 line headers file is invalid
                            bInvalidFileLoad = True
                            Exit Do
                        End If
                    End If

                Loop
                ' The reader used for the check is closed and a new one is opened, so streaming
                ' starts again from the first line.
                rdrLoadFile.Close()
                If bInvalidFileLoad = True Then
                    MsgBox(CboProducts.Text & " Failed. Invalid file selected for load", MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
                    If rdrLoadFile IsNot Nothing Then
                        rdrLoadFile.Close()
                    End If
                    If SerialPortLoad.IsOpen Then
                        SerialPortLoad.Close()
                    End If
                    Return False
                End If
                rdrLoadFile = File.OpenText(sLoadFile)
                ' Start time for UpdateElapsTime.
                dLoadElapsTime = Now() 'get start time
            Catch ex As Exception
                MsgBox(CboProducts.Text & " Failed. " & ex.Message, MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
                If rdrLoadFile IsNot Nothing Then
                    rdrLoadFile.Close()
                End If
                If SerialPortLoad.IsOpen Then
                    SerialPortLoad.Close()
                End If
                Return False
            End Try

            SS_Status.Items(0).Text = ""
            SS_Status.Refresh()
            'begin load file
            sTag = CStr(FileLen(sLoadFile))
            nTotRecordsRead = 0
            PBLoadProgress.Maximum = sTag
            Do While Not rdrLoadFile.EndOfStream
                ' While XOFF is active no block is read. The loop polls for incoming bytes every
                ' 10 ms instead, and DoEvents keeps the form responsive so a cancel can set
                ' bUserCancel.
                If bXOFF_Active = False Then
                    sRecord = GetFPGA_Block() 'get next record
                    If sRecord.Length > 0 Then
                        ' A False return fails the load only when the block holds non-whitespace,
                        ' since WriteFPGA_Block also returns False for blank blocks.
                        If WriteFPGA_Block(sRecord) = False And sRecord.Trim.Length > 0 Then
                            bLoadfailed = True
                            Exit Do
                        End If

                        ' Format with a percent pattern multiplies by 100, so 5000 characters sent
                        ' of a 20000 byte file shows " 25% Complete". The count used is the one
                        ' before this block is added.
                        Me.Text = MyExeName & Format(nTotRecordsRead / sTag, " 00% Complete") 'shows percent complete in title
                        nTotRecordsRead = nTotRecordsRead + sRecord.Length
                        PBLoadProgress.Value = nTotRecordsRead
                        PBLoadProgress.Refresh()
                        UpdateElapsTime()
                        Me.Refresh()
                    End If
                Else
                    CheckFlowControl()
                    Threading.Thread.Sleep(10)
                    My.Application.DoEvents()
                End If
                If bUserCancel = True Then
                    Exit Do
                End If
                My.Application.DoEvents()
            Loop
            Try
                ' Success is decided only by reaching end of file with every block written, not by
                ' any reply from the device.
                If rdrLoadFile.EndOfStream And Not bLoadfailed Then
                    If rdrLoadFile IsNot Nothing Then
                        rdrLoadFile.Close()
                    End If
                    PBLoadProgress.Value = sTag
                    Me.Text = MyExeName & " 100% Complete"
                    SS_Status.Items(0).Text = "Load successful"
                    If SerialPortLoad.IsOpen Then
                        SerialPortLoad.Close()
                    End If
                    Return True
                Else
                    If rdrLoadFile IsNot Nothing Then
                        rdrLoadFile.Close()
                    End If
                    If bUserCancel = True Then
                        SS_Status.Items(0).Text = "User requested cancel "
                    Else
                        SS_Status.Items(0).Text = "Load Failed "
                    End If
                    SS_Status.Refresh()
                    If SerialPortLoad.IsOpen Then
                        SerialPortLoad.Close()
                    End If
                    Return False
                End If
            Catch ex As Exception
                MsgBox(CboProducts.Text & " Failed. " & ex.Message, MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
                If rdrLoadFile IsNot Nothing Then
                    rdrLoadFile.Close()
                End If
                If SerialPortLoad.IsOpen Then
                    SerialPortLoad.Close()
                End If
                Return False
            End Try
        End If
    End Function

    ''' <summary>
    ''' Reads every waiting byte and returns -1 when any byte was read, or 0 when the buffer was
    ''' empty or reading threw. XOFF sets bXOFF_Active and turns the panel red, and XON clears it
    ''' and turns the panel white. The panel turns green only when nothing is waiting and no pause
    ''' is active.
    ''' </summary>
    Private Function CheckFlowControl() As Int32
        Dim nRetByte As Byte = 0
        Dim dTimeStart As DateTime
        dTimeStart = Now()
        Try
            If SerialPortLoad.BytesToRead = 0 Then
                If bXOFF_Active = False Then
                    pnlWait.BackColor = Color.Green
                End If
                pnlWait.Refresh()
                Return 0 'indicates nothing to read
            End If
            dTimeStart = Now()
            Do While SerialPortLoad.BytesToRead > 0
                nRetByte = CByte(SerialPortLoad.ReadByte)

                If nRetByte = XOFF Then ' DC3
                    bXOFF_Active = True
                    pnlWait.BackColor = Color.Red
                    pnlWait.Refresh()
                End If
                If nRetByte = XON Then 'DC1
                    bXOFF_Active = False
                    pnlWait.BackColor = Color.White
                    pnlWait.Refresh()
                End If
                ' Each byte is appended to LastSerialResponse followed by a space. A "V" followed
                ' by byte 19 is stored as "V 13 ", so flow control bytes also show up in the text
                ' as hex.
                If nRetByte >= 32 And nRetByte <= 126 Then 'Store plain text
                    LastSerialResponse = LastSerialResponse & Convert.ToChar(nRetByte) & " "
                Else  'Store Hex
                    LastSerialResponse = LastSerialResponse & Hex(nRetByte) & " "
                End If
            Loop
            Return -1

        Catch ex As Exception
            SS_Status.Refresh()
            Return 0 ' no data yet
        End Try
    End Function

    Private Sub tmrFPGA_BlockWrite_Tick(sender As Object, e As EventArgs) Handles tmrFPGA_BlockWrite.Tick

    End Sub
    ''' <summary>
    ''' Splits whole seconds since dLoadElapsTime into hh:mm:ss and shows it in the second status
    ''' panel. For example, 3725 seconds gives 1 hour with 125 seconds left, then 2 minutes with 5
    ''' left, which shows "01:02:05".
    ''' </summary>
    Private Sub UpdateElapsTime()
        Dim nSec As Long = 0
        Dim nMin As Long = 0
        Dim nHr As Long = 0
        nHr = 0
        nMin = 0
        nSec = DateDiff(DateInterval.Second, dLoadElapsTime, Now)
        If nSec > 3599 Then ' More than 1 hr
            nHr = nSec \ 3600
            nSec = nSec - (nHr * 3600)
        End If
        If nSec > 59 Then ' More than 1 min
            nMin = nSec \ 60
            nSec = nSec - (nMin * 60)
        End If
        SS_Status.Items(1).Text = Format(nHr, "00") & ":" & Format(nMin, "00") & ":" & Format(nSec, "00")
    End Sub
    ''' <summary>
    ''' Each character's code becomes two hex characters. Example: "59" gives "3539".
    ''' </summary>
    Public Function ConvertASCII_to_Hex(sData As String) As String
        Dim nIndex As Int32
        Dim sVal As String = ""
        nIndex = 0
        Try
            For nIndex = 0 To sData.Length - 1 Step 1
                ' Codes below 16 get a leading zero so every character gives exactly two digits. A
                ' tab (code 9) gives "09".
                If Asc(sData.Substring(nIndex, 1)) < 16 Then
                    sVal = sVal & "0"
                End If
                sVal = sVal & Hex(Asc(sData.Substring(nIndex, 1)))
            Next nIndex
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return (sVal)
    End Function

    ''' <summary>
    ''' Rebuilds the product list from the selected part number and then resets the file labels, so
    ''' a new load file must be chosen before Start is enabled again. Any exception ends the
    ''' application.
    ''' </summary>
    Private Sub CboPartNumbers_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CboPartNumbers.SelectedIndexChanged
        Dim nIndex As Int32
        Dim sGroupDescriptionFilter As String = ""
        Try
            nIndex = 0
            CboProducts.Items.Clear()
            If CboPartNumbers.SelectedIndex > -1 Then
                For Each rgRow In dsDataPartNumberTable.Rows
                    ' Uses a substring match, so every part number row that contains the selected
                    ' text adds its products. GroupDescriptionForPartNo keeps the description of
                    ' the last matching row.
                    If rgRow.Item(0).ToString.Contains(CboPartNumbers.Items(CboPartNumbers.SelectedIndex).ToString) Then
                        GroupDescriptionForPartNo = rgRow.Item(1).ToString.ToUpper
                        sGroupDescriptionFilter = GroupDescriptionForPartNo
                        ' For these families a "(" is added to the filter, so a product matches
                        ' only when the upper-cased description is followed directly by "(". A
                        ' group "ABC" then matches "ABC(X)" but not "ABC X".
                        If rgRow.Item(1).ToString.ToUpper.Contains("CLEARVIEW") Or rgRow.Item(1).ToString.ToUpper.Contains("POWERVIEW") Or rgRow.Item(1).ToString.ToUpper.Contains("AUTOTRAK HD") Or rgRow.Item(1).ToString.ToUpper.Contains("REVEAL") Or rgRow.Item(1).ToString.ToUpper.Contains("ZOOMSHOT") Or rgRow.Item(1).ToString.ToUpper.Contains("WIDESHOT") Then
                            sGroupDescriptionFilter += "("
                        End If
                        For Each prgrow In dsDataProductTable.Rows
                            If prgrow.Item(0).ToString.ToUpper.Contains(sGroupDescriptionFilter) Then
                                ' Products already in the list are skipped. The others are
                                ' inserted at increasing positions, which keeps the table's order.
                                If CboProducts.Items.Contains(prgrow.Item(0).ToString) Then

                                Else
                                    CboProducts.Items.Insert(nIndex, prgrow.Item(0).ToString)
                                    nIndex += 1
                                End If
                            End If
                        Next
                    End If
                Next
            End If
            lblLoadFileName.Text = ""
            lblDate.Text = ""
            lblPath.Text = ""
            If CboProducts.Items.Count > 0 Then
                CboProducts.SelectedIndex = 0
            End If
            BtnStart.Enabled = False
            BtnNewLoadFile.Enabled = True
            BtnSetLoadMode.Visible = False
            CboProducts.Enabled = True
        Catch ex As Exception
            MsgBox("Product Filter load failed. (" & ex.Message & ") Application Terminated", MsgBoxStyle.Critical, "LanneVo-rbtnControl_MouseDown")
            End
        End Try

    End Sub
    ''' <summary>
    ''' Runs only when no group description is set and a product is selected. It takes the first
    ''' part number row whose description appears, ignoring case, inside the selected product's
    ''' text.
    ''' </summary>
    Private Sub LoadAssociatedProductDescription()
        Try
            If GroupDescriptionForPartNo.Length = 0 And CboProducts.SelectedIndex > -1 And CboProducts.Text.Length > 0 Then
                For Each rgRow In dsDataPartNumberTable.Rows
                    If CboProducts.Text.ToUpper.Contains(rgRow.Item(1).ToString.ToUpper) Then
                        GroupDescriptionForPartNo = rgRow.Item(1).ToString
                        Exit For
                    End If
                Next

            End If
        Catch ex As Exception
            GroupDescriptionForPartNo = 0
        End Try
    End Sub
    ''' <summary>
    ''' Fills the part number list and leaves out a row only when it matches the row just before it,
    ''' ignoring case. A, A, B, A gives A, B, A.
    ''' </summary>
    Private Sub LoadProductNumbersComboBox()
        Dim sPartNoPrev As String = ""
        CboPartNumbers.Items.Clear()
        Try
            For Each rgRow In dsDataPartNumberTable.Rows
                If Not rgRow.Item(0).ToString.ToUpper = sPartNoPrev Then
                    CboPartNumbers.Items.Add(rgRow.Item(0).ToString)
                    sPartNoPrev = rgRow.Item(0).ToString.ToUpper
                End If
            Next
        Catch ex As Exception


        End Try

    End Sub

    ''' <summary>
    ''' BtnNewLoadFile being enabled is the condition for changing either file. The selection
    ''' handler above enables it.
    ''' </summary>
    Private Sub btnSetLoadFileName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSetLoadFileName.Click
        If BtnNewLoadFile.Enabled = True Then
            DoSetFirmwareLoadFile()
        End If
    End Sub

    Private Sub btnSetDefintionFileName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSetDefintionFileName.Click
        If BtnNewLoadFile.Enabled = True Then
            DoSetDefinitionLoadFile()
        End If
    End Sub
    ''' <summary>
    ''' While bFirmwareUpgradeActive is set, nothing happens. Otherwise the product table is
    ''' reloaded and the list refilled, and the selection is cleared so a product must be chosen
    ''' again before a file can be set. An error at either stage ends the application.
    ''' </summary>
    Public Sub ResetProductsNow(Optional bHideDisplay As Boolean = False)
        Dim nIndex As Int32
        nIndex = 0
        If bFirmwareUpgradeActive = True Then ' NOp

        Else

            Try
                LoadDefaultProductTable(bHideDisplay)
                frmInstructions.RebuildInstructionTable()
                Try
                    CboProducts.Items.Clear()
                    nIndex = 0
                    For Each rgRow In dsDataProductTable.Rows
                        ' Column 7 decides which rows appear. A blank value always shows, "Y"
                        ' shows with Camera, "N" with Control and "2" with Audio, and any other
                        ' value is never listed.
                        If rgRow.Item(7).ToString = "" Then
                            CboProducts.Items.Insert(nIndex, rgRow.Item(0).ToString)
                            nIndex += 1
                        ElseIf rbtnCamera.Checked = True And rgRow.Item(7).ToString = "Y" Then
                            CboProducts.Items.Insert(nIndex, rgRow.Item(0).ToString)
                            nIndex += 1
                        ElseIf rbtnControl.Checked = True And rgRow.Item(7).ToString = "N" Then
                            CboProducts.Items.Insert(nIndex, rgRow.Item(0).ToString)
                            nIndex += 1
                        ElseIf rbtnAudio.Checked = True And rgRow.Item(7).ToString = "2" Then
                            CboProducts.Items.Insert(nIndex, rgRow.Item(0).ToString)
                            nIndex += 1
                        End If
                    Next
                    lblLoadFileName.Text = ""
                    lblDate.Text = ""
                    lblPath.Text = ""
                    ' With this at -1, DoSetFirmwareLoadFile refuses to open until a product is
                    ' selected.
                    nProductLoadSelectIndex = -1
                    CboProducts.SelectedIndex = -1
                    bProductsReset = True
                Catch ex As Exception
                    MsgBox("Product select load failed. (" & ex.Message & ") Application Terminated", MsgBoxStyle.Critical, "EvvivelLoadder-Reset Table")
                    End
                End Try
            Catch ex As Exception
                MsgBox("Unable to Reset Product table. (" & ex.Message & ") Application Terminated", MsgBoxStyle.Critical, "EvvivelLoadder-Reset Table")
                End
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Opens a dialog for a ".s" file, starting in the folder saved in column 2 of the selected
    ''' product's grid row, or in the application folder when that cell is empty. The chosen file's
    ''' folder is written back to that cell and the whole table is saved as XML under
    ''' sUserApplicationDirectory, so the next dialog starts there.
    ''' </summary>
    Private Sub DoSetFirmwareLoadFile()
        Dim objOpenFileDialog As New OpenFileDialog()
        If nProductLoadSelectIndex = -1 Then
            MsgBox("Product not selected")
            Exit Sub
        End If
        Try
            If bFirmwareUpgradeActive = True Then ' NOp
            Else
                With objOpenFileDialog
                    .Filter = "Load Files ( *.s) | *.s"
                    .CheckFileExists = True
                    .CheckPathExists = True
                    .Title = "Select Firmware Load file"
                    If DGV_Products.Rows(nProductLoadSelectIndex).Cells(2).Value <> "" Then
                        .InitialDirectory = DGV_Products.Rows(nProductLoadSelectIndex).Cells(2).Value
                    Else
                        .InitialDirectory = My.Application.Info.DirectoryPath
                    End If
                    .ShowDialog()
                    ' A cancelled dialog leaves FileName empty. Start is then disabled only if no
                    ' definition file is set.
                    If .FileName = "" Then
                        sLoadFilePath = ""
                        lblLoadFileName.Text = ""
                        If lblDefinitionFileName.Text.Length = 0 Then
                            BtnStart.Enabled = False
                        End If
                    Else
                        sLoadFilePath = .FileName
                        ' The path is split at its last separator, so "C:\loads\a.s" shows "a.s"
                        ' as the name and "C:\loads" as the path.
                        lblLoadFileName.Text = sLoadFilePath.Substring(sLoadFilePath.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
                        lblPath.Text = sLoadFilePath.Substring(0, sLoadFilePath.LastIndexOf(IO.Path.DirectorySeparatorChar))
                        lblDate.Text = FileDateTime(.FileName)
                        DGV_Products.Rows(nProductLoadSelectIndex).Cells(2).Value = .FileName.Substring(0, .FileName.LastIndexOf(IO.Path.DirectorySeparatorChar))
                        If DGV_Products.IsCurrentRowDirty = True Then
                            ' Commits any pending edit in the grid so that the saved XML includes
                            ' the new folder.
                            DGV_Products.EndEdit()
                        End If
                        CType(DGV_Products.DataSource, DataTable).WriteXml(sUserApplicationDirectory & "\LanneVo_ProductInfo.xml")
                        BtnStart.Enabled = True
                    End If
                    .Dispose()
                End With
            End If
        Catch ex As Exception
            MsgBox("Set Firmware load file" & ex.Message, MsgBoxStyle.Critical, "LanneVoP-DoClearDefinitionLoadFile")
        End Try
    End Sub
    ''' <summary>
    ''' Clears the load file. The path and date labels and the Start button are left as they are
    ''' while a definition file is still named, and nothing changes while bFirmwareUpgradeActive is
    ''' set.
    ''' </summary>
    Private Sub DoClearFirmwareLoadFile()
        Try
            If bFirmwareUpgradeActive = True Then ' NOp
            Else
                sLoadFilePath = ""
                lblLoadFileName.Text = ""
                If lblDefinitionFileName.Text.Length = 0 Then
                    lblPath.Text = ""
                    lblDate.Text = ""
                    BtnStart.Enabled = False
                End If
            End If
        Catch ex As Exception
            MsgBox("Clear Firmware load file" & ex.Message, MsgBoxStyle.Critical, "LanneVo-DoClearDefinitionLoadFile")
        End Try
    End Sub
End Class
