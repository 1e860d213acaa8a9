' Runs the firmware and definition load for one camera model from the main form, talking to the
' device through serial command frames. The file-selection handlers set the definition path and
' labels that StartGP_MH322Load later checks before writing anything. StartGP_MH322Load sizes the
' progress bar from record counts, then calls StartFlashWrite and StartFlashWriteParity, writes
' the firmware, and closes with EndFlashWrite and EndFlashWriteParity before it writes the
' definition data. Those helpers each send one or two command frames and treat a reply containing
' an OK token (or ending in "FA" for Sanyo frames) as success. bFirmwareUpgradeActive, the file
' labels and the RBSanyo/RBPanasonic options are shared state that steers every step.
Option Strict Off
Option Explicit On

Imports System.Threading
Imports System.IO
Imports System.IO.Ports
Imports LanneVo.modGP_MH322API


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Members"

    ' Hardware Control and Status
#End Region
#Region "Definition File"

    ''' <summary>
    ''' Lets the user pick a .dft definition file for the selected product row and shows its name,
    ''' folder and timestamp. The file cannot be changed while bFirmwareUpgradeActive is set.
    ''' </summary>
    Private Sub DoSetDefinitionLoadFile()
        Dim mydlg As New System.Windows.Forms.OpenFileDialog

        ' -1 means no row is selected in DGV_Products, and the dialog needs that row to find its
        ' starting folder.
        If nProductLoadSelectIndex = -1 Then
            MsgBox("Product not selected")
            Exit Sub
        End If
        Try
            If bFirmwareUpgradeActive = False Then
                With mydlg
                    .Filter = "Load Files ( *.dft) | *.dft"
                    .CheckFileExists = True
                    .CheckPathExists = True
                    .Title = "Select Definition Load file"

                    ' Column index 2 of the selected product row holds the starting folder; if it
                    ' is blank, the dialog opens in the application's own folder.
                    If DGV_Products.Rows(nProductLoadSelectIndex).Cells(2).Value <> "" Then
                        .InitialDirectory = DGV_Products.Rows(nProductLoadSelectIndex).Cells(2).Value
                    Else
                        .InitialDirectory = My.Application.Info.DirectoryPath
                    End If
                    .ShowDialog()
                    ' FileName stays empty when the dialog is cancelled, so a cancel clears any
                    ' earlier definition selection.
                    If .FileName <> "" Then
                        gFullFileDefinitionPath = .FileName
                        ' Splits on the last directory separator, so "C:\Loads\cam.dft" shows
                        ' "cam.dft" as the name and "C:\Loads" as the path.
                        lblDefinitionFileName.Text = gFullFileDefinitionPath.Substring(gFullFileDefinitionPath.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
                        lblPath.Text = gFullFileDefinitionPath.Substring(0, gFullFileDefinitionPath.LastIndexOf(IO.Path.DirectorySeparatorChar))
                        ' The date label shows the firmware file's timestamp when a firmware path
                        ' is set, and the definition file's timestamp only when it is not.
                        If sLoadFilePath.Length > 0 Then
                            lblDate.Text = FileDateTime(sLoadFilePath)
                        Else
                            lblDate.Text = FileDateTime(gFullFileDefinitionPath)
                        End If
                        BtnStart.Enabled = True
                    Else
                        gFullFileDefinitionPath = ""
                        lblDefinitionFileName.Text = ""
                        ' Start stays enabled as long as a firmware file is still chosen, because
                        ' either file alone is enough for a load.
                        If lblLoadFileName.Text.Length = 0 Then
                            BtnStart.Enabled = False
                        End If
                    End If
                    .Dispose()

                End With
            End If
        Catch ex As Exception
            MsgBox("Set definition load file" + ex.Message, MsgBoxStyle.Critical, "LanneVo-DoClearDefinitionLoadFile")
        End Try
    End Sub

    ''' <summary>
    ''' Clears the definition selection unless a load is running.
    ''' </summary>
    Private Sub DoClearDefinitionLoadFile()
        Try
            If bFirmwareUpgradeActive = False Then
                gFullFileDefinitionPath = ""
                lblDefinitionFileName.Text = ""
                ' The path and date labels may describe the firmware file, so they are cleared
                ' only when no firmware file name remains.
                If lblLoadFileName.Text.Length = 0 Then
                    lblPath.Text = ""
                    lblDate.Text = ""
                    BtnStart.Enabled = False
                End If
            End If
        Catch ex As Exception
            MsgBox("Clear definition load file" + ex.Message, MsgBoxStyle.Critical, "LanneVo-DoClearDefinitionLoadFile")
        End Try

    End Sub

    ''' <summary>
    ''' Clearing is allowed only while BtnNewLoadFile is enabled, so a selection cannot be cleared
    ''' while that button is locked.
    ''' </summary>
    Private Sub btnClearLoadFileName_Click(sender As System.Object, e As System.EventArgs) Handles btnClearLoadFileName.Click
        If BtnNewLoadFile.Enabled Then
            Me.DoClearFirmwareLoadFile()
        End If
    End Sub

    ''' <summary>
    ''' Uses the same BtnNewLoadFile guard as the firmware clear button.
    ''' </summary>
    Private Sub btnClearDefintionFileName_Click(sender As System.Object, e As System.EventArgs) Handles btnClearDefintionFileName.Click
        If BtnNewLoadFile.Enabled Then
            Me.DoClearDefinitionLoadFile()
        End If
    End Sub

#End Region

#Region "Start Firmware Upgrade SID Series"

#Region "GP_MH322"

    ' Load Methods
    Public Function StartGP_MH322Load() As Boolean

        ' lError is returned, and it is set True only when StartFlashWrite or
        ' StartFlashWriteParity fails. Later failures are shown only in the status bar, and the
        ' function returns False for them.
        Dim lError As Boolean
        Dim sPayload As String = ""
        Dim nRet As Integer = RTN_GOOD
        Dim nEndRet As Integer = RTN_GOOD
        Dim nFirmwareEERomRecCnt As Integer = 0
        Dim nDefinitionRecCnt As Integer = 0

        ' Set the toolbar button.
        BtnStart.Enabled = False
        ' These buttons stay disabled until DisableForLoad(False) runs at the end, so the file
        ' selections cannot change in the middle of a load.
        btnSetLoadFileName.Enabled = False
        btnClearLoadFileName.Enabled = False
        btnClearDefintionFileName.Enabled = False
        btnSetDefintionFileName.Enabled = False

        dLoadElapsTime = Now
        txtResponse.Clear()

        ' Communications are reopened by each step with the settings it needs, so any open link is
        ' closed first. The Sanyo option is checked so that StartFlashWrite takes its Sanyo path.
        CloseCommunications()
        RBSanyo.Checked = True
        Try
            ' The firmware phase runs only when a firmware file is both named and present.
            ' Otherwise nRet and nEndRet keep RTN_GOOD, and control goes straight to the
            ' definition phase.
            If lblLoadFileName.Text.Length > 0 And File.Exists(sLoadFilePath) Then
                bFirmwareUpgradeActive = True

                PBLoadProgress.Minimum = 0
                PBLoadProgress.Value = 0
                ' With Maximum at 0, nothing is drawn until the record counts below have set the
                ' real range.
                PBLoadProgress.Maximum = 0

                ' Called with True, the result is used only as a record count for sizing the
                ' progress bar. The real firmware write happens later in WriteFirmwareToCamera.
                nFirmwareEERomRecCnt = WriteDataToFlash(sLoadFilePath, True)
                UpdateProgressStatus("")

                If lblDefinitionFileName.Text.Length > 0 And File.Exists(gFullFileDefinitionPath) Then
                    nDefinitionRecCnt = WriteDefinitionToEEProm(gFullFileDefinitionPath, True)
                    ' The +1 keeps Maximum above zero so the percentage below never divides by
                    ' zero. For example, 400 firmware and 50 definition records give a Maximum of
                    ' 451.
                    PBLoadProgress.Maximum = nDefinitionRecCnt + nFirmwareEERomRecCnt + 1
                Else
                    PBLoadProgress.Maximum = nFirmwareEERomRecCnt + 1

                End If
                UpdateProgressStatus("")
                ' The title shows the fraction completed as a percentage, such as 400/451 giving
                ' about 89% once the firmware is done.
                Me.Text = ModSettings.MyExeName & " " & Format(PBLoadProgress.Value / PBLoadProgress.Maximum, "Percent") & " Complete"
                Me.Refresh()

                SS_Status.Items(0).Text = "Set Flash Mode write"
                ' Put Camera into Setup mode for Write
                SS_Status.Refresh()
                ' Both the start command and the parity switch must succeed before any firmware
                ' data is sent. Each failure branch does its own cleanup because the GoTo skips
                ' the shared cleanup at the end.
                If StartFlashWrite() <> RTN_GOOD Then
                    SS_Status.Items(0).Text = "Flash Load Failed"
                    DisableForLoad(False)
                    CloseCommunications()
                    UpdateProgressStatus("")
                    lError = True
                    GoTo RequestCanceled
                Else
                    UpdateProgressStatus("")
                End If

                If StartFlashWriteParity(False) <> RTN_GOOD Then
                    SS_Status.Items(0).Text = "Flash Load Failed"
                    DisableForLoad(False)
                    CloseCommunications()
                    UpdateProgressStatus("")
                    lError = True
                    GoTo RequestCanceled

                Else
                    UpdateProgressStatus("")
                End If

                SS_Status.Items(0).Text = "Write Flash "
                SS_Status.Refresh()
                ' EndFlashWrite and EndFlashWriteParity run even when the firmware write failed,
                ' so the device is always told the write session has ended. Their results decide
                ' the status text through nRet and nEndRet.
                nRet = WriteFirmwareToCamera()
                UpdateProgressStatus("")
                ' nEndRet is checked together with nRet. If either is not RTN_GOOD, the definition
                ' phase is skipped.
                nEndRet = EndFlashWrite()
                UpdateProgressStatus("")
                EndFlashWriteParity(False)
                UpdateProgressStatus("")
                ' Set Progress Bar the firmware is done
                PBLoadProgress.Value = nFirmwareEERomRecCnt
                Me.Text = ModSettings.MyExeName & " " & Format(PBLoadProgress.Value / PBLoadProgress.Maximum, "Percent") & " Complete"
                ' Reopened with the same setting StartFlashWrite uses for its Sanyo path.
                OpenCommunications(True)

                ' When the Sanyo option is not checked, the parity restore and module reset are
                ' sent again before the link is closed.
                If RBSanyo.Checked = False Then
                    EndFlashWriteParity(False)
                    ResetModule(False)
                End If
                If nRet <> RTN_GOOD Or nEndRet <> RTN_GOOD Then
                    SS_Status.Items(0).Text = "Flash Load Failed"
                End If
                CloseCommunications()
                UpdateProgressStatus("")
            End If
            ' This is reached after a successful firmware phase, or directly when no firmware file
            ' was chosen.
            If nRet = RTN_GOOD And nEndRet = RTN_GOOD Then
                If OpenCommunications(RBSanyo.Checked) = RTN_GOOD Then
                    If lblDefinitionFileName.Text.Length > 0 And File.Exists(gFullFileDefinitionPath) Then
                        bFirmwareUpgradeActive = True
                        PBLoadProgress.Minimum = 0
                        ' The first call, with True, returns only the record count used to size
                        ' the progress bar. The real write happens at nDefRet below, called with
                        ' False, and its result is compared with RTN_GOOD.
                        nDefinitionRecCnt = WriteDefinitionToEEProm(gFullFileDefinitionPath, True)

                        UpdateProgressStatus("")
                        ' When firmware was loaded, the bar resumes after the firmware records.
                        ' For a definition-only load it starts from zero, for example Value 0 and
                        ' Maximum 51 for 50 records.
                        If lblLoadFileName.Text.Length > 0 And File.Exists(sLoadFilePath) Then
                            PBLoadProgress.Value = nFirmwareEERomRecCnt
                            PBLoadProgress.Maximum = nFirmwareEERomRecCnt + nDefinitionRecCnt + 1
                        Else
                            PBLoadProgress.Value = 0
                            PBLoadProgress.Maximum = nDefinitionRecCnt + 1
                        End If

                        PBLoadProgress.Refresh()
                        Me.Text = ModSettings.MyExeName & " " & Format(PBLoadProgress.Value / PBLoadProgress.Maximum, "Percent") & " Complete"
                        Me.Refresh()
                        UpdateProgressStatus("")
                        ' Write definition data to EEPROM
                        SS_Status.Items(0).Text = "Write Definition data "
                        SS_Status.Refresh()
                        Dim nDefRet As Integer = WriteDefinitionToEEProm(gFullFileDefinitionPath, False)
                        UpdateProgressStatus("")
                        ' The module is reset after the definition write, and the reply read next
                        ' is logged only when full data logging is on.
                        ResetModule(False)
                        UpdateProgressStatus("")
                        ' Get response from EEProm write
                        ReceiveCameraResponse(sPayload, 10, 10)
                        If bLogDataAll = True Then
                            UpdateProgressStatus(sPayload)
                        End If
                        ' Set Progress Bar the Definition is done
                        PBLoadProgress.Value = PBLoadProgress.Maximum
                        PBLoadProgress.Refresh()
                        Me.Text = ModSettings.MyExeName & " " & Format(PBLoadProgress.Value / PBLoadProgress.Maximum, "Percent") & " Complete"
                        UpdateProgressStatus("")
                        ' The status text depends on whether the definition write succeeded and
                        ' whether a firmware file was also part of this load.
                        If nDefRet = RTN_GOOD Then
                            If lblLoadFileName.Text.Length > 0 Then
                                SS_Status.Items(0).Text = "Firmware Flash and Config Loads successful"
                            Else
                                SS_Status.Items(0).Text = "Config Load successful"
                            End If

                        Else
                            If lblLoadFileName.Text.Length > 0 Then
                                SS_Status.Items(0).Text = "Firmware Flash successful and Config Load Failed"
                            Else
                                SS_Status.Items(0).Text = "Config Loads Failed"

                            End If
                        End If


                    End If

                    SS_Status.Refresh()


                    ' This pause gives the status text time to be seen before the final parity
                    ' restore and cleanup.
                    System.Threading.Thread.Sleep(1000)

                Else
                    SS_Status.Items(0).Text = "Serial port not available - Request cancled"

                End If
                If RBSanyo.Checked = False Then
                    EndFlashWriteParity(False)
                    ResetModule(False)
                End If

                ' Puts back the window title kept in the form's Tag, replacing the progress
                ' percentage text.
                Me.Text = Me.Tag
            End If

        Catch ex As Exception
            MsgBox(ex.Message, vbExclamation, "LanneVoP-BtnStart")
        End Try

        ' This shared cleanup runs after normal completion and after a caught exception, but not
        ' after the early GoTo exits.
        Thread.Sleep(1000)
        DisableForLoad(False)
        CloseCommunications()
        UpdateProgressStatus("")
' GoTo target for the two start failures. Their branches have already re-enabled the controls and
' closed communications.
RequestCanceled:
        Return lError
    End Function


#End Region
#Region "GP_MH322API"

    ' Puts the camera into either normal mode or firmware update mode
    Private Function SetFlashWriteMode(ByRef bMode As Boolean) As Integer
        ' bMode True sends the start-flash command. False sends the end command, and if that send
        ' fails it sends the RE command instead; an error is returned only when both sends fail.
        ' In either mode the reply must contain "%SF:OK" for success.
        Dim sbuffer() As Byte
        Dim sStopFlashTable() As Byte
        Dim sStartFlWrite() As Byte
        Dim sPayload As String = ""

        ' Set Write Flash to Start State
        sbuffer = System.Text.Encoding.ASCII.GetBytes("%SF")

        ' End Flash Table execution
        sStopFlashTable = System.Text.Encoding.ASCII.GetBytes("%SF:END")

        ' Start Flash Write
        sStartFlWrite = System.Text.Encoding.ASCII.GetBytes("%RE:8004:01")
        If bMode = True Then
            UpdateProgressStatus(" Set Flash Write Mode")
            If SendPanasonic(sbuffer) <> RTN_GOOD Then
                UpdateProgressStatus("Write Error")
                Return RTN_ERROR
            End If
        Else
            UpdateProgressStatus(" Set Flash Normal Mode")
            ' End firmware write and put camera into normal mode
            If SendPanasonic(sStopFlashTable) <> RTN_GOOD Then
                If SendPanasonic(sStartFlWrite) <> RTN_GOOD Then
                    UpdateProgressStatus("Write Error")
                    Return RTN_ERROR
                End If
            End If

        End If
        If ReceiveCameraResponse(sPayload, 10, 10) = RTN_GOOD Then
            If sPayload.ToUpper.Contains("%SF:OK") Then
                UpdateProgressStatus("OK")
                ' Leaving flash mode needs a second exchange: the RE command, a 2 s pause, then a
                ' module reset. The results of these steps are logged but do not change the return
                ' value, which is already decided by the "%SF:OK" check.
                If bMode = False Then
                    UpdateProgressStatus(" End Flash Write Mode")
                    If SendPanasonic(sStartFlWrite) = RTN_GOOD Then
                        ReceiveCameraResponse(sPayload, 20, 10)
                    Else
                        UpdateProgressStatus("Write Error")
                    End If
                    Thread.Sleep(2000)
                    ResetModule(False)
                    ReceiveCameraResponse(sPayload, 10, 10)
                End If
                Return RTN_GOOD
            Else
                Return RTN_ERROR
            End If
        Else
            UpdateProgressStatus("Timeout")
            Return RTN_ERROR
        End If
    End Function

    ''' <summary>
    ''' Builds and sends one compressed flash record made of a fixed header, the compressed data and
    ''' a checksum pad. It returns RTN_GOOD when the reply contains "WFZ:OK", RTN_ERROR for any
    ''' other reply, and RTN_TIMEOUT when no reply arrives.
    ''' </summary>
    Private Function WriteFlashData(ByVal Address As Integer, ByVal Size As Integer, ByRef sData() As Byte) As Integer
        ' Index 0–4 is a fixed prefix, index 5–10 holds the address digits, 11 is a separator,
        ' 12–15 holds the size digits and 16 ends the header. Digits are right-aligned, and any
        ' positions not overwritten keep their preset bytes as padding.
        Dim sFormat() As Byte = {&H25, &H57, &H46, &H5A, &H3A, &H30, &H30, &H30, &H30, &H30, &H30, &H3A, &H30, &H30, &H30, &H30, &H3A}
        Dim sPad() As Byte = {&H3A, &H30, &H30}
        ' Both buffers have 1025 bytes. sCam is trimmed to the real frame length before it is
        ' sent.
        Dim sComBuffer(1024) As Byte
        Dim sCam(1024) As Byte
        Dim nRecCnt As Integer = 0
        Dim nIdx As Integer = 0
        Dim nCheckSum As Byte = 0
        Dim sAddress As String = ""
        Dim sSizeLen As String = ""
        Dim sCheckSum As String = ""
        Dim sResponse As String = ""

        ' pad address out to 6 bytes
        sAddress = Hex(Address)
        ' Address &H1A2B gives "1A2B", which has length 4 and fills index 7–10. An address needing
        ' more than six hex digits matches no case, so the header keeps its preset address bytes.
        Select Case sAddress.Length
            Case 0

            Case 1
                sFormat(10) = CByte(Asc(sAddress.Substring(0, 1)))
            Case 2
                sFormat(9) = CByte(Asc(sAddress.Substring(0, 1)))
                sFormat(10) = CByte(Asc(sAddress.Substring(1, 1)))
            Case 3
                sFormat(8) = CByte(Asc(sAddress.Substring(0, 1)))
                sFormat(9) = CByte(Asc(sAddress.Substring(1, 1)))
                sFormat(10) = CByte(Asc(sAddress.Substring(2, 1)))
            Case 4
                sFormat(7) = CByte(Asc(sAddress.Substring(0, 1)))
                sFormat(8) = CByte(Asc(sAddress.Substring(1, 1)))
                sFormat(9) = CByte(Asc(sAddress.Substring(2, 1)))
                sFormat(10) = CByte(Asc(sAddress.Substring(3, 1)))
            Case 5
                sFormat(6) = CByte(Asc(sAddress.Substring(0, 1)))
                sFormat(7) = CByte(Asc(sAddress.Substring(1, 1)))
                sFormat(8) = CByte(Asc(sAddress.Substring(2, 1)))
                sFormat(9) = CByte(Asc(sAddress.Substring(3, 1)))
                sFormat(10) = CByte(Asc(sAddress.Substring(4, 1)))
            Case 6
                sFormat(5) = CByte(Asc(sAddress.Substring(0, 1)))
                sFormat(6) = CByte(Asc(sAddress.Substring(1, 1)))
                sFormat(7) = CByte(Asc(sAddress.Substring(2, 1)))
                sFormat(8) = CByte(Asc(sAddress.Substring(3, 1)))
                sFormat(9) = CByte(Asc(sAddress.Substring(4, 1)))
                sFormat(10) = CByte(Asc(sAddress.Substring(5, 1)))
        End Select

        ' pad size to 4 bytes
        sSizeLen = Hex(Size)
        ' Size 256 gives "100", which fills index 13–15. A size needing more than four hex digits
        ' leaves the size field unchanged.
        Select Case sSizeLen.Length
            Case 1
                sFormat(15) = CByte(Asc(sSizeLen.Substring(0, 1)))
            Case 2
                sFormat(14) = CByte(Asc(sSizeLen.Substring(0, 1)))
                sFormat(15) = CByte(Asc(sSizeLen.Substring(1, 1)))
            Case 3
                sFormat(13) = CByte(Asc(sSizeLen.Substring(0, 1)))
                sFormat(14) = CByte(Asc(sSizeLen.Substring(1, 1)))
                sFormat(15) = CByte(Asc(sSizeLen.Substring(2, 1)))
            Case 4
                sFormat(12) = CByte(Asc(sSizeLen.Substring(0, 1)))
                sFormat(13) = CByte(Asc(sSizeLen.Substring(1, 1)))
                sFormat(14) = CByte(Asc(sSizeLen.Substring(2, 1)))
                sFormat(15) = CByte(Asc(sSizeLen.Substring(3, 1)))
        End Select
        'Now pack the data
        nRecCnt = modGP_MH322API.CompressData(sData, sComBuffer, Size)
        ' The count CompressData returns is used as the number of bytes in sComBuffer. The XOR
        ' covers index 0 to nRecCnt-2, leaving out the final byte.
        For nIdx = 0 To nRecCnt - 2
            nCheckSum = nCheckSum Xor sComBuffer(nIdx)
        Next
        ' The running XOR is combined with &HAA to give the checksum byte. For example, a running
        ' XOR of &HA5 gives &H0F, which Hex writes as "F".
        nCheckSum = nCheckSum Xor &HAA

        sCheckSum = Hex(nCheckSum)

        ' A one-digit checksum such as "F" goes into the last pad position, so the pad's preset
        ' second byte stays in front of it as padding.
        Select Case sCheckSum.Length
            Case 1
                sPad(2) = CByte(Asc(sCheckSum.Substring(0, 1)))
            Case 2
                sPad(1) = CByte(Asc(sCheckSum.Substring(0, 1)))
                sPad(2) = CByte(Asc(sCheckSum.Substring(1, 1)))
        End Select

        ' The frame is laid out as header at index 0, then compressed data from index 17 (the
        ' header length), with the pad overlapping it as described next.
        sFormat.CopyTo(sCam, 0)
        System.Array.Copy(sComBuffer, 0, sCam, sFormat.Length, nRecCnt)
        ' The pad starts two bytes before the end of the copied data, so it replaces the last two
        ' compressed bytes and adds one byte more.
        System.Array.Copy(sPad, 0, sCam, sFormat.Length + nRecCnt - 2, sPad.Length)
        ' The upper bound 17+nRecCnt is exactly the last pad byte. For example, nRecCnt 100 gives
        ' a 118-byte frame.
        ReDim Preserve sCam(sFormat.Length + nRecCnt + sPad.Length - 3)

        ' The send result is not checked; only the reply decides success.
        SendPanasonic(sCam)
        Thread.Sleep(10)
        If ReceiveCameraResponse(sResponse, 10, 10) = RTN_GOOD Then
            If sResponse.ToUpper.Contains("WFZ:OK") Then
                Return RTN_GOOD
            Else
                Return RTN_ERROR
            End If

        Else

            Return RTN_TIMEOUT
        End If
    End Function

    ''' <summary>
    ''' Puts the device into firmware-write mode using two register writes. It returns RTN_GOOD only
    ''' when both writes are acknowledged, on either the normal path or a fallback path that first
    ''' forces even parity.
    ''' </summary>
    Public Function StartFlashWrite() As Integer
        Dim sStartFirmwareWriteHead() As Byte
        Dim sStartFirmwareWriteSizeAddress() As Byte
        Dim sStartFirmwareWriteFinalCheck() As Byte
        Dim sSanyoFinalCheck() As Byte
        Dim sCheckMode() As Byte

        Dim sPayload As String = ""

        sStartFirmwareWriteHead = System.Text.Encoding.ASCII.GetBytes("%WE:0EF7:01:5A:F0")
        ' These byte frames are sent with SendSanyo and end with DNE. The 11 passed with them
        ' matches their length, and the check-mode frame uses 9.
        sStartFirmwareWriteSizeAddress = New Byte() {160, 25, 1, 0, 14, 15, 7, 5, 10, 19, DNE}
        sStartFirmwareWriteFinalCheck = System.Text.Encoding.ASCII.GetBytes("%WE:0EF8:01:A5:0F")
        sSanyoFinalCheck = New Byte() {160, 25, 1, 0, 14, 15, 8, 10, 5, 18, DNE}

        ' Checks camera mode
        sCheckMode = New Byte() {128, 25, 1, 0, 4, 0, 8, 90, DNE}
        ' Check for Sanyo Camera
        If RBSanyo.Checked = True Then
            ' On the Sanyo path, the device is first asked for its mode. Only a reply starting
            ' "C0" and ending "FA" counts as normal mode and allows the two Sanyo-framed writes.
            If OpenCommunications(True) = RTN_GOOD Then
                UpdateProgressStatus("Check Mode")
                If SendSanyo(sCheckMode, 9, True) = RTN_GOOD Then
                    If ReceiveCameraResponse(sPayload, 10, 10) = RTN_GOOD Then
                        If sPayload.StartsWith("C0") And sPayload.EndsWith("FA") Then
                            ' Sanyo Camera standard Mode 0E
                            UpdateProgressStatus("Normal Mode")
                            UpdateProgressStatus(".0EF7 > 5A")
                            ' If this first write fails, or its reply does not end in "FA",
                            ' control drops to the safe-mode path below. A failure on the second
                            ' write returns RTN_ERROR without trying that path.
                            If SendSanyo(sStartFirmwareWriteSizeAddress, 11, True) = RTN_GOOD Then
                                If ReceiveCameraResponse(sPayload, 10, 10) = RTN_GOOD Then
                                    If sPayload.EndsWith("FA") Then
                                        UpdateProgressStatus("OK")
                                        UpdateProgressStatus(".0EF8 > A5")
                                        If SendSanyo(sSanyoFinalCheck, 11, True) = RTN_GOOD Then

                                            If ReceiveCameraResponse(sPayload, 10, 10) = RTN_GOOD Then
                                                If sPayload.EndsWith("FA") Then
                                                    UpdateProgressStatus("OK")
                                                    Return RTN_GOOD
                                                Else
                                                    UpdateProgressStatus(sPayload)
                                                End If
                                            Else
                                                UpdateProgressStatus("Timeout")
                                            End If

                                        Else
                                            UpdateProgressStatus("Write Error")
                                        End If
                                        Return RTN_ERROR
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' Sanyo MiniMe
            StartFlashWriteParity(True)
            ' Safe-mode path: parity is forced to even first, then the link is reopened with False
            ' and the module reset. The same two register writes are then sent as text commands,
            ' and each needs a reply containing "%WE:OK".
            UpdateProgressStatus("Safe Mode")
            If OpenCommunications(False) = RTN_GOOD Then
                ResetModule(False)

                ' Start Firmware Update
                UpdateProgressStatus(" 0EF7 > 5A")
                If SendPanasonic(sStartFirmwareWriteHead) = RTN_GOOD Then
                    If ReceiveCameraResponse(sPayload, 10, 10) = RTN_GOOD Then
                        If sPayload.ToUpper.Contains("%WE:OK") Then
                            UpdateProgressStatus("OK")
                            UpdateProgressStatus(" 0EF8 > A5")
                            If SendPanasonic(sStartFirmwareWriteFinalCheck) = RTN_GOOD Then
                                If ReceiveCameraResponse(sPayload, 10, 10) = RTN_GOOD Then
                                    If sPayload.ToUpper.Contains("%WE:OK") Then
                                        UpdateProgressStatus("OK")
                                        Return RTN_GOOD
                                    Else
                                        UpdateProgressStatus(sPayload)
                                    End If
                                Else
                                    UpdateProgressStatus("Timeout")
                                End If
                            Else
                                UpdateProgressStatus("Write Error")
                            End If
                            UpdateProgressStatus(sPayload)
                        End If
                    Else
                        UpdateProgressStatus("Timeout")
                    End If
                Else
                    UpdateProgressStatus("Write Error")
                End If

            End If
            ' Reached when the safe-mode path fails, or when its communications cannot be opened.
            Return RTN_ERROR

        Else
            ' Open Communications
            If OpenCommunications(False) = RTN_GOOD Then
                ' Start Firmware Update
                UpdateProgressStatus(" 0EF7 > 5A")
                ' Non-Sanyo path. A reply without "%WE:OK" resets the module and returns
                ' RTN_ERROR, but no reply at all to the first write triggers the even-parity retry
                ' below.
                If SendPanasonic(sStartFirmwareWriteHead) = RTN_GOOD Then
                    If ReceiveCameraResponse(sPayload, 10, 10) = RTN_GOOD Then
                        If sPayload.ToUpper.Contains("%WE:OK") Then
                            UpdateProgressStatus("OK")
                            UpdateProgressStatus(" 0EF8 > A5")
                            If SendPanasonic(sStartFirmwareWriteFinalCheck) = RTN_GOOD Then
                                ' 0EF8 response 
                                If ReceiveCameraResponse(sPayload, 10, 10) = RTN_GOOD Then
                                    If sPayload.ToUpper.Contains("%WE:OK") Then
                                        UpdateProgressStatus("OK")
                                        Return RTN_GOOD
                                    Else
                                        UpdateProgressStatus(sPayload)
                                    End If
                                Else
                                    UpdateProgressStatus("Timeout")
                                End If
                            Else
                                UpdateProgressStatus("Write Error")
                            End If
                        Else
                            UpdateProgressStatus(sPayload)
                            ResetModule(False)
                        End If
                        Return RTN_ERROR
                    Else
                        ' The retry reopens communications with True, forces even parity and
                        ' repeats both writes. The final reply's return code is not checked; only
                        ' whether it contains "%WE:OK" decides the result.
                        If OpenCommunications(True) = RTN_GOOD Then
                            StartFlashWriteParity(True)
                            UpdateProgressStatus("Safe Mode")
                            ' Start Firmware Update
                            UpdateProgressStatus(" 0EF7 > 5A")
                            If SendPanasonic(sStartFirmwareWriteHead) = RTN_GOOD Then
                                If ReceiveCameraResponse(sPayload, 10, 10) = RTN_GOOD Then
                                    If sPayload.ToUpper.Contains("%WE:OK") Then
                                        UpdateProgressStatus("OK")
                                        UpdateProgressStatus(" 0EF8 > A5")
                                        If SendPanasonic(sStartFirmwareWriteFinalCheck) = RTN_GOOD Then
                                            ' 0EF8 response 
                                            ReceiveCameraResponse(sPayload, 10, 10)
                                            If sPayload.ToUpper.Contains("%WE:OK") Then
                                                UpdateProgressStatus("OK")
                                                Return RTN_GOOD
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            Return RTN_ERROR
                        End If
                    End If
                End If
            End If
            ' Also reached when the link cannot be opened or the first write cannot be sent.
            Return RTN_ERROR
        End If


    End Function

    ' Close Start Firmware
    Public Function EndFlashWrite() As Integer
        ' Closes the write session with two register writes sent in order. Each reply must contain
        ' "%WE:OK", and the second write is not sent if the first one fails.
        Dim sStartFirmwareEnd() As Byte
        Dim sStartFirmwareFailsafeEnd() As Byte
        Dim sPayload As String = ""
        ' End Start Firmware
        sStartFirmwareEnd = System.Text.Encoding.ASCII.GetBytes("%WE:0400:01:5A:F0")

        ' End Firmware Write
        sStartFirmwareFailsafeEnd = System.Text.Encoding.ASCII.GetBytes("%WE:0401:01:55:FF")
        UpdateProgressStatus(" 0400 > 5A")
        If SendPanasonic(sStartFirmwareEnd) = RTN_GOOD Then
            If ReceiveCameraResponse(sPayload, 10, 10) = RTN_GOOD Then
                If sPayload.ToUpper.Contains("%WE:OK") Then
                    UpdateProgressStatus("OK")
                    ' The 10 ms pauses give the device a short gap after each acknowledged write.
                    Thread.Sleep(10)
                    UpdateProgressStatus(" 0401 > 55")
                    If SendPanasonic(sStartFirmwareFailsafeEnd) = RTN_GOOD Then
                        If ReceiveCameraResponse(sPayload, 10, 10) = RTN_GOOD Then
                            If sPayload.ToUpper.Contains("%WE:OK") Then
                                UpdateProgressStatus("OK")
                                Thread.Sleep(10)
                                Return RTN_GOOD
                            Else
                                UpdateProgressStatus(sPayload)
                            End If
                        Else
                            UpdateProgressStatus("Timeout")
                        End If
                    Else
                        UpdateProgressStatus("Write Error")
                    End If
                Else
                    UpdateProgressStatus(sPayload)
                End If

            Else
                UpdateProgressStatus("Timeout")
            End If
        Else
            UpdateProgressStatus("Write Error")
        End If
        Return RTN_ERROR

    End Function

    ''' <summary>
    ''' Switches the transport to even parity. bForceParity True sends the Sanyo frame and resets
    ''' without checking any reply, and always returns RTN_GOOD. Otherwise the RBPanasonic option
    ''' chooses between a text command and a checked Sanyo frame.
    ''' </summary>
    Public Function StartFlashWriteParity(Optional ByVal bForceParity As Boolean = False) As Integer
        Dim sSetEveParity() As Byte
        Dim sSetEveSanyoParity() As Byte
        Dim sPayload As String = ""

        sSetEveParity = System.Text.Encoding.ASCII.GetBytes("%WE:0408:01:00:AA")
        sSetEveSanyoParity = New Byte() {160, 25, 1, 0, 4, 0, 8, 0, 0, 58, DNE}

        If bForceParity = True Then
            UpdateProgressStatus("Force Transport to Even Parity")
            SendSanyo(sSetEveSanyoParity, 11, True)
            ReceiveCameraResponse(sPayload, 10, 10)
            ResetModule(True)
            ReceiveCameraResponse(sPayload, 10, 10)
            Return RTN_GOOD
        End If

        ' On success, the module is reset and the reply that follows is read, so the next command
        ' starts with an empty receive buffer for this exchange.
        If RBPanasonic.Checked = True Then
            UpdateProgressStatus(" 0408 > 00")
            If SendPanasonic(sSetEveParity) = RTN_GOOD Then
                If ReceiveCameraResponse(sPayload, 10, 10) = RTN_GOOD Then
                    If sPayload.ToUpper.Contains("%WE:OK") Then
                        UpdateProgressStatus("OK")
                        ResetModule(False)
                        ReceiveCameraResponse(sPayload, 10, 10)
                        Return RTN_GOOD
                    Else
                        UpdateProgressStatus(sPayload)
                    End If
                Else
                    UpdateProgressStatus("Timeout")
                End If
            Else
                UpdateProgressStatus("Write Error")
            End If
        Else
            UpdateProgressStatus(".0408 > 00")
            If SendSanyo(sSetEveSanyoParity, 11, True) = RTN_GOOD Then
                If ReceiveCameraResponse(sPayload, 10, 10) = RTN_GOOD Then
                    If sPayload.EndsWith("FA") Then
                        UpdateProgressStatus("OK")
                        ResetModule(False)
                        ReceiveCameraResponse(sPayload, 10, 10)
                        ' After the Sanyo parity change, the link is reopened with False and the
                        ' module reset again. If the reopen fails, the function returns RTN_ERROR
                        ' even though the device acknowledged the change.
                        If OpenCommunications(False) = RTN_GOOD Then
                            ResetModule(False)
                            Return RTN_GOOD
                        End If
                    Else
                        UpdateProgressStatus(sPayload)
                    End If
                Else
                    UpdateProgressStatus("Timeout")
                End If
            Else
                UpdateProgressStatus("Write Error")
            End If
        End If

        Return RTN_ERROR

    End Function

    ''' <summary>
    ''' Sets the same register back to no parity. The forced mode sends and resets without reading
    ''' any reply and always returns RTN_GOOD, while the normal mode needs "%WE:OK" before it
    ''' resets.
    ''' </summary>
    Public Function EndFlashWriteParity(Optional ByVal bForceParity As Boolean = False) As Integer
        Dim sSetNonParity() As Byte
        Dim sPayload As String = ""

        sSetNonParity = System.Text.Encoding.ASCII.GetBytes("%WE:0408:01:04:AE")
        If bForceParity = True Then
            UpdateProgressStatus("Force Transport to None Parity")
            SendPanasonic(sSetNonParity)
            ResetModule(True)
            Return RTN_GOOD
        End If
        ' Set no parity
        UpdateProgressStatus(" 0408 > 04")
        If SendPanasonic(sSetNonParity) = RTN_GOOD Then
            If ReceiveCameraResponse(sPayload, 10, 10) = RTN_GOOD Then
                If sPayload.ToUpper.Contains("%WE:OK") Then
                    UpdateProgressStatus("OK")
                    ' Waits 3 s after the acknowledgement before the module reset.
                    Thread.Sleep(3000)
                    ResetModule(False)
                    ReceiveCameraResponse(sPayload, 10, 10)
                    Return RTN_GOOD
                Else
                    UpdateProgressStatus(sPayload)
                End If
            Else
                UpdateProgressStatus("Timeout")
            End If
        Else
            UpdateProgressStatus("Write Error")
        End If

        Return RTN_ERROR

    End Function
#End Region


#End Region

End Class
