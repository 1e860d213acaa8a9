' Starts or cancels a firmware load for the product row picked in the DGV_Products grid, and acts
' on the chip type in cell 4 of that row. The FPGA_V3, FPGA_V4, GP_MH322, TMS320C5535 and ADSP
' parts are handed to their own load routines, and the form is re-enabled when those routines
' return. Every other part opens the serial port and a text reader on the load file. FPGA and
' CC8531 parts then run a command-and-reply handshake that polls SerialPortLoad directly. Finally
' tmrProcess is enabled, and it sends the remaining records using the shared flags,
' LastSerialResponse and rdrLoadFile set up here.
Option Strict Off
Option Explicit On
Partial Public Class frmMain
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' BtnStart has two roles: while its caption reads "Cancel" a click asks to stop the running
	''' load, and otherwise a click starts one.
	''' </summary>
	Private Sub BtnStart_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnStart.Click  'Start Upgrade
        ' Filled only on the CC8531 path, where it holds the "spib" command built from the version
        ' text in the file name.
        Dim sAudLoadCommand As String = ""
        Dim OldErrorTime As Date
		
		' OldErrorTime is reset to Now before each wait loop below, so each loop measures its
		' timeout from the moment its command was sent.
		OldErrorTime = Now
		' The form and the Start button are disabled and repainted before any long work starts,
		' because the handshakes below poll the port on the UI thread and no repaint would happen
		' during them.
		DisableForLoad(True)
		BtnStart.Enabled = False
		BtnStart.Refresh()
		
		' A value of -1 means no product row is selected, so nothing can be loaded.
		If nProductLoadSelectIndex = - 1 Then
			MsgBox("Requested product not found", MsgBoxStyle.Information, "LanneVo-BtnStart_Click")
			DisableForLoad(False)
			Exit Sub
		End If
		
		' A cancel click is honoured only when a row is selected and no port-selection error is
		' flagged. If the caption reads "Cancel" but bCommPortSelectError is set, control falls to
		' the Else branch and a new load is started instead.
		If BtnStart.Text = "Cancel" And nProductLoadSelectIndex > - 1 And Not bCommPortSelectError Then
            ' Both of these chips warn before a cancel, unless the factory skip flag is set. The
            ' PIC24 part gets an extra power warning first. Answering No leaves the load running,
            ' with the button enabled again so that it can still be cancelled.
            If (((DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).Value = "DSPIC33FJ256GP710") = True) Or ((DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).Value = "PIC24HJ256GP206A") = True)) And Not bFactorySkipDsPicCheck Then
                If (DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).Value = "PIC24HJ256GP206A") = True Then
                    If MsgBox("WARNING: A reload is possible only if the camera power is not interrupted." & vbCrLf & " Power interruption will disable the system and requiring loading at the factory. Continue ?",  _
                      MsgBoxStyle.YesNo + MsgBoxStyle.Critical, "LanneVo-Cancel") <> MsgBoxResult.Yes Then
                        BtnStart.Enabled = True
                        Exit Sub
                    End If
                End If
                If MsgBox("WARNING: Interrupting this product load will disable the system and requiring loading at the factory. Continue ?",  _
                  MsgBoxStyle.YesNo + MsgBoxStyle.Critical, "LanneVo-Cancel") <> MsgBoxResult.Yes Then
                    BtnStart.Enabled = True
                    Exit Sub
                End If
            End If
			
			' Only the shared cancel flag is set here. The form stays disabled from the start of
			' this handler, so the load that is already running decides how to stop.
			bUserCancel = True
			Exit Sub
		Else
			' Restores the plain window title, which another cancel path may have changed.
			Text = MyExeName 'reset window title to not cancelling
		End If
		' Clears the status text, the failure reason and the verified flag, so that nothing from a
		' previous load is shown or checked.
		SS_Status.Items(0).Text = ""
		SS_Status.Items(1).Text = ""
		sLoadFailureReason = ""
		bLoadVerified = False
		SS_Status.Refresh()
		PBLoadProgress.Value = 0
        nLoadedFileSize = 0
        ' lblDate is tinted light cyan while the factory speed override is active, which makes
        ' that mode visible during the load.
        If Not bFactorySpeedOverride Then
            lblDate.BackColor = Color.White
        Else
            lblDate.BackColor = Color.LightCyan
        End If
		' Clears the XOFF and ACK flags, so flow-control state left by an earlier load cannot hold
		' back the first record of this one.
		bXOFF_Active = False
		bACK_Received = False
		' FPGA_V3 and FPGA_V4 build their path from grid cells 1 and 2 and hand the whole load to
		' FPGA_V3_BlockLoad or FPGA_V4_AckLoad. A missing file just re-enables the form with no message.
		If DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).FormattedValue.ToString.ToUpper = "FPGA_V3" Or DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).FormattedValue.ToString.ToUpper = "FPGA_V4" Then
			lblLoadFileName.Text = DGV_Products.Rows(nProductLoadSelectIndex).Cells(1).Value
			sLoadFilePath = DGV_Products.Rows(nProductLoadSelectIndex).Cells(2).Value + "\" + lblLoadFileName.Text
			If System.IO.File.Exists(sLoadFilePath) Then
				BtnStart.Text = "Cancel"
				ToolTips.SetToolTip(BtnStart, "Cancel firmware load")
				BtnStart.Enabled = True
				nLoadFileLength = FileLen(sLoadFilePath)
				lblPath.Text = DGV_Products.Rows(nProductLoadSelectIndex).Cells(2).Value
				lblDate.Text = FileDateTime(sLoadFilePath)
				' Both loaders run synchronously, so DisableForLoad(False) below runs only after
				' the load has finished.
				If DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).FormattedValue.ToString.ToUpper = "FPGA_V3" Then
					FPGA_V3_BlockLoad(sLoadFilePath)
				Else
					FPGA_V4_AckLoad(sLoadFilePath)
				End If
			End If
			DisableForLoad(False)
			Exit Sub
		End If
		' GP_MH322 loads are handed entirely to StartGP_MH322Load. The upgrade flags are set first
		' and the port is closed after it returns.
		If (DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).Value = "GP_MH322") = True Then
			bFirmwareUpgradeActive = True
			bFirmwareTransferComplete = False
			StartGP_MH322Load()
			' Any error from closing the port is ignored, so the form is always re-enabled after
			' this load.
			Try 
				If SerialPortLoad.IsOpen Then
					SerialPortLoad.Close()
				End If
			Catch ex As Exception
			End Try
			DisableForLoad(False)
			Exit Sub
		End If
		
		' CheckLoadFile runs before the path is rebuilt from the grid below, so it checks whatever
		' sLoadFilePath holds at this point.
		If Not CheckLoadFile(sLoadFilePath) Then
			MsgBox(CboProducts.Text + " Failed. Load file(" + sLoadFilePath + ") not found or invalid", MsgBoxStyle.Exclamation, "LanneVo-Start")
			DisableForLoad(False)
			Exit Sub
		End If
        If (Not bFactorySkipDsPicCheck) And (((DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).Value = "DSPIC33FJ256GP710") = True) Or ((DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).Value = "PIC24HJ256GP206A") = True)) Then 'check firmware versions
            ' Cell 6 is the product's low-memory flag. A missing cell is reported as a corrupt
            ' ProductInfo file.
            If DGV_Products.Rows(nProductLoadSelectIndex).Cells(6) Is Nothing Then
                MsgBox(CboProducts.Text + " Failed. ProductInfo file corrupted" + CboProducts.Text, MsgBoxStyle.Exclamation, "LanneVo-Start")
                DisableForLoad(False)
                Exit Sub
            Else
                ' When the flag is "Y", any load path whose lower-case form contains "_v01", "_v1"
                ' or "_v00" is rejected. "_v1" also matches names such as "app_v12.hex", because
                ' only a substring test is used.
                If DGV_Products.Rows(nProductLoadSelectIndex).Cells(6) IsNot Nothing AndAlso _
                (DGV_Products.Rows(nProductLoadSelectIndex).Cells(6).Value = "Y") = True Then
                    If sLoadFilePath.ToLower.Contains("_v01") Or sLoadFilePath.ToLower.Contains("_v1") Or sLoadFilePath.ToLower.Contains("_v00") Then
                        MsgBox(CboProducts.Text + " Failed. Load file(" + sLoadFilePath + ") not valid low memory load file", MsgBoxStyle.Exclamation, "LanneVo-Start")
                        DisableForLoad(False)
                        Exit Sub
                    End If
                End If
            End If
		End If
		' The full path is the folder in cell 2, a backslash, and the file name in cell 1. For
		' example, "C:\fw" and "main.hex" give "C:\fw\main.hex".
		lblLoadFileName.Text = DGV_Products.Rows(nProductLoadSelectIndex).Cells(1).Value
		sLoadFilePath = DGV_Products.Rows(nProductLoadSelectIndex).Cells(2).Value + "\" + lblLoadFileName.Text
		' Not has lower precedence than "=", so this reads as Not (Exists = True), which is true
		' when the file is missing.
		If Not System.IO.File.Exists(sLoadFilePath) = True Then
			MsgBox(CboProducts.Text + " Failed. File does not exist", MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
			DisableForLoad(False)
			Exit Sub
		End If
		' FileLen returns the size in bytes. That size is used below as the maximum of the
		' progress bar.
		nLoadFileLength = FileLen(sLoadFilePath)
		lblPath.Text = (DGV_Products.Rows(nProductLoadSelectIndex).Cells(2).Value)
		lblDate.Text = FileDateTime(sLoadFilePath)
        ' The TI and ADSP parts open the port named in cell 3 with OpenSerialForSerialCommands and
        ' are loaded entirely by StartTI_Load. They never reach the generic serial setup below.
        If ((DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).Value = "TMS320C5535") = True) Or ((DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).Value = "ADSP-21479") = True) Or ((DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).Value = "ADSP-21489") = True) Then
            If Not OpenSerialForSerialCommands(DGV_Products.Rows(nProductLoadSelectIndex).Cells(3).Value) = True Then
                DisableForLoad(False)
                Exit Sub
            End If
            bFirmwareUpgradeActive = True
            bFirmwareTransferComplete = False
            StartTI_Load(sLoadFilePath)
            Try
                If SerialPortLoad.IsOpen Then
                    SerialPortLoad.Close()
                End If
            Catch ex As Exception
            End Try
            DisableForLoad(False)
            Exit Sub
        End If

        ' Every remaining part uses OpenSerialCommunications. If the port cannot be opened, the
        ' form is re-enabled and the load stops.
        If Not OpenSerialCommunications() = True Then
            DisableForLoad(False)
            Exit Sub
        End If
		Try
			' The load file is read as text, one record per line. From here on, each error exit
			' closes rdrLoadFile before returning.
			rdrLoadFile = System.IO.File.OpenText(sLoadFilePath)
		Catch eFileOpen As Exception
			MsgBox(CboProducts.Text + " Failed. " + eFileOpen.Message, MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
			If Not (rdrLoadFile Is Nothing) Then rdrLoadFile.Close()
			DisableForLoad(False)
			Exit Sub
		End Try
		PBLoadProgress.Value = 0
		' The progress bar counts bytes of the load file, from 0 up to nLoadFileLength.
		PBLoadProgress.Maximum = nLoadFileLength
		PnlStatus.BackColor = Color.White 'reset status light
		PnlStatus.Refresh()
		bLoadfailed = False
		bUserCancel = False
		' The timer stays off while this handler talks to the device, so the record-sending logic
		' starts only after the handshake succeeds, at the bottom of this handler.
		tmrProcess.Enabled = False
		sDataRecord = ""
		Text = MyExeName 'reset window title
		' Start time of the load, kept in dLoadElapsTime.
		dLoadElapsTime = Now
		BtnStart.Text = "Cancel"
		ToolTips.SetToolTip(BtnStart, "Cancel firmware load")
		bUserCancel = False
		BtnStart.Enabled = True
		Try
			' Discarding both buffers stops stale bytes from a previous session from being read as
			' a reply to the first command below.
			SerialPortLoad.DiscardInBuffer()
			SerialPortLoad.DiscardOutBuffer()
		Catch e1 As Exception
			MsgBox("Serial port unavailable. " + e1.Message, MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
			rdrLoadFile.Close()
			DisableForLoad(False)
			Exit Sub
		End Try
		' Both response strings are cleared, so each check below sees only text received after
		' this point.
		LastSerialResponse = ""
		LastErrorResponse = ""
		bFirmwareUpgradeActive = True
		bFirmwareTransferComplete = False
		' The branch covers FPGA, FPGA_V2, FPGA_V, FPGA_V1 and CC8531, plus any other chip name
		' that contains "FPGA" or "CC8531". Chip names with neither go to the final Else and send
		' their first record at once.
		If DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).FormattedValue.ToString.ToUpper.Contains("FPGA") Or DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).FormattedValue.ToString.ToUpper.Contains("CC8531") Then
			Dim bVideoIDChecked As Boolean
			Dim bVideoIDErrorChecked As Boolean
			Dim sTemp As String
			If DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).FormattedValue.ToString.ToUpper = "FPGA" Or DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).FormattedValue.ToString.ToUpper = "FPGA_V2" Then
				' Type 1 is used while verifying the device. FPGA_V2 switches to type 2 after the
				' board check below.
				nVideoDownLoadType = 1 'set to block load
				' VerifyDevice must succeed before the board type and ID record are checked.
				If Not VerifyDevice() Then
					MsgBox(CboProducts.Text + " verification Failed. ", MsgBoxStyle.Exclamation, "LanneVo-Start")
					rdrLoadFile.Close()
					DisableForLoad(False)
					Exit Sub
				End If
				' Board type 1 requires the ID record to contain the first marker, and type 2
				' requires the second. Any other value is reported as a device timeout.
				Select Case nHD18VideoBoard
					Case 1
						If Not sVideoIDRecord.ToUpper.Contains("5F335033") Then
							MsgBox(CboProducts.Text + " verification Failed. Hardware requires '*_3P3*.flash' version ", MsgBoxStyle.Exclamation, "LanneVo-Start")
							rdrLoadFile.Close()
							DisableForLoad(False)
							Exit Sub
						End If
					Case 2
						If Not sVideoIDRecord.ToUpper.Contains("5F315038") Then
							MsgBox(CboProducts.Text + " verification Failed. Hardware requires '*_1P8*.flash' version ", MsgBoxStyle.Exclamation, "LanneVo-Start")
							rdrLoadFile.Close()
							DisableForLoad(False)
							Exit Sub
						End If
					Case Else
						MsgBox(CboProducts.Text + " verification Failed. Device timeout ", MsgBoxStyle.Exclamation, "LanneVo-Start")
						rdrLoadFile.Close()
						DisableForLoad(False)
						Exit Sub
				End Select
				If DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).FormattedValue.ToString.ToUpper = "FPGA_V2" Then
					nVideoDownLoadType = 2
				End If
				sTemp = "L"
				bVideoIDChecked = True
				bVideoIDErrorChecked = True
				' "L" is sent with both ID checks on. When the send reports success, an empty
				' reply counts as a timeout and a non-empty reply must contain "UPDATE RECORD".
				If SendFPGADataRecord(sTemp, bVideoIDChecked, bVideoIDErrorChecked) Then
					If LastSerialResponse.Length > 0 Then
						If Not LastSerialResponse.ToUpper.Contains("UPDATE RECORD") Then
							MsgBox(CboProducts.Text + " Device start Firmware load failed. ", MsgBoxStyle.Exclamation, "LanneVo-Start")
							rdrLoadFile.Close()
							DisableForLoad(False)
							Exit Sub
						End If
					Else
						MsgBox(CboProducts.Text + " Device start Firmware load failed. Timeout ", MsgBoxStyle.Exclamation, "LanneVo-Start")
						rdrLoadFile.Close()
						DisableForLoad(False)
						Exit Sub
					End If
				End If
				PnlStatus.BackColor = Color.White 'reset status light
				PnlStatus.Refresh()
				pnlWait.BackColor = Color.White
				pnlWait.Refresh()
			ElseIf DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).FormattedValue.ToString.ToUpper = "FPGA_V" Then
				sVideoIDRecord = "" 'clear responses
				SS_Status.Items(0).Text = "Verify Video Passthrough communication"
				SS_Status.Refresh()
				tmrProcess.Enabled = False
				LastSerialResponse = ""
				PnlStatus.BackColor = Color.Green
				PnlStatus.Refresh()
				sTemp = "V" 'tunnel logic command
				bVideoIDChecked = False
				bVideoIDErrorChecked = False
				SendFPGADataRecord(sTemp, bVideoIDChecked, bVideoIDErrorChecked)
				OldErrorTime = Now
				Try
					' This is a busy-wait on the UI thread that polls BytesToRead. It ends when
					' more than one byte is waiting or when 10 seconds have passed. A timeout is
					' not an error here; the length checks after the read catch it.
					Do Until DateDiff(DateInterval.Second, OldErrorTime, Now) >= 10 'wait 10 seconds for a response
						If SerialPortLoad.BytesToRead > 1 Then 'wait for response
							Exit Do
						End If
					Loop
				Catch eSerialOpen As Exception
					MsgBox("Serial port unavailable. " + eSerialOpen.Message, MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
					rdrLoadFile.Close()
					DisableForLoad(False)
					Exit Sub
				End Try
				
				' The checks below read LastSerialResponse, which was cleared before the command
				' was sent. If the reply is empty, the length tests fail.
				Receive_FPGADataResponse() 'address message from the same routine
				PnlStatus.BackColor = Color.White
				PnlStatus.Refresh()
				
				
				' The identify reply must be at least 2 characters long and must name one of the
				' accepted board types: HD_MV, SDI_MV or AV_BRIDGE.
				If LastSerialResponse.Length < 2 Then
					MsgBox(CboProducts.Text + " Device communication failed. ", MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
					rdrLoadFile.Close()
					SS_Status.Items(0).Text = "Device communication failed"
					DisableForLoad(False)
					Exit Sub
				End If
				
				If LastSerialResponse.Length > 0 Then
                    If Not LastSerialResponse.ToUpper.Contains("HD_MV") And Not LastSerialResponse.ToUpper.Contains("SDI_MV") And Not LastSerialResponse.ToUpper.Contains("AV_BRIDGE") Then
                        MsgBox(CboProducts.Text + " Device communication failed. ", MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
                        rdrLoadFile.Close()
                        DisableForLoad(False)
                        Exit Sub
                    End If
                    SS_Status.Items(0).Text = LastSerialResponse.ToString
                    SS_Status.Refresh()
				Else
					MsgBox(CboProducts.Text + " Device communication failed. Timeout ", MsgBoxStyle.Exclamation, "LanneVo-Start")
					rdrLoadFile.Close()
					DisableForLoad(False)
					Exit Sub
				End If
				SS_Status.Items(0).Text = "Prepare Video for Flash upgrade"
				SS_Status.Refresh()
				tmrProcess.Enabled = False
				LastSerialResponse = ""
				PnlStatus.BackColor = Color.Green
				PnlStatus.Refresh()
				sTemp = "l" 'tunnel logic command
				bVideoIDChecked = False
				bVideoIDErrorChecked = False
				SendFPGADataRecord(sTemp, bVideoIDChecked, bVideoIDErrorChecked)
				OldErrorTime = Now
				Try
					' Preparing the flash can take longer, so this wait allows up to 60 seconds.
					Do Until DateDiff(DateInterval.Second, OldErrorTime, Now) >= 60 'wait 60 seconds for a response
						If SerialPortLoad.BytesToRead > 1 Then 'wait for response
							Exit Do
						End If
					Loop
				Catch eSerialOpen As Exception
					MsgBox("Serial port unavailable. " + eSerialOpen.Message, MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
					rdrLoadFile.Close()
					DisableForLoad(False)
					Exit Sub
				End Try
				
				Receive_FPGADataResponse() 'address message from the same routine
				PnlStatus.BackColor = Color.White
				PnlStatus.Refresh()
				' The prepare reply must be longer than 2 characters and contain "E0". A shorter
				' reply is reported as a timeout.
				If LastSerialResponse.Length > 2 Then
					If Not LastSerialResponse.ToUpper.Contains("E0") Then
						MsgBox(CboProducts.Text + " Video download preperation failed. " + LastSerialResponse.ToString + " ", MsgBoxStyle.Exclamation, "LanneVo-Start")
						rdrLoadFile.Close()
						DisableForLoad(False)
						Exit Sub
					Else
						SS_Status.Items(0).Text = "Video download preperation complete"
					End If
				Else
					MsgBox(CboProducts.Text + " Video download preperation failed. Timeout ", MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
					rdrLoadFile.Close()
					DisableForLoad(False)
					Exit Sub
				End If
				
				SS_Status.Items(0).Text = "Select Video Flash device"
				SS_Status.Refresh()
				Try 'looking for Video device 1 or 2
					' The first line of the load file is read here. If it starts with "W", it is
					' sent as the device-select command. An empty file makes ReadLine return
					' Nothing, StartsWith then throws, and the Catch below reports "Read Record
					' failed".
					sDataRecord = rdrLoadFile.ReadLine
					If sDataRecord.StartsWith("W") Then
						tmrProcess.Enabled = False
						LastSerialResponse = ""
						PnlStatus.BackColor = Color.Green
						PnlStatus.Refresh()
						sTemp = sDataRecord
						bVideoIDChecked = False
						bVideoIDErrorChecked = False
						
						SendFPGADataRecord(sTemp, bVideoIDChecked, bVideoIDErrorChecked)
						OldErrorTime = Now
						' This wait has no Try of its own. A port error during it is caught by the
						' enclosing Catch and reported as a record read failure.
						Do Until DateDiff(DateInterval.Second, OldErrorTime, Now) >= 60 'wait 60 seconds for a response
							If SerialPortLoad.BytesToRead > 0 Then 'wait for response
								Exit Do
							End If
						Loop
						
						Receive_FPGADataResponse() 'address message from the same routine
						sDataRecord = ""
						PnlStatus.BackColor = Color.White
						PnlStatus.Refresh()
						' The device-select reply follows the same rule as the prepare reply: more
						' than 2 characters, and it must contain "E0".
						If LastSerialResponse.Length > 2 Then
							If Not LastSerialResponse.ToUpper.Contains("E0") Then
                                MsgBox(CboProducts.Text + " Video download Device selection failed. " + LastSerialResponse.ToString + " ", MsgBoxStyle.Exclamation, "LanneVo-Start")
                                rdrLoadFile.Close()
								DisableForLoad(False)
								Exit Sub
							Else
								SS_Status.Items(0).Text = "Video download Device selection complete"
								SS_Status.Refresh()
								sDataRecord = ""
							End If
						Else
							MsgBox(CboProducts.Text + " Video download Device selection. Timeout ", MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
							rdrLoadFile.Close()
							DisableForLoad(False)
							Exit Sub
						End If
					End If
				Catch exDev As Exception
					MsgBox(CboProducts.Text + " Read Record failed :" + exDev.Message, MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
					rdrLoadFile.Close()
					DisableForLoad(False)
					Exit Sub
				End Try
				
				SS_Status.Items(0).Text = "Start Video download"
				SS_Status.Refresh()
				tmrProcess.Enabled = False
				LastSerialResponse = ""
				PnlStatus.BackColor = Color.Green
				PnlStatus.Refresh()
				sTemp = "L" 'tunnel logic command
				bVideoIDChecked = False
				bVideoIDErrorChecked = False
				SendFPGADataRecord(sTemp, bVideoIDChecked, bVideoIDErrorChecked)
				OldErrorTime = Now
				Try
					' The start command waits at most 5 seconds for at least one byte. Its reply
					' is read but not checked, and the load continues either way.
					Do Until DateDiff(DateInterval.Second, OldErrorTime, Now) >= 5 'wait for a response
						If SerialPortLoad.BytesToRead > 0 Then 'wait for response
							Exit Do
						End If
					Loop
				Catch eSerialOpen As Exception
					MsgBox("Serial port unavailable. " + eSerialOpen.Message, MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
					rdrLoadFile.Close()
					DisableForLoad(False)
					Exit Sub
				End Try
				Receive_FPGADataResponse() 'address message from the same routine
				sDataRecord = ""
				' Type 2 is set for the download phase that the timer drives from here.
				nVideoDownLoadType = 2
				PnlStatus.BackColor = Color.White
				PnlStatus.Refresh()
			ElseIf DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).FormattedValue.ToString.ToUpper = "FPGA_V1" Then
				sVideoIDRecord = "" 'clear responses
				SS_Status.Items(0).Text = "Active Video Passthrough communication"
				SS_Status.Refresh()
				tmrProcess.Enabled = False
				LastSerialResponse = ""
				PnlStatus.BackColor = Color.Green
				PnlStatus.Refresh()
				' FPGA_V1 first turns the tunnel on with "tunnel on", then uses the same V, l and
				' L steps as FPGA_V, but with no "W" device selection.
				sTemp = "tunnel on" 'tunnel logic command
				bVideoIDChecked = False
				bVideoIDErrorChecked = True
				SendFPGADataRecord(sTemp, bVideoIDChecked, bVideoIDErrorChecked)
				OldErrorTime = Now
				' This loop has no exit test, so it always waits the full 10 seconds before the
				' baud rate is changed.
				Do Until DateDiff(DateInterval.Second, OldErrorTime, Now) >= 10 'wait 10 seconds for a response
				Loop
				' The string is converted to an integer because Option Strict is Off. All later V1
				' commands go out at 57600 baud.
				SerialPortLoad.BaudRate = "57600"
				sVideoIDRecord = "" 'clear responses
				SS_Status.Items(0).Text = "Verify Video Passthrough communication"
				SS_Status.Refresh()
				tmrProcess.Enabled = False
				LastSerialResponse = ""
				PnlStatus.BackColor = Color.Green
				PnlStatus.Refresh()
				sTemp = "V" 'tunnel logic command
				bVideoIDChecked = False
				bVideoIDErrorChecked = False
				SendFPGADataRecord(sTemp, bVideoIDChecked, bVideoIDErrorChecked)
				OldErrorTime = Now
				Try
					Do Until DateDiff(DateInterval.Second, OldErrorTime, Now) >= 10 'wait 10 seconds for a response
						If SerialPortLoad.BytesToRead > 1 Then 'wait for response
							Exit Do
						End If
					Loop
				Catch eSerialOpen As Exception
					MsgBox("Serial port unavailable. " + eSerialOpen.Message, MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
					rdrLoadFile.Close()
					DisableForLoad(False)
					Exit Sub
				End Try
				
				Receive_FPGADataResponse() 'address message from the same routine
				PnlStatus.BackColor = Color.White
				PnlStatus.Refresh()
				' The V1 identify reply must be at least 4 characters long and contain "UXHD".
				If LastSerialResponse.Length < 4 Then
					MsgBox(CboProducts.Text + " Device communication failed. ", MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
					rdrLoadFile.Close()
					SS_Status.Items(0).Text = "Device communication failed"
					DisableForLoad(False)
					Exit Sub
				End If
				
				If LastSerialResponse.Length > 0 Then
					If Not LastSerialResponse.ToUpper.Contains("UXHD") Then
						MsgBox(CboProducts.Text + " Device communication failed. ", MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
						rdrLoadFile.Close()
						DisableForLoad(False)
						Exit Sub
					End If
					SS_Status.Items(0).Text = LastSerialResponse.ToString
					SS_Status.Refresh()
				Else
					MsgBox(CboProducts.Text + " Device communication failed. Timeout ", MsgBoxStyle.Exclamation, "LanneVo-Start")
					rdrLoadFile.Close()
					DisableForLoad(False)
					Exit Sub
				End If
				
				SS_Status.Items(0).Text = "Prepare Video for Flash upgrade"
				SS_Status.Refresh()
				tmrProcess.Enabled = False
				LastSerialResponse = ""
				PnlStatus.BackColor = Color.Green
				PnlStatus.Refresh()
				sTemp = "l" 'tunnel load command
				bVideoIDChecked = False
				bVideoIDErrorChecked = False
				SendFPGADataRecord(sTemp, bVideoIDChecked, bVideoIDErrorChecked)
				OldErrorTime = Now
				Try
					Do Until DateDiff(DateInterval.Second, OldErrorTime, Now) >= 60 'wait 60 seconds for a response
						If SerialPortLoad.BytesToRead > 1 Then 'wait for response
							Exit Do
						End If
					Loop
				Catch eSerialOpen As Exception
					MsgBox("Serial port unavailable. " + eSerialOpen.Message, MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
					rdrLoadFile.Close()
					DisableForLoad(False)
					Exit Sub
				End Try
				Receive_FPGADataResponse() 'address message from the same routine
				PnlStatus.BackColor = Color.White
				PnlStatus.Refresh()
				' The V1 prepare reply only needs more than 1 character, but it must still contain
				' "E0".
				If LastSerialResponse.Length > 1 Then
					If Not LastSerialResponse.ToUpper.Contains("E0") Then
						MsgBox(CboProducts.Text + " Video download preperation failed. " + LastSerialResponse.ToString + " ", MsgBoxStyle.Exclamation, "LanneVo-Start")
						rdrLoadFile.Close()
						DisableForLoad(False)
						Exit Sub
					Else
						SS_Status.Items(0).Text = "Video download preperation complete"
					End If
				Else
					MsgBox(CboProducts.Text + " Video download preperation failed. Timeout ", MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
					rdrLoadFile.Close()
					DisableForLoad(False)
					Exit Sub
				End If
				
				SS_Status.Items(0).Text = "Start Video download"
				SS_Status.Refresh()
				tmrProcess.Enabled = False
				LastSerialResponse = ""
				PnlStatus.BackColor = Color.Green
				PnlStatus.Refresh()
				sTemp = "L" 'tunnel logic command
				bVideoIDChecked = False
				bVideoIDErrorChecked = False
				SendFPGADataRecord(sTemp, bVideoIDChecked, bVideoIDErrorChecked)
				OldErrorTime = Now
				Try
					Do Until DateDiff(DateInterval.Second, OldErrorTime, Now) >= 5 'wait for a response
						If SerialPortLoad.BytesToRead > 0 Then 'wait for response
							Exit Do
						End If
					Loop
				Catch eSerialOpen As Exception
					MsgBox("Serial port unavailable. " + eSerialOpen.Message, MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
					rdrLoadFile.Close()
					DisableForLoad(False)
					Exit Sub
				End Try
				Receive_FPGADataResponse() 'address message from the same routine
				sDataRecord = ""
				nVideoDownLoadType = 2
				PnlStatus.BackColor = Color.White
				PnlStatus.Refresh()
            ElseIf DGV_Products.Rows(nProductLoadSelectIndex).Cells(4).FormattedValue.ToString.ToUpper = "CC8531" Then 'start audio bootload
                sVideoIDRecord = "" 'clear responses
                SS_Status.Items(0).Text = "Activate Audio passthrough bootload"
                SS_Status.Refresh()
                tmrProcess.Enabled = False
                LastSerialResponse = ""
                PnlStatus.BackColor = Color.Green
                PnlStatus.Refresh()


                ' The file path needs both a "." and a "V" (either case) after position 0 before
                ' the version text can be cut out.
                If sLoadFilePath.LastIndexOf(".") > 0 And sLoadFilePath.ToUpper.LastIndexOf("V") > 0 Then

                    ' The version text runs from the last V or v up to, but not including, the
                    ' last dot. For example, "C:\fw\Audio_V1.2.3.bin" gives "spib V1.2.3".
                    sAudLoadCommand = "spib " & sLoadFilePath.Substring(sLoadFilePath.ToUpper.LastIndexOf("V"), (sLoadFilePath.LastIndexOf(".") - sLoadFilePath.ToUpper.LastIndexOf("V")))
                    ' The prefix "spib " is 5 characters, so a version shorter than 4 characters
                    ' is rejected. For example, "V12" gives "spib V12", which is 8 characters and
                    ' fails this check.
                    If sAudLoadCommand.Length < 9 Then
                        MsgBox("Invalid version number " & sLoadFilePath.Substring(sLoadFilePath.ToUpper.LastIndexOf("V"), (sLoadFilePath.LastIndexOf(".") - sLoadFilePath.ToUpper.LastIndexOf("V"))), MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
                        rdrLoadFile.Close()
                        DisableForLoad(False)
                        Exit Sub
                    End If

                Else
                    MsgBox("Invalid Filename/version format ", MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
                    rdrLoadFile.Close()
                    DisableForLoad(False)
                    Exit Sub
                End If
                sTemp = sAudLoadCommand
                bVideoIDChecked = False
                bVideoIDErrorChecked = True
                SendFPGADataRecord(sTemp, bVideoIDChecked, bVideoIDErrorChecked)
                OldErrorTime = Now
                Try
                    Do Until DateDiff(DateInterval.Second, OldErrorTime, Now) >= 30 'wait 30 seconds for a response
                        If SerialPortLoad.BytesToRead > 0 Then 'wait for response
                            Exit Do
                        End If
                    Loop
                Catch eSerialOpen As Exception
                    ' Here a port error during the wait is reported as a rejected audio load
                    ' request.
                    MsgBox("Audio load request rejected. " + eSerialOpen.Message, MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
                    rdrLoadFile.Close()
                    DisableForLoad(False)
                    Exit Sub
                End Try

                Receive_FPGADataResponse() 'address message from the same routine
                If LastSerialResponse.Length > 1 Then
                    ' Any reply longer than 1 character must contain "READY". An empty or
                    ' 1-character reply is reported as a timeout.
                    If Not LastSerialResponse.ToUpper.Contains("READY") Then
                        MsgBox(CboProducts.Text + " Audio load request preperation failed. " + LastSerialResponse.ToString + " ", MsgBoxStyle.Exclamation, "LanneVo-Start")
                        rdrLoadFile.Close()
                        DisableForLoad(False)
                        Exit Sub
                    Else
                        SS_Status.Items(0).Text = "Audio load request accepted. Start load"
                    End If
                Else
                    MsgBox(CboProducts.Text + " Audio load request failed. Timeout ", MsgBoxStyle.Exclamation, "LanneVo-BtnStart")
                    rdrLoadFile.Close()
                    DisableForLoad(False)
                    Exit Sub
                End If

                sDataRecord = ""
                PnlStatus.BackColor = Color.White
                PnlStatus.Refresh()
                ' After the audio bootloader accepts the request, the records are sent at 19200
                ' baud.
                SerialPortLoad.BaudRate = "19200"
                LastSerialResponse = ""
                ' The first record is sent directly with bFirstRecord False, and then the timer
                ' takes over. The handler returns here, so the shared timer-enable line at the end
                ' is skipped.
                bFirstRecord = False
                Call SendNextRecord()
                tmrProcess.Enabled = True
                Exit Sub

			Else
				' Other chip names that contain "FPGA" send nothing here. LastSerialResponse is
				' set to a fixed text instead of a device reply before the timer is enabled.
				bFirstRecord = False
				SS_Status.Items(0).Text = ""
				SS_Status.Refresh()
				LastSerialResponse = "GetNextRecord(CR)"
			End If
		Else
			' Parts without an FPGA or CC8531 handshake send their first record immediately, with
			' bFirstRecord set True.
			bFirstRecord = True
			Call SendNextRecord()
		End If
		' Enabling the timer hands the rest of the load to the timer-driven record sending, which
		' uses the reader, flags and responses prepared above.
		tmrProcess.Enabled = True
	End Sub
End Class
