' Partial form logic that drives a device over SerialPortLoad and fills the product picker. It
' writes text records or raw command bytes, then busy-waits on the UI thread with wall-clock
' timeouts, collecting replies into ModSettings.LastSerialResponse or a ByRef string.
' SendFPGADataRecord turns tmrProcess off, clears the port buffers and the shared response fields,
' writes, and can call Receive_FPGADataResponse. SendNextFPGARecord and SendNextAudioRecord take
' the next line from rdrLoadFile, push it without waiting, and turn tmrProcess back on to schedule
' the next step. The rest reads command-line flags, filters the product table into CboProducts,
' and forwards menu clicks.
Imports System.IO
Partial Public Class frmMain
	Inherits System.Windows.Forms.Form


	''' <summary>
	''' Waits for the first byte, then takes every byte already buffered and appends each to
	''' LastSerialResponse as decimal text. Returns True on data, and False on timeout or exception.
	''' When bReStartProcessTimer is True, tmrProcess is re-enabled on every exit.
	''' </summary>
	Private Function Receive_DataResponse(Optional ByVal bReStartProcessTimer As Boolean = True) As Boolean
		' “ACK” – Normal response
		'*
		'* “NAK” – Data error  response

		Dim sInputChar As String = ""
		Dim StartDateTime As DateTime = Now

		Try
			pnlWait.BackColor = Color.Red
			pnlWait.Refresh()

			' A busy loop that never yields, so the form updates only through the explicit Refresh
			' calls.
			While SerialPortLoad.BytesToRead = 0 ' wait for response
				' Any text already in LastSerialResponse counts as an answer, so callers must
				' clear it before sending if they want a real wait.
				If ModSettings.LastSerialResponse.Length > 0 Then
					SS_Status.Items(0).Text = ""
					SS_Status.Refresh()
					If bReStartProcessTimer Then tmrProcess.Enabled = True
					Return True
				End If

				If DateDiff(DateInterval.Second, StartDateTime, Now) > 5 Then
					' The timeout marker replaces the response text, so callers can test for it by
					' comparing strings.
					ModSettings.LastSerialResponse = "0" + TIMEOUT.ToString
					' The status text is set only when the caller keeps the timer off, so it can
					' still be read.
					If Not bReStartProcessTimer Then
						SS_Status.Items(0).Text = "Read Timeout."
						SS_Status.Refresh()
					End If
					If bReStartProcessTimer Then tmrProcess.Enabled = True
					Return False
				End If
			End While
			pnlWait.BackColor = Color.White
			pnlWait.Refresh()

			' Reads only what is buffered right now, and bytes that arrive later wait for the next
			' call.
			While SerialPortLoad.BytesToRead > 0
				sInputChar = SerialPortLoad.ReadByte.ToString
				' ReadByte returns 0–255, so only one-digit values get padded: 7 gives "07" and 65
				' gives "65", but 200 adds "200".
				If sInputChar.Length = 1 Then ModSettings.LastSerialResponse += "0"
				ModSettings.LastSerialResponse += sInputChar
			End While

			SS_Status.Items(0).Text = ""
			SS_Status.Refresh()
			If bReStartProcessTimer Then tmrProcess.Enabled = True
			Return True


		Catch ex As Exception
			SS_Status.Items(0).Text = "Read Failed: " + ex.Message
			SS_Status.Refresh()
			ModSettings.LastSerialResponse = "0" + TIMEOUT.ToString
			If bReStartProcessTimer Then tmrProcess.Enabled = True
			Return False
		End Try

	End Function

	Private Sub CloseDgvProducts()

		Try
			' Commits a pending edit in the current grid row so the bound product table sees it.
			If DGV_Products.IsCurrentRowDirty Then DGV_Products.EndEdit()

		Catch ex As Exception
			SS_Status.Items(0).Text = "Update product table failed: " + ex.Message
			SS_Status.Refresh()
		End Try

	End Sub

	''' <summary>
	''' The match is a case-insensitive prefix, so "/MaxSpeed" and "/maxspeed=1" both match. Only
	''' the speed and test-mode flags are reset on each call; the other two are only ever set to
	''' True here.
	''' </summary>
	Private Sub ParseCommandLineArgs()
		Dim sMaxSpeed As String = "/maxspeed"
		Dim sTestMode As String = "/testmode"
		Dim sSkipDsPicCheck As String = "/skipdspiccheck"
		Dim sCustomDevInq As String = "/customdevinq"
		bFactorySpeedOverride = False
		bFactoryTestMode = False

		For Each sParam As String In My.Application.CommandLineArgs
			If sParam.ToLower.StartsWith(sMaxSpeed) Then
				bFactorySpeedOverride = True
				sParam.Substring(1)
				' The cyan labels show that the speed override is active.
				lblLoadFileName.BackColor = Color.LightCyan
				lblDate.BackColor = Color.LightCyan

			ElseIf sParam.ToLower.StartsWith(sTestMode) Then
				bFactoryTestMode = True

			ElseIf sParam.ToLower.StartsWith(sSkipDsPicCheck) Then
				bFactorySkipDsPicCheck = True

			ElseIf sParam.ToLower.StartsWith(sCustomDevInq) Then
				bCustom_DEV_INQ_Mode = True

			End If
		Next

	End Sub

	Private Sub MenuStrpMain_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles MenuStrpMain.ItemClicked

	End Sub

	''' <summary>
	''' Sends a bare CR and expects a "CMD&gt;" prompt or "E4" in the reply. It then sends "I" and
	''' sets nHD18VideoBoard from the identity text. Any path that falls through without a Return
	''' gives the Boolean default, False.
	''' </summary>
	Private Function VerifyDevice() As Boolean
		Dim StartDateTime As DateTime = Now
		Dim sSendData As String = ""
		Dim bWaitResponse, bAddCR As Boolean

		Try
			' A failed discard only raises a message box, and verification still goes on.
			SerialPortLoad.DiscardInBuffer()
			SerialPortLoad.DiscardOutBuffer()

		Catch ex As Exception
			MsgBox("Serial port unavailable. " + ex.Message, MsgBoxStyle.Exclamation, "LanneVo-VerifyDevice")
		End Try

		SS_Status.Items(0).Text = "Verifiy device"
		SS_Status.Refresh()

		nHD18VideoBoard = 0 ' assume it is a VC2 or VC3. 1 = D 3.3  2 = D 1.8

		' First Inquire version
		sSendData = vbCr
		bWaitResponse = True
		bAddCR = True
		If SendFPGADataRecord(sSendData, bWaitResponse, bAddCR) AndAlso ModSettings.LastSerialResponse.Length > 0 AndAlso (ModSettings.LastSerialResponse.ToUpper.Contains("CMD>") Or ModSettings.LastSerialResponse.ToUpper.Contains("E4")) Then
			' yes we may have dectected it. Verify device with "I"
			SS_Status.Items(0).Text = "Identify flash version"
			SS_Status.Refresh()

			sSendData = "I"
			bAddCR = True
			bWaitResponse = True

			' Both flags are True, so the order they are passed in makes no difference.
			If SendFPGADataRecord(sSendData, bAddCR, bWaitResponse) AndAlso ModSettings.LastSerialResponse.Length > 0 Then
				' "_3P3" is tested before "_1P8" and "CMD>", so a reply that holds more than one
				' of them is classed by the first match.
				If ModSettings.LastSerialResponse.ToUpper.Contains("_3P3") Then
					nHD18VideoBoard = 1
					SS_Status.Items(0).Text = "Version D 3.3 volts"
					SS_Status.Refresh()
					Return True
				ElseIf ModSettings.LastSerialResponse.ToUpper.Contains("_1P8") Then
					nHD18VideoBoard = 2
					SS_Status.Items(0).Text = "Version D 1.8 volts"
					SS_Status.Refresh()
					Return True
				ElseIf ModSettings.LastSerialResponse.ToUpper.Contains("CMD>") Then
					nHD18VideoBoard = 1
					SS_Status.Items(0).Text = "Version C 3.3 volts"
					SS_Status.Refresh()
					Return True
				Else
					Return False ' response may have detected it in a mode. Reset device
				End If
			End If
		End If

	End Function

	''' <summary>
	''' Returns False when the port is closed, when there is nothing to send, or when an exception
	''' occurs. In the exception case it also sets bLoadfailed and stops TmrReceive. tmrProcess is
	''' left off for the caller to restart.
	''' </summary>
	Private Function SendFPGADataRecord(ByVal sSendRecord As String, ByRef bGetResponse As Boolean, ByRef bAddCR As Boolean) As Boolean
		Dim sSendData As String

		tmrProcess.Enabled = False ' disable timer response from device
		' Trim removes whitespace, including CR, so sending vbCr with bAddCR True gives a single
		' CR. "I" gives "I" followed by CR.
		sSendData = sSendRecord.Trim
		If bAddCR Then sSendData += vbCr

		' The length is zero only when the trimmed record is empty and bAddCR is False.
		If sSendData.Length > 0 Then
			Try
				If SerialPortLoad.IsOpen Then
					SerialPortLoad.DiscardInBuffer()
					SerialPortLoad.DiscardOutBuffer()
					' Clearing here means Receive_FPGADataResponse appends to an empty string, so
					' the result holds only this reply.
					ModSettings.LastSerialResponse = ""
					ModSettings.LastErrorResponse = ""
					SerialPortLoad.Write(sSendData)
					If bGetResponse Then
						Return Receive_FPGADataResponse()
					Else
						Return True
					End If
				End If

			Catch ex As Exception
				MsgBox("Send Video data to device failed. Error: " + ex.Message, MsgBoxStyle.Critical, "LanneVo-SendData")
				SS_Status.Items(0).Text = "Load Failed"
				bLoadfailed = True
				TmrReceive.Enabled = False
			End Try

		End If
		Return False

	End Function

	''' <summary>
	''' Waits for a first byte, then keeps reading until 2 seconds pass with no new byte. Printable
	''' ASCII is kept as text; other bytes become "{hex} ", so CR LF reads as "{D} {A} ".
	''' </summary>
	Private Function Receive_FPGADataResponse() As Boolean
		' “ACK” – Normal response
		' *
		' * “NAK” – Data error  response
		Dim nByteRead As Byte = 0
		Dim StartDateTime As DateTime = Now

		Try
			pnlWait.BackColor = Color.Red
			pnlWait.Refresh()

			While SerialPortLoad.BytesToRead = 0 ' wait for response
				' The first-byte window is short and sets "TIMEOUT(CR)". The exception path below
				' sets "TIMEOUT" instead.
				If DateDiff(DateInterval.Second, StartDateTime, Now) > 1 Then
					ModSettings.LastSerialResponse = "TIMEOUT(CR)"
					SS_Status.Items(0).Text = "Read Timeout."
					SS_Status.Refresh()
					Return False
				End If
			End While
			pnlWait.BackColor = Color.White
			pnlWait.Refresh()

			StartDateTime = Now

			' StartDateTime is reset after each byte, so every successful read takes at least the
			' 2-second quiet period after the last byte.
			While DateDiff(DateInterval.Second, StartDateTime, Now) < 2
				While SerialPortLoad.BytesToRead > 0 ' Wait for any overflow

					nByteRead = SerialPortLoad.ReadByte
					If nByteRead >= 32 And nByteRead <= 126 Then
						ModSettings.LastSerialResponse += Convert.ToChar(nByteRead)
					Else ' Display hex value for non ASCII character
						ModSettings.LastSerialResponse += "{" + Hex(nByteRead) + "} "
					End If
					StartDateTime = Now
				End While
			End While
			SS_Status.Items(0).Text = ""
			SS_Status.Refresh()
			Return True

		Catch ex As Exception
			SS_Status.Items(0).Text = "Read Failed: " + ex.Message
			SS_Status.Refresh()
			ModSettings.LastSerialResponse = "TIMEOUT"
			Return False
		End Try
	End Function

	''' <summary>
	''' If unread device output is waiting, it is drained into LastSerialResponse and the function
	''' exits without sending, returning the default False. Otherwise it sends the next line, which
	''' must start with "S", and sets the "GETNEXTRECORD(CR)" marker for the timer logic.
	''' </summary>
	Private Function SendNextFPGARecord() As Boolean
		'I=Systemstatus online.<cr><lf>
		'S3 Load Format 
		'S3 Load Format requires sending 7747(Max 63 characters of 4444444A4444A444A44444A(26 Checksum)CRLF)

		SS_Status.Items(0).Text = ""
		' The retry count starts again for each record.
		nSendRetryCount = 0


		Try
			If SerialPortLoad.BytesToRead > 0 Then
				ModSettings.LastSerialResponse = ""
				Receive_FPGADataResponse()
				tmrProcess.Enabled = True
				Exit Function
			End If

			' At end of file or on a blank line, indexing sDataRecord throws, and the Catch treats
			' this as a failed load.
			sDataRecord = rdrLoadFile.ReadLine

			If sDataRecord(0) = "S" Then
				' Sent without waiting for a reply, and the send result is not checked before the
				' marker is set.
				SendFPGADataRecord(sDataRecord, False, True)

			Else
				bLoadfailed = True
				tmrProcess.Enabled = False
				MsgBox("Load File corrupted. Load terminated", MsgBoxStyle.Exclamation, "LanneVo-Send Record")
				SS_Status.Items(0).Text = "Load Failed"
				Return False

			End If
			ModSettings.LastSerialResponse = "GETNEXTRECORD(CR)"
			tmrProcess.Enabled = True
			Return True


		Catch ex As Exception
			bLoadfailed = True
			tmrProcess.Enabled = False
			MsgBox("File Read error (" + ex.Message + ") Load terminated", MsgBoxStyle.Exclamation, "LanneVo-Send Record")
			SS_Status.Items(0).Text = "Load Failed"
			Return False
		End Try
	End Function
	''' <summary>
	''' Same flow as SendNextFPGARecord, except that each record must start with ':'.
	''' </summary>
	Private Function SendNextAudioRecord() As Boolean
		'I=Systemstatus online.<cr><lf>
		'S3 Load Format 
		'S3 Load Format requires sending 7747(Max 63 characters of 4444444A4444A444A44444A(26 Checksum)CRLF)

		SS_Status.Items(0).Text = ""
		nSendRetryCount = 0


		Try
			If SerialPortLoad.BytesToRead > 0 Then
				ModSettings.LastSerialResponse = ""
				Receive_FPGADataResponse()
				tmrProcess.Enabled = True
				Exit Function
			End If

			sDataRecord = rdrLoadFile.ReadLine

			If sDataRecord(0) = ":" Then
				SendFPGADataRecord(sDataRecord, False, True)

			Else
				bLoadfailed = True
				tmrProcess.Enabled = False
				MsgBox("Load File corrupted. Load terminated", MsgBoxStyle.Exclamation, "LanneVo-Send Record")
				SS_Status.Items(0).Text = "Load Failed"
				Return False

			End If
			ModSettings.LastSerialResponse = "GETNEXTRECORD(CR)"
			tmrProcess.Enabled = True
			Return True


		Catch ex As Exception
			bLoadfailed = True
			tmrProcess.Enabled = False
			MsgBox("File Read error (" + ex.Message + ") Load terminated", MsgBoxStyle.Exclamation, "LanneVo-Send Record")
			SS_Status.Items(0).Text = "Load Failed"
			Return False
		End Try
	End Function


	''' <summary>
	''' Writes Data one byte at a time and builds a log line that is shown only when bLogDataAll is
	''' set. Returns RTN_ERROR if the port is closed or a write throws.
	''' </summary>
	Private Function SendToCameraModule(ByVal Data() As Byte, ByVal Size As Integer, ByVal bPanasonicMode As Boolean, Optional bWaitResp As Boolean = True) As Integer

		Dim nIndex As Integer = 0
		Dim sMsg As String = "Send: "

		Try
			If SerialPortLoad.IsOpen Then
				SerialPortLoad.DiscardOutBuffer()
				' Sleeping 25 ms between discards also clears bytes that are still arriving, so
				' stale input does not mix with the reply.
				While SerialPortLoad.BytesToRead > 0
					SerialPortLoad.DiscardInBuffer()
					System.Threading.Thread.Sleep(25)
				End While
				For nIndex = 0 To Size - 1 Step 1 'Write each byte to the port
					SerialPortLoad.Write(Data, nIndex, 1)
					' Bytes are logged as two-digit hex unless Panasonic mode is on and the byte
					' is printable. For example, 0x05 logs "05 " and 0x41 in Panasonic mode logs
					' "A ".
					If Data(nIndex) < 33 Or Data(nIndex) > 126 Or Not bPanasonicMode Then
						If Data(nIndex) < 16 Then sMsg += "0"
						sMsg += Hex(Data(nIndex)) + " "
					Else
						sMsg += Convert.ToChar(Data(nIndex)) + " "
					End If

				Next

			Else
				Return RTN_ERROR
			End If

			If bLogDataAll Then UpdateProgressStatus(sMsg)
			Application.DoEvents()

			Return RTN_GOOD

		Catch ex As Exception
			Application.DoEvents()
			Return RTN_ERROR
		End Try
	End Function

	''' <summary>
	''' Data is cleared, but Size is only incremented, so callers should pass 0. RTN_TIMEOUT means
	''' no first byte arrived within maxWaitSeconds. After that, the whole record must arrive within
	''' maxWaitSeconds of the first byte, or the partial Data is returned with RTN_GOOD.
	''' </summary>
	Private Function ReceiveCameraResponse(ByRef Data As String, ByRef Size As Integer, Optional ByVal maxWaitSeconds As Integer = 10) As Integer
		Dim nStartTime As Date = Now
		Dim nByteRead As Integer = 0
		Dim sMsg As String = "Receive: "
		Dim bEndOfRec As Boolean = False
		Data = ""
		nStartTime = Now

		Try
			If Not SerialPortLoad.IsOpen Then
				Return RTN_ERROR
			End If

			While SerialPortLoad.BytesToRead = 0
				If DateDiff(DateInterval.Second, nStartTime, Now) > maxWaitSeconds Then
					Application.DoEvents()
					Return RTN_TIMEOUT
				End If

			End While
			If bLogDataAll Then UpdateProgressStatus("Waited: " + DateDiff(DateInterval.Second, nStartTime, Now).ToString)
			nStartTime = Now

			While bEndOfRec = False
				If SerialPortLoad.BytesToRead > 0 Then
					nByteRead = SerialPortLoad.ReadByte
					' The end-of-record byte depends on the RBPanasonic radio button, not on a
					' parameter: 3 in Panasonic mode, otherwise 250, 251 or 252.
					If RBPanasonic.Checked Then
						If nByteRead = 3 Then bEndOfRec = True
					Else
						If nByteRead = 250 Or nByteRead = 251 Or nByteRead = 252 Then bEndOfRec = True
					End If

					' In Panasonic mode, bytes 0x02 'O' 'K' 0x03 give Data "02OK03". Otherwise
					' every byte is hex, so 0x90 0x50 0xFA gives "9050FA".
					If nByteRead < 33 Or nByteRead > 126 Or Not RBPanasonic.Checked Then
						If nByteRead < 16 Then Data += "0"
						Data += Hex(nByteRead)
						' Takes the two hex digits just appended to Data.
						sMsg += Data.Substring(Data.Length - 2) + " "
					Else
						If RBPanasonic.Checked Then Data += Convert.ToChar(nByteRead)

						sMsg += Convert.ToChar(nByteRead) + " "

					End If
					Size = Size + 1

				Else
					While SerialPortLoad.BytesToRead = 0
						If DateDiff(DateInterval.Second, nStartTime, Now) > maxWaitSeconds Then
							bEndOfRec = True
							Exit While
						End If
					End While
				End If
			End While
			If bLogDataAll Then UpdateProgressStatus(sMsg)
			Application.DoEvents()

			Return RTN_GOOD

		Catch ex As Exception
			Application.DoEvents()
			Return RTN_ERROR
		End Try
	End Function

	Private Sub ResetProductsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetProductsToolStripMenuItem.Click
		ResetProductsNow(False)

	End Sub

	''' <summary>
	''' One handler serves all five filter radio buttons. Part-number mode shows CboPartNumbers,
	''' empties and disables CboProducts, and returns early.
	''' </summary>
	Private Sub rbtnControl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnCamera.Click, rbtnControl.Click, rbtnAudio.Click, rBbtnPartNo.Click, rBbtnDiscontinued.Click

		If rBbtnPartNo.Checked Then
			CboPartNumbers.Visible = True
			CboProducts.Items.Clear()
			CboProducts.Enabled = False
			lblLoadFileName.Text = ""
			lblDate.Text = ""
			lblPath.Text = ""
			nProductLoadSelectIndex = -1
			CboProducts.SelectedIndex = -1
			BtnStart.Enabled = False
			BtnNewLoadFile.Enabled = False
			BtnSetLoadMode.Visible = False
			Return
		Else
			CboProducts.Enabled = True
			CboPartNumbers.Visible = False
		End If
		ModSettings.GroupDescriptionForPartNo = ""
		Try
			Dim nCounter As Integer = 0

			CboProducts.Items.Clear()

			' Always True at this point, because the part-number case has already returned.
			If Not rBbtnPartNo.Checked Then
				For Each row In ModSettings.dsDataProductTable.Rows
					' 0 descriptionPath 1 filepath 2 numversion 3 date 4 filter - code file 5 4 char filter - part number 6 alphanumeric
					' 7 ControlType ='N' primary software control processor; ='Y' camera processor
					' ’2’ = audio; 'D' = discontinued
					If row.Item(7).ToString = "" Then
						CboProducts.Items.Insert(nCounter, row.Item(0).ToString)
						nCounter += 1
					ElseIf rbtnCamera.Checked And row.Item(7).ToString = "Y" Then
						CboProducts.Items.Insert(nCounter, row.Item(0).ToString)
						nCounter += 1
					ElseIf rbtnControl.Checked And row.Item(7).ToString = "N" Then
						CboProducts.Items.Insert(nCounter, row.Item(0).ToString)
						nCounter += 1
					ElseIf rbtnAudio.Checked And row.Item(7).ToString = "2" Then
						CboProducts.Items.Insert(nCounter, row.Item(0).ToString)
						nCounter += 1
					ElseIf rBbtnDiscontinued.Checked And row.Item(7).ToString = "D" Then
						CboProducts.Items.Insert(nCounter, row.Item(0).ToString)
						nCounter += 1
					End If
				Next
			End If
			' Clears the selection so that Start and New Load File stay disabled until a product
			' is picked again.
			lblLoadFileName.Text = ""
			lblDate.Text = ""
			lblPath.Text = ""
			nProductLoadSelectIndex = -1
			CboProducts.SelectedIndex = -1
			BtnStart.Enabled = False
			BtnNewLoadFile.Enabled = False
			BtnSetLoadMode.Visible = False
		Catch ex As Exception
			' A failure here ends the whole application through End.
			MsgBox("Product Filter load failed. (" + ex.Message + ") Application Terminated", MsgBoxStyle.Critical, "LanneVo-rbtnControl_MouseDown")
			End
		End Try

	End Sub

	Private Sub MigrateProductsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MigrateProductsToolStripMenuItem.Click

		MigrateProducts("", False)

	End Sub

End Class
