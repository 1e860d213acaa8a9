' Handles product-table migration, the serial command console and the block-wise firmware load for
' FPGA_V3 video devices on the main form. MigrateProducts copies load-file names and paths from
' the old product grid into DGV_Products, saves the table as XML and rebuilds the product combo
' box. The command-mode menu disables the load controls, runs ProcessSerialCommands as a modal
' dialog, then restores them. FPGA_V3_BlockLoad identifies the device over SerialPortLoad, checks
' the file against the device and its revision, then streams the file line by line through
' GetFPGA_Block and WriteFPGA_Block, pausing while bXOFF_Active is set. It ends by waiting for
' load and activate acknowledgements, sharing rdrLoadFile, LastSerialResponse, bXOFF_Active and
' bUserCancel with other form members.
Option Explicit On
Option Strict Off

Imports System.IO
Imports System.IO.Ports
Imports System.Threading

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies column 1 (load file name) and column 2 (path) from DGV_Old_Products into DGV_Products
    ''' wherever column 0 (product name) matches. It writes the result to LanneVo_ProductInfo.xml
    ''' and then repopulates CboProducts for the selected device class. The contents of
    ''' sMigrateProductTable are not read here; only whether it is non-empty matters, because that
    ''' sets the flag passed to SetupMigrateGrid. A message is shown unless bHideDisplay is True.
    ''' </summary>
    Public Sub MigrateProducts(ByVal sMigrateProductTable As String, Optional ByVal bHideDisplay As Boolean = False)
        ' Accumulates one "path\file" line per changed product, which is shown at the end only
        ' when nChangeCount is above zero.
        Dim sMigrateProgress As String = "Product Loadfile Path(s) updated: " & vbCrLf
        Dim nChangeCount As Integer = 0
        Dim dtUpdate As New DataTable
        Dim dgrMain As DataGridViewRow = Nothing
        Dim dgrOld As DataGridViewRow = Nothing
        Dim nIndex As Integer = 0
        Dim bLoadFileChange As Boolean = False

        'prevent product migration when the firmware load active
        If bFirmwareUpgradeActive = True Then
            ' This check comes before Start is disabled, so a running firmware load keeps its
            ' button state untouched.
            Exit Sub
        End If

        BtnStart.Enabled = False

        If sMigrateProductTable.Length > 0 Then
            bLoadFileChange = True
        End If

        ' Migration and the combo reload run only when SetupMigrateGrid returns True; otherwise
        ' control falls straight to the reset block at the end of the sub.
        If SetupMigrateGrid(bLoadFileChange) Then
            'Ok the migrate grid loaded, migrate the path information
            'The product information always matches so only the path has to be migrated.
            Try
                ' Both grids must have rows, otherwise nothing is copied, but the table is still
                ' saved and the combo box is still rebuilt.
                If DGV_Products.Rows.Count > 0 And DGV_Old_Products.Rows.Count > 0 Then
                    DGV_Products.EditMode = DataGridViewEditMode.EditOnEnter
                    DGV_Products.BeginEdit(True)

                    For Each dgrMain In DGV_Products.Rows()
                        For Each dgrOld In DGV_Old_Products.Rows()
                            ' Nested scan compares every new row with every old row by product
                            ' name. Old rows with a blank load file are passed over, so a later
                            ' duplicate name that does have a file can still match.
                            If dgrMain.Cells(0).Value = dgrOld.Cells(0).Value Then
                                'check for no load file
                                If dgrOld.Cells(1).Value.ToString.Trim <> "" Then
                                    'ok this record has a valid load file
                                    If dgrMain.Cells(1).Value <> dgrOld.Cells(1).Value Then
                                        'if the loadfile name does not match this record has been modified
                                        dgrMain.Cells(1).Value = dgrOld.Cells(1).Value
                                        ' Worked example: old row "Cam1" with file "a.hex" and
                                        ' path "C:\Loads" against new row "Cam1" with file "b.hex"
                                        ' copies both cells, raises nChangeCount to 1 and appends
                                        ' "C:\Loads\a.hex" to the report.
                                        dgrMain.Cells(2).Value = dgrOld.Cells(2).Value
                                        nChangeCount += 1
                                        sMigrateProgress = sMigrateProgress & dgrMain.Cells(2).Value.ToString & "\" & dgrMain.Cells(1).Value.ToString & vbCrLf
                                    End If
                                    ' Stops at the first old row that matches and has a load file,
                                    ' whether or not anything changed, so each product is updated
                                    ' at most once.
                                    Exit For
                                End If
                            End If
                        Next
                    Next
                End If
                ' Commits the edit started by BeginEdit before saving, so the last changed cell is
                ' included in the bound table.
                DGV_Products.EndEdit()
                DGV_Products.Refresh()

                ' The grid's DataSource must be a DataTable for this cast; the saved XML
                ' overwrites the previous product file in the user application directory.
                CType(DGV_Products.DataSource, DataTable).WriteXml(sUserApplicationDirectory & "\LanneVo_ProductInfo.xml")

                If bHideDisplay = False Then
                    If nChangeCount > 0 Then
                        MsgBox(sMigrateProgress & vbCrLf & "Migration complete", MsgBoxStyle.Exclamation, "LanneVo-Migrate")
                    Else
                        MsgBox("Migration complete", MsgBoxStyle.Exclamation, "LanneVo-Migrate")
                    End If
                End If

            Catch ex As Exception
                ' Any exception while copying or saving ends the sub here, skipping both the combo
                ' reload and the label reset below.
                MsgBox("Migrate Product table failed. (" & ex.Message & ") Application Terminated", MsgBoxStyle.Information, "LanneVo-MigrateProductsToolStripMenuItem_Click")
                dtUpdate.Clear()
                dtUpdate = Nothing
                ' Leaves before the reset at the end of the sub, so the old grid is unbound and
                ' Start is enabled again here.
                DGV_Old_Products.DataSource = Nothing
                BtnStart.Enabled = True
                Exit Sub
            End Try

            'reset the product selection combo box

            Try

                ' Rebuilds the selection list from dsDataProductTable rather than from the grid.
                ' Column 7 holds the device-class code: a blank code is always listed, while "Y",
                ' "N" and "2" are listed only when the camera, control or audio radio button is
                ' checked. For example, with rbtnAudio checked, a row whose code is "Y" is
                ' skipped.
                CboProducts.Items.Clear()
                nIndex = 0
                For Each drdUpdate In dsDataProductTable.Rows
                    If drdUpdate.Item(7).ToString = "" Then
                        ' nIndex counts only inserted items, so each insert appends at the end and
                        ' keeps table order.
                        CboProducts.Items.Insert(nIndex, drdUpdate.Item(0).ToString)
                        nIndex += 1
                    Else
                        If rbtnCamera.Checked = True And drdUpdate.Item(7).ToString = "Y" Then
                            CboProducts.Items.Insert(nIndex, drdUpdate.Item(0).ToString)
                            nIndex += 1
                        ElseIf rbtnControl.Checked = True And drdUpdate.Item(7).ToString = "N" Then
                            CboProducts.Items.Insert(nIndex, drdUpdate.Item(0).ToString)
                            nIndex += 1
                        ElseIf rbtnAudio.Checked = True And drdUpdate.Item(7).ToString = "2" Then
                            CboProducts.Items.Insert(nIndex, drdUpdate.Item(0).ToString)
                            nIndex += 1
                        End If
                    End If
                Next

            Catch ex As Exception
                ' A failure here is reported, but the shared reset below still runs.
                MsgBox("Product select re-load failed. (" & ex.Message & ") Application Terminated", MsgBoxStyle.Critical, "LanneVo-MigrateProductsToolStripMenuItem_Click")
            End Try
        End If
        ' Clears the remembered product selection, so ProcessSerialCommands and later loads see no
        ' selected product until the user picks one again.
        nProductLoadSelectIndex = -1

        'Deselect the CboProducts Item
        CboProducts.SelectedIndex = -1
        dtUpdate.Clear()
        ' The old grid is unbound before Rows.Clear, so it is left empty for the next migration.
        DGV_Old_Products.DataSource = Nothing
        DGV_Old_Products.Rows.Clear()

        dtUpdate = Nothing
        lblLoadFileName.Text = ""
        lblDate.Text = ""
        lblPath.Text = ""
        BtnStart.Enabled = True

    End Sub

    ''' <summary>
    ''' Linear search of DGV_Products by the text of column 0; returns the zero-based position of
    ''' the first exact, case-sensitive match, or -1 when nothing matches or the grid is empty.
    ''' Example: with rows "A", "B", "C", asking for "C" returns 2.
    ''' </summary>
    Private Function GetFirmwareLoadRecordIndex(ByVal sProductName As String) As Integer
        Dim nRowIndex As Integer = 0

        If DGV_Products.Rows.Count > 0 Then
            For Each _dgr As DataGridViewRow In DGV_Products.Rows
                If _dgr.Cells(0).Value.ToString = sProductName Then
                    Return nRowIndex
                End If
                nRowIndex += 1
            Next
        End If

        Return -1
    End Function

    Private Sub CommandModeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandModeToolStripMenuItem.Click

        ' A failed earlier port selection gets one retry at 9600 baud; if that also fails the
        ' console is not opened at all.
        If bCommPortSelectError = True Then
            If OpenSerialForSerialCommands(9600) = False Then
                MsgBox("Option requires active Comport. ", MsgBoxStyle.Information, "LanneVo-Load Serial command form")
                Exit Sub
            End If
        End If

        ' Maintain buttons States if menu used during firmware upgrade 
        If bFirmwareUpgradeActive = False And (BtnStart.Enabled = True Or lblPath.Text.Length = 0) Then
            ' The main form is hidden and its load controls disabled for as long as the modal
            ' console runs.
            Me.Visible = False
            BtnStart.Enabled = False
            BtnNewLoadFile.Enabled = False
            BtnSetLoadMode.Enabled = False
            CboProducts.Enabled = False
            ProcessSerialCommands()
            Me.Visible = True
            CboProducts.Enabled = True
            ' Start comes back only when a load path is shown, and New Load File only when a
            ' product is selected, so the buttons return to what the current selection allows.
            If lblPath.Text.Length > 0 Then
                BtnStart.Enabled = True
            End If
            If CboProducts.SelectedIndex > -1 Then
                BtnNewLoadFile.Enabled = True
            End If

        Else
            SS_Status.Items(0).Text = "Error: Active Firmware load or start button disabled"
        End If


    End Sub
    ''' <summary>
    ''' Builds and shows the serial command dialog, configured from the selected product row. It
    ''' defaults to 9600 baud with the FPGA console off. Column 3 supplies the baud rate and column
    ''' 4 the processor type, and both are read only when nProductLoadSelectIndex points inside the
    ''' grid.
    ''' </summary>
    Private Sub ProcessSerialCommands()
        Dim frm_Serial_Commands As New frmSerialCommands

        frm_Serial_Commands.BaudRate = 9600
        frm_Serial_Commands.FPGA_Console = False
        ' The range check guards the Rows() lookups below; -1 (no selection) leaves the defaults
        ' in place.
        If nProductLoadSelectIndex > -1 And nProductLoadSelectIndex < DGV_Products.RowCount Then
            If DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).Value = "TMS320C5535" = True Or _
                DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).Value = "ADSP-21479" = True Or _
                DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).Value = "ADSP-21489" = True Or _
                DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).Value = "FPGA_V3" = True Or _
                DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).Value = "FPGA" = True Then

                ' Only the five processor types listed above take their baud rate from column 3,
                ' so "FPGA_V" and "FPGA_V1" keep 9600 baud even though they get the FPGA console.
                frm_Serial_Commands.BaudRate = DGV_Products.Rows(nProductLoadSelectIndex).Cells(3).Value
                If DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).Value = "TMS320C5535" = True Then
                    frm_Serial_Commands.No_BinaryConversion = True
                End If
            End If
            If DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).Value = "FPGA" = True Or _
            DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).Value = "FPGA_V" = True Or _
            DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).Value = "FPGA_V1" = True Or _
            DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).Value = "FPGA_V3" = True Then
                frm_Serial_Commands.FPGA_Console = True
            End If

        End If
        ' When bProductsReset is True as the first dialog closes, the dialog is shown a second
        ' time with RebuildTable False. The flag is then always cleared after the port is closed.
        frm_Serial_Commands.RebuildTable = bProductsReset
        frm_Serial_Commands.Custom_DEV_INQ = bCustom_DEV_INQ_Mode
        frm_Serial_Commands.ShowDialog()
        If bProductsReset = True Then
            bProductsReset = False
            frm_Serial_Commands.RebuildTable = bProductsReset
            frm_Serial_Commands.ShowDialog()
        End If

        frm_Serial_Commands.Dispose()
        ' Releases the serial port after the console is done, so a later load can open it again.
        CloseCommunications()
        bProductsReset = False
    End Sub

    ''' <summary>
    ''' Loads an S-record style FPGA_V3 file into the video device and returns True only after the
    ''' device acknowledges the load ("E0"), acknowledges activation ("E0") and answers the final
    ''' version request. Stages: identify the device, check that the file matches the device family
    ''' and revision, find the start record and size, stream the blocks, then run the
    ''' acknowledgement handshakes. Every failure path closes SerialPortLoad, and rdrLoadFile where
    ''' it is open, and returns False.
    ''' </summary>
    Private Function FPGA_V3_BlockLoad(ByVal sLoadFile As String) As Boolean

        Dim sReadLine As String = ""
        Dim sLoadFileSize As String = ""
        Dim nFileSize As Integer = 0
        Dim bNotLoadFile As Boolean = False
        Dim nLineCount As Integer = 0
        Dim bRev2_CAT5_Firmware As Boolean = False
        Dim bBusyFlag As Boolean = False
        Dim nVerifyCheckPoint As Integer = 0
        Dim nVerifyRecord As Integer = 0
        Dim nCurrentFileAddress As Integer = 0

        ' bUserCancel is cleared at entry and is checked after each pass of the stream loop; the
        ' skip loop below also sets it when the file runs out.
        bUserCancel = False

        If OpenSerialCommunications() = False Then
            '' Serial comports not operational (open failed), exit
            MsgBox(CboProducts.Text & " Failed. Serial communication not available.", MsgBoxStyle.Exclamation, "LanneVo-BtnStart")

            Return False
        End If

        Try
            'Load all of the Hex records into the start address of the loaded code
            'Start a thread to fetch the hex records and verify the start record is loadable

            SS_Status.Items(0).Text = "Identify Video Loaded"
            SS_Status.Refresh()

            ' Sends the identify command "V"; a reply shorter than 10 characters gets exactly one
            ' more try before failing.
            If SendFPGADataRecord("V", True, False) Then
                ' received identify
                If LastSerialResponse.Length > 0 Then

                    'If we have reponse data but not number of characters required for the identity,
                    'try it one more time. Do not print except on last try

                    If LastSerialResponse.Length < 10 Then
                        SendFPGADataRecord("V", True, False)

                        'second chance for identity response
                        If LastSerialResponse.Length < 10 Then
                            SS_Status.Items(0).Text = "Failed. Video device response error" & LastSerialResponse
                            SS_Status.Refresh()

                            If SerialPortLoad.IsOpen Then
                                SerialPortLoad.Close()
                            End If
                            Return False
                        End If

                    End If

                    ' The device reply and the file name must carry the same family tag
                    ' ("_CCU_CAT5_" or "_CCU_WL_"), compared without regard to case. A reply
                    ' without "_CCU_" counts as a response error, while a reply with a different
                    ' family counts as a mismatch.
                    If LastSerialResponse.ToUpper.Contains("_CCU_CAT5_") And sLoadFile.ToUpper.Contains("_CCU_CAT5_") Or _
                        LastSerialResponse.ToUpper.Contains("_CCU_WL_") And sLoadFile.ToUpper.Contains("_CCU_WL_") Then

                        SS_Status.Items(0).Text = "Video Load Verified"
                        SS_Status.Refresh()

                        'Set this flag if running on a rev 2 CCU CAT 5 Board
                        If LastSerialResponse.ToUpper.Contains("_CCU_CAT5_REV_2_") Then
                            bRev2_CAT5_Firmware = True
                        End If

                    Else
                        'loaded file does not match the video board or the video board did not identify
                        If Not LastSerialResponse.ToUpper.Contains("_CCU_") Then
                            SS_Status.Items(0).Text = "Failed. Video device response error" & LastSerialResponse

                        Else
                            SS_Status.Items(0).Text = "Failed. Video Load Mismatch, Load Failed"
                        End If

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
        Thread.Sleep(250)

        Try
            'Our video device is ready for code load (but may not be a match). Load all of the Hex records into the start address of the loaded code

            rdrLoadFile = File.OpenText(sLoadFile)

            SS_Status.Items(0).Text = "Verify Load File"
            SS_Status.Refresh()

            ' Scans at most the first 10 lines for one of the two hex marker strings. On a match,
            ' sReadLine keeps that line for the revision checks below; on the 11th line without a
            ' match, the file is rejected.
            While Not rdrLoadFile.EndOfStream

                sReadLine = rdrLoadFile.ReadLine()

                nLineCount += 1
                'Check for the presence of CCU_CAT5_ REV_02 string(Non Evvivel 112452 processors support only one CCU H/W version info

                If sReadLine.ToUpper.Contains("5143555F4343555F434154355F") Or _
                sReadLine.ToUpper.Contains("5143555F4343555F574952454C4553535F") Then
                    'Firmware file for specific CCU HW detected - leave this verify loop 
                    Exit While
                End If
                If nLineCount > 10 Then
                    'If we have not detected CCU_CAT5_REV files even after 10 records - no hope -- abort mission
                    bNotLoadFile = True
                    Exit While
                End If
            End While

            rdrLoadFile.Close()

            If bNotLoadFile Then
                MsgBox(CboProducts.Text & " Failed. Invalid file selected for load", MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
                If Not rdrLoadFile Is Nothing Then
                    rdrLoadFile.Close()
                End If

                If SerialPortLoad.IsOpen Then
                    SerialPortLoad.Close()
                End If
                Return False

            End If

            'Check the version of hardware vs Firmware

            If bRev2_CAT5_Firmware And Not sReadLine.ToUpper.Contains("5143555F4343555F434154355F5245565F325F") Then

                'Rev 02 of CCA CAT5 incorrect load file
                If CheckCAT5_FPGAFile(sLoadFile, "5143555F4343555F434154355F5245565F325F", nVerifyCheckPoint, nVerifyRecord, nFileSize) = False Then
                    SS_Status.Items(0).Text = "QCU CAT5 Hardware firmware mismatch"
                    SS_Status.Refresh()
                    MsgBox(CboProducts.Text & " Failed. QCU CAT5 REV02 hardware requires QCU CAT5 REV02 firmware  " & vbCrLf & "" & _
                    "  Select Quick-Connect CCU CAT-5(Video'A')  ", MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
                    If Not rdrLoadFile Is Nothing Then
                        rdrLoadFile.Close()
                    End If
                    If SerialPortLoad.IsOpen Then
                        SerialPortLoad.Close()
                    End If
                    Return False

                End If


            ElseIf sReadLine.ToUpper.Contains("5143555F4343555F434154355F5245565F325F") And Not bRev2_CAT5_Firmware Then
                'Processor chip can not support CCU H/W version info different than QCU CAT5 REV02
                SS_Status.Items(0).Text = "QCU CAT5 Hardware firmware mismatch"
                SS_Status.Refresh()
                MsgBox(CboProducts.Text & " Failed. QCU CAT5 REV01 hardware does not support QCU CAT5 REV02 firmware  " & vbCrLf & "" & _
                "  Select Quick-Connect CCU CAT-5(Video)  ", MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
                If Not rdrLoadFile Is Nothing Then
                    rdrLoadFile.Close()
                End If
                If SerialPortLoad.IsOpen Then
                    SerialPortLoad.Close()
                End If
                Return False

            End If


            ' nFileSize is still zero when the revision check above did not call
            ' CheckCAT5_FPGAFile with success, so the search is repeated here. Revision-2 hardware
            ' searches its own marker and ignores the result; other hardware tries two markers in
            ' turn and fails only if both miss.
            If nFileSize = 0 Then

                'Limit the last address to the end of the loaded code area 

                If bRev2_CAT5_Firmware = True Then
                    CheckCAT5_FPGAFile(sLoadFile, "5143555F4343555F434154355F5245565F325F", nVerifyCheckPoint, nVerifyRecord, nFileSize)
                Else

                    If CheckCAT5_FPGAFile(sLoadFile, "5143555F4343555F434154355F54", nVerifyCheckPoint, nVerifyRecord, nFileSize) = False Then
                        If CheckCAT5_FPGAFile(sLoadFile, "5143555F4343555F434154355F43", nVerifyCheckPoint, nVerifyRecord, nFileSize) = False Then
                            SS_Status.Items(0).Text = "QCU CAT5 firmware file corrupted"
                            SS_Status.Refresh()
                            If Not rdrLoadFile Is Nothing Then
                                rdrLoadFile.Close()
                            End If
                            If SerialPortLoad.IsOpen Then
                                SerialPortLoad.Close()
                            End If
                            Return False
                        End If
                    End If
                End If
            End If

            ' Reopens the file from the start for streaming, since the scans above closed or moved
            ' past the earlier reader; dLoadElapsTime starts the elapsed-time display from this
            ' point.
            rdrLoadFile = File.OpenText(sLoadFile)
            dLoadElapsTime = Now

        Catch ex As Exception
            MsgBox(CboProducts.Text & " Failed. " & ex.Message, MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
            If Not rdrLoadFile Is Nothing Then
                rdrLoadFile.Close()
            End If
            If SerialPortLoad.IsOpen Then
                SerialPortLoad.Close()
            End If
            Return False

        End Try


        SS_Status.Items(0).Text = ""
        SS_Status.Refresh()

        ' The size goes through a string and back to a number under Option Strict Off. It sets the
        ' progress bar maximum, and the bar throws if the running byte count goes above it.
        sLoadFileSize = nFileSize
        Dim nCurrentByteCount As Integer = 0
        Dim nRecordCount As Integer = 0


        LastSerialResponse = ""

        PBLoadProgress.Maximum = sLoadFileSize

        Do While Not rdrLoadFile.EndOfStream

            If bXOFF_Active = False Then

                ' Before each block, lines are read and discarded until nRecordCount reaches
                ' nVerifyCheckPoint, so streaming starts at the record CheckCAT5_FPGAFile located.
                ' Example: a checkpoint of 3 skips the first three lines in the first pass only,
                ' after which the condition stays false. Running out of file during the skip sets
                ' bUserCancel, so the load ends as a cancel.
                While nVerifyCheckPoint > nRecordCount

                    sReadLine = rdrLoadFile.ReadLine()
                    nRecordCount = nRecordCount + 1
                    nCurrentFileAddress = nCurrentFileAddress + sReadLine.Length
                    If rdrLoadFile.EndOfStream = True Then
                        bUserCancel = True
                    End If
                End While


                ' GetFPGA_Block returns "" while the device has signalled XOFF or at end of file,
                ' so an empty line here means nothing is sent this pass.
                sReadLine = GetFPGA_Block()

                ' A "-" in the returned text is treated as the device's negative reply to the
                ' previous command, which sets the busy state. The first block without one clears
                ' the busy status text.
                If sReadLine.Contains("-") Then
                    'sReadline contains the NACK response to the last send command
                    bBusyFlag = True
                ElseIf bBusyFlag Then
                    SS_Status.Items(0).Text = ""
                    SS_Status.Refresh()
                    bBusyFlag = False
                End If

                If sReadLine.Length > 0 Then

                    WriteFPGA_Block(sReadLine)

                    ' An "S9" record is the last one sent: the rest of the file is read and
                    ' discarded, so EndOfStream becomes True and the loop ends.
                    If sReadLine.StartsWith("S9") Then
                        rdrLoadFile.ReadToEnd()
                    End If

                    ' Progress counts characters per line without line endings. Example: 5000 of
                    ' 20000 gives 0.25, which the format " 00%" shows as " 25% Complete".
                    nCurrentByteCount += sReadLine.Length
                    PBLoadProgress.Value = nCurrentByteCount
                    Me.Text = MyExeName & Format((nCurrentByteCount / sLoadFileSize), " 00% Complete")
                    PBLoadProgress.Refresh()

                    UpdateElapsTime()
                    Me.Refresh()
                End If

                ' While busy, the loop pauses 500 ms per pass and keeps the UI responsive with
                ' DoEvents.
                If bBusyFlag Then
                    SS_Status.Items(0).Text = "Video Device Busy"
                    SS_Status.Refresh()
                    My.Application.DoEvents()
                    System.Threading.Thread.Sleep(500)

                End If
            Else
                ' While XOFF is active, nothing is read; flow control is polled every 10 ms until
                ' the device releases it.
                CheckFlowControl()
                System.Threading.Thread.Sleep(10)
                My.Application.DoEvents()
            End If

            If bUserCancel Then
                Exit Do
            End If

            My.Application.DoEvents()

        Loop

        Try
            ' Reaching end of file is the only path that goes on to the handshakes; an early exit
            ' because of bUserCancel falls to the Else branch.
            If rdrLoadFile.EndOfStream Then

                'Web Page content is now loaded to the video device. Check for acknowlege message to indicate load is complete
                If rdrLoadFile Is Nothing = False Then
                    rdrLoadFile.Close()
                End If

                ' Gives the device one second to finish before the load acknowledgement is read.
                Thread.Sleep(1000)

                SS_Status.Items(0).Text = "Wait Load Ack"
                SS_Status.Refresh()

                Receive_FPGADataResponse()

                If LastSerialResponse.Length > 0 Then
                    ' Any reply containing "E0" counts as acknowledgement; any other non-empty
                    ' reply is shown in the status bar as the failure reason.
                    If LastSerialResponse.Contains("E0") Then
                        SS_Status.Items(0).Text = "Video Load Complete "
                        SS_Status.Refresh()
                        'Load is complete - now send the activate command from the microcontroller

                    Else
                        SS_Status.Items(0).Text = "Video Load Failed " & LastSerialResponse

                        SS_Status.Refresh()
                        If SerialPortLoad.IsOpen Then
                            SerialPortLoad.Close()
                        End If
                        Return False
                    End If

                Else
                    MsgBox(CboProducts.Text & " Failed. Video Device did not respond to aictivate request.", MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
                    If SerialPortLoad.IsOpen Then
                        SerialPortLoad.Close()
                    End If
                    Return False

                End If


                SS_Status.Items(0).Text = "Activate Video Load"
                SS_Status.Refresh()
                Thread.Sleep(1000)

                LastSerialResponse = ""


                'First try to send the message using interrupts
                SendFPGADataRecord("p", True, False)

                If LastSerialResponse.Length > 0 Then
                    If LastSerialResponse.Contains("E0") Then
                        SS_Status.Items(0).Text = "Video Load Activated"
                        SS_Status.Refresh()
                    Else
                        SS_Status.Items(0).Text = "Video Load Activation Failed (" & LastSerialResponse & ")"

                        SS_Status.Refresh()
                        If SerialPortLoad.IsOpen Then
                            SerialPortLoad.Close()
                        End If
                        Return False
                    End If

                Else
                    MsgBox(CboProducts.Text & " Failed. Video Device did not respond to aictivate request.", MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
                    If SerialPortLoad.IsOpen Then
                        SerialPortLoad.Close()
                    End If
                    Return False

                End If


                SS_Status.Items(0).Text = "Verify Activate Video Load"
                SS_Status.Refresh()

                LastSerialResponse = ""


                'First try to send the message using interrupts
                SendFPGADataRecord("V", True, False)
                'Replace the Verify response to contain just the reponse data
                If LastSerialResponse.Contains("Q") Then
                    LastSerialResponse = LastSerialResponse.Substring(LastSerialResponse.IndexOf("Q"))
                Else
                    LastSerialResponse = ""
                End If
                If LastSerialResponse.Contains("{") Then
                    LastSerialResponse = LastSerialResponse.Substring(0, LastSerialResponse.IndexOf("{"))
                End If

                If LastSerialResponse.Length > 0 Then
                    If LastSerialResponse.Contains("REV_2") Then
                        SS_Status.Items(0).Text = "(A) Video file loaded"
                    Else
                        SS_Status.Items(0).Text = "( ) Video file loaded"
                    End If

                    SS_Status.Refresh()
                Else
                    SS_Status.Items(0).Text = "Device did not respond to version request"
                    SS_Status.Refresh()

                End If
                PBLoadProgress.Value = PBLoadProgress.Maximum
                Me.Text = MyExeName & " 100% Complete"
                If SerialPortLoad.IsOpen Then
                    SerialPortLoad.Close()
                End If

                Return True
            Else

                If rdrLoadFile Is Nothing = False Then
                    rdrLoadFile.Close()
                End If

                ' Ending without end of file is reported as a user cancel when bUserCancel is set,
                ' otherwise as a generic load failure.
                If bUserCancel Then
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
            If Not rdrLoadFile Is Nothing Then
                rdrLoadFile.Close()
            End If
            If SerialPortLoad.IsOpen Then
                SerialPortLoad.Close()
            End If

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Supplies the next line for FPGA_V3_BlockLoad: it stops the block-write timer, clears the
    ''' status text and resets the retry counter for the new block, then polls flow control. It
    ''' returns the next file line only when XOFF is not active and the reader has data left, and
    ''' returns "" otherwise.
    ''' </summary>
    Private Function GetFPGA_Block() As String

        tmrFPGA_BlockWrite.Enabled = False

        SS_Status.Items(0).Text = ""

        nSendRetryCount = 0

        CheckFlowControl()
        ' AndAlso keeps the reader untouched while XOFF is active, so no line is consumed and lost
        ' during a pause.
        If bXOFF_Active = False AndAlso rdrLoadFile.EndOfStream = False Then

            Return rdrLoadFile.ReadLine()

        End If

        Return ""

    End Function

End Class
