Option Strict Off
Option Explicit On
''' <summary>
''' Helpers that prepare firmware data for the camera module link: run-length compression with
''' escaping of reserved bytes, and checksums worked out from S2 load files. Results come back as
''' RTN_GOOD or RTN_ERROR. The checksum routines also write status text to frmMain, so they must run
''' on the UI thread.
''' </summary>
Module modGP_MH322API
	
	'module constants
	Public Const CAM_START_ADDR As Integer = 262144
	''' <summary>
	''' CAM_START_ADDR to CAM_END_ADDR spans 720,892 addresses. If each is counted once at up to
	''' 255, the total is at most 183,827,460, which fits in an Integer checksum.
	''' </summary>
	Public Const CAM_END_ADDR As Integer = 983035
	Public Const RTN_GOOD As Integer = 0
	Public Const RTN_ERROR As Integer = -1
	Public Const RTN_TIMEOUT As Integer = -2
	Public Const RTN_RECEIVE_ERROR As Integer = -3
	Public Const RTN_PARAM_ERROR As Integer = -4
	
	Public bCommPortSelectError As Boolean = False
	Public PW_ActivePortState As Integer = 0
	Public nEraseFlashAddress As Integer = 0
	Public ReceiveBuffer As String = ""
	Public LastSendTime As Date = Now
	
	'passed in active port state codes
	Public Const PW_IDLE As Integer = 0
	Public Const PW_WRITE_EEPROM As Integer = 1
	Public Const PW_READ_EEPROM As Integer = 2
	Public Const PW_ERASE_FLASH As Integer = 3
	Public Const PW_WRITE_FLASH As Integer = 4
	Public Const PW_READ_CHECKSUM As Integer = 5
	Public Const PW_WRITE_ROM As Integer = 6
	Public Const PW_READ_ROM As Integer = 7
	Public Const PW_MODULE_RESET As Integer = 8
	'passed in active send state codes
	Public Const AS_IDLE As Integer = 0
	Public Const AS_OPEN_PORT_NONE As Integer = 1
	Public Const AS_SET_FLASH_MODE_ON As Integer = 2
	Public Const AS_RESET_CAMERA_MODULE As Integer = 3
	Public Const AS_CLOSE_PORT_NONE As Integer = 4
	Public Const AS_WAIT_RESET_CAMERA_MODULE As Integer = 5
	Public Const AS_OPEN_PORT_EVEN As Integer = 6
	Public Const AS_ERASE_FLASH As Integer = 7
	Public Const AS_WRITE_SOFT_FILE As Integer = 8
	Public Const AS_GET_FLASH_CHECKSUM As Integer = 9
	Public Const AS_CALCULATE_CHECKSUM As Integer = 10
	
	
	''' <summary>
	''' Run-length encodes sSource(0 to nSize-1) into sDest. A run of four or more equal bytes
	''' becomes '$', the byte and the run length, while shorter runs are copied byte by byte. Every
	''' value and length byte goes through CheckSpecialChars, so reserved bytes never appear raw.
	''' Example: 00 00 00 00 00 41 gives '$' 00 05 41. In the worst case each input byte becomes two
	''' output bytes, so sDest needs at least 2 * nSize entries, and nothing here checks its bound.
	''' </summary>
	Function CompressData(ByRef sSource() As Byte,  ByRef sDest() As Byte,  ByVal nSize As Integer) As Integer
		
		' nCounter starts at 1, is bumped once more before the loop, and then follows every byte
		' written, so the returned value is always two more than the bytes placed in sDest.
		' plIndexOther is the exact write position.
		Dim nCurrentCount As Integer = 1
		Dim nExtend As Integer
		Dim nCounter As Integer = 1
		Dim nCurrentByte As Byte
		Dim nNextByte As Byte
		Dim nTempLength As Integer
		Dim nLoopCounter As Integer
		Dim nTempCounter As Integer
		Dim plIndexOther As Integer
		'
		'*************************************************
		'*  initialize variables                             *
		'*************************************************
		'
		plIndexOther = 0
		
		' sSource(0) is read before nSize is used, so sSource must hold at least one byte. With
		' nSize = 1 the loop is skipped and the tail emits that byte alone.
		nCurrentByte = sSource(nTempCounter)
		nTempCounter = nTempCounter + 1
		nCounter = nCounter + 1
		' nCurrentByte is the value of the open run and nCurrentCount is its length. A run is
		' written only when a different byte arrives, or after the loop ends.
		For nTempCounter = 1 To (nSize - 1)
			nNextByte = sSource(nTempCounter)
			'
			'*************************************************
			'*  compress current data                           *
			'*************************************************
			'
			If (nCurrentByte = nNextByte) Then
				'
				'*************************************************
				'*  current data same as next, increment counter    *
				'*************************************************
				'
				nCurrentCount = nCurrentCount + 1
			Else
				'
				'*************************************************
				'*  current data NOT the same as next               *
				'*************************************************
				'
				'*************************************************
				'*  check to see if counter is 4 or more            *
				'*************************************************
				'
				If (nCurrentCount >= 4) Then
					'
					'*************************************************
					'*  place counter indicator in DEST file            *
					'*************************************************
					'
					sDest(plIndexOther) = Asc("$")
					plIndexOther = plIndexOther + 1
					nCounter = nCounter + 1
					'
					'*************************************************
					'*  check current byte for special characters       *
					'*************************************************
					'
					nTempLength = CheckSpecialChars(nCurrentByte, sDest, plIndexOther)
					'
					'*************************************************
					'*  adjust plIndex                                  *
					'*************************************************
					'
					plIndexOther = plIndexOther + nTempLength
					nCounter = nCounter + nTempLength
					' A length up to 255 fits in one count byte. It is escaped like data, so a run
					' of 35 gives '$', value, '#', 'S'.
					If (nCurrentCount <= 255) Then
						nTempLength = CheckSpecialChars(CByte(nCurrentCount), sDest, plIndexOther)
						'
						'*************************************************
						'*  adjust plIndex                                  *
						'*************************************************
						'
						plIndexOther = plIndexOther + nTempLength
						nCounter = nCounter + nTempLength
					Else
						' Longer runs are split into 255-byte pieces. The first piece reuses the
						' '$' and value already written and takes &HFF as its count. &HFF is
						' written directly because 255 is not a reserved byte.
						nExtend = nCurrentCount
						'
						'*************************************************
						'*  place extend indicator in DEST file             *
						'*************************************************
						'
						sDest(plIndexOther) = &HFF
						'
						'*************************************************
						'*  adjust plIndex                                  *
						'*************************************************
						'
						plIndexOther = plIndexOther + 1
						nCounter = nCounter + 1
						'
						'*************************************************
						'*  decrement nExtend value                         *
						'*************************************************
						'
						'
						'*************************************************
						'*  loop through nExtenderValue > 255               *
						'*************************************************
						'
						nExtend = nExtend - 255
						' Each further full piece repeats '$', value, &HFF. The loop leaves
						' nExtend between 1 and 255, so a remainder always exists. Example: a run
						' of 600 gives '$' v FF, '$' v FF, then 90 left gives '$' v &H5A.
						Do While (nExtend > 255)
							'
							'*************************************************
							'*  place counter indicator in DEST file            *
							'*************************************************
							'
							sDest(plIndexOther) = Asc("$")
							'
							'*************************************************
							'*  adjust plIndex                                  *
							'*************************************************
							'
							plIndexOther = plIndexOther + 1
							nCounter = nCounter + 1
							'
							'*************************************************
							'*  check current byte for special characters       *
							'*************************************************
							'
							nTempLength = CheckSpecialChars(nCurrentByte, sDest, plIndexOther)
							'
							'*************************************************
							'*  adjust plIndex                                  *
							'*************************************************
							'
							plIndexOther = plIndexOther + nTempLength
							nCounter = nCounter + nTempLength
							'
							'*************************************************
							'*  place extend indicator in DEST file             *
							'*************************************************
							'
							sDest(plIndexOther) = &HFF
							'
							'*************************************************
							'*  adjust plIndex                                  *
							'*************************************************
							'
							plIndexOther = plIndexOther + 1
							nCounter = nCounter + 1
							'
							'*************************************************
							'*  decrement nExtend value                         *
							'*************************************************
							'
							nExtend = nExtend - 255
						Loop 
						' A remainder under 4 is copied literally, as short runs are, so a run of
						' 256 encodes as '$' v FF plus one plain byte.
						If (nExtend >= 4) Then
							'
							'*************************************************
							'*  place counter indicator in DEST file            *
							'*************************************************
							'
							sDest(plIndexOther) = Asc("$")
							'
							'*************************************************
							'*  adjust plIndex                                  *
							'*************************************************
							'
							plIndexOther = plIndexOther + 1
							nCounter = nCounter + 1
							'
							'*************************************************
							'*  check current byte for special characters       *
							'*************************************************
							'
							nTempLength = CheckSpecialChars(nCurrentByte, sDest, plIndexOther)
							'
							'*************************************************
							'*  adjust plIndex                                  *
							'*************************************************
							'
							plIndexOther = plIndexOther + nTempLength
							nCounter = nCounter + nTempLength
							'
							'*************************************************
							'*  check current byte for special characters       *
							'*************************************************
							'
							nTempLength = CheckSpecialChars(CByte(nExtend), sDest, plIndexOther)
							'
							'*************************************************
							'*  adjust plIndex                                  *
							'*************************************************
							'
							plIndexOther = plIndexOther + nTempLength
							nCounter = nCounter + nTempLength
						Else
							'
							'*************************************************
							'*  loop through plIndex                            *
							'*************************************************
							'
							For nLoopCounter = 0 To (nExtend - 1)
								'
								'*************************************************
								'*  check current byte for special characters       *
								'*************************************************
								'
								nTempLength = CheckSpecialChars(nCurrentByte, sDest, plIndexOther)
								'
								'*************************************************
								'*  adjust plIndex                                  *
								'*************************************************
								'
								plIndexOther = plIndexOther + nTempLength
								nCounter = nCounter + nTempLength
								'
							Next nLoopCounter
						End If
					End If
				Else
					'
					'*************************************************
					'*  nCurrentCounter is less than 4                  *
					'*************************************************
					'
					For nLoopCounter = 0 To (nCurrentCount - 1)
						'
						'*************************************************
						'*  check current byte for special characters       *
						'*************************************************
						'
						nTempLength = CheckSpecialChars(nCurrentByte, sDest, plIndexOther)
						'
						'*************************************************
						'*  adjust plIndex                                  *
						'*************************************************
						'
						plIndexOther = plIndexOther + nTempLength
						nCounter = nCounter + nTempLength
						'
					Next nLoopCounter
				End If
				'
				'*************************************************
				'*  set current byte to next byte                   *
				'*  initialize current counter to 1                 *
				'*************************************************
				'
				nCurrentByte = nNextByte
				' Starting the next run at 1 counts nNextByte itself.
				nCurrentCount = 1
			End If
		Next nTempCounter
		'
		'*************************************************
		'*  EOF reached                                     *
		'*************************************************
		'
		If (nCurrentCount >= 4) Then
			'
			'*************************************************
			'*  place counter indicator in DEST file            *
			'*************************************************
			'
			sDest(plIndexOther) = Asc("$")
			plIndexOther = plIndexOther + 1
			nCounter = nCounter + 1
			'
			'*************************************************
			'*  check current byte for special characters       *
			'*************************************************
			'
			nTempLength = CheckSpecialChars(nCurrentByte, sDest, plIndexOther)
			plIndexOther = plIndexOther + nTempLength
			nCounter = nCounter + nTempLength
			'
			'*************************************************
			'*  check new plIndex                               *
			'*************************************************
			'
			If (nCurrentCount <= 255) Then
				nTempLength = CheckSpecialChars(CByte(nCurrentCount), sDest, plIndexOther)
				plIndexOther = plIndexOther + nTempLength
				nCounter = nCounter + nTempLength
			Else
				' This is the same 255-piece split as inside the loop. It is applied here to the
				' final run because no differing byte follows to flush it.
				nExtend = nCurrentCount
				'
				'*************************************************
				'*  place extender indicator in DEST file           *
				'*************************************************
				'
				sDest(plIndexOther) = &HFF
				nCounter = nCounter + 1
				plIndexOther = plIndexOther + 1
				'
				'*************************************************
				'*  loop through nExtendValue when nExtendValue     *
				'*************************************************
				'
				nExtend = nExtend - 255
				Do While (nExtend > 255)
					'
					'*************************************************
					'*  place counter indicator in DEST file            *
					'*************************************************
					'
					sDest(plIndexOther) = Asc("$")
					nCounter = nCounter + 1
					plIndexOther = plIndexOther + 1
					'
					'*************************************************
					'*  check current byte for special characters       *
					'*************************************************
					'
					nTempLength = CheckSpecialChars(nCurrentByte, sDest, plIndexOther)
					plIndexOther = plIndexOther + nTempLength
					nCounter = nCounter + nTempLength
					'
					'*************************************************
					'*  place extend indicator in DEST file             *
					'*************************************************
					'
					sDest(plIndexOther) = &HFF
					plIndexOther = plIndexOther + 1
					nCounter = nCounter + 1
					'
					'*************************************************
					'*  decrement nExtend                             *
					'*************************************************
					'
					nExtend = nExtend - 255
				Loop 
				If (nExtend >= 4) Then
					'
					'*************************************************
					'*  place counter indicator in DEST file            *
					'*************************************************
					'
					sDest(plIndexOther) = Asc("$")
					plIndexOther = plIndexOther + 1
					nCounter = nCounter + 1
					'
					'*************************************************
					'*  check current byte for special characters       *
					'*************************************************
					'
					nTempLength = CheckSpecialChars(nCurrentByte, sDest, plIndexOther)
					plIndexOther = plIndexOther + nTempLength
					nCounter = nCounter + nTempLength
					'
					'*************************************************
					'*  check current byte for special characters       *
					'*************************************************
					'
					nTempLength = CheckSpecialChars(CByte(nExtend), sDest, plIndexOther)
					plIndexOther = plIndexOther + nTempLength
					nCounter = nCounter + nTempLength
				Else
					'
					'*************************************************
					'*  loop through plIndex                            *
					'*************************************************
					'
					For nLoopCounter = 0 To (nExtend - 1)
						'
						'*************************************************
						'*  check current byte for special characters       *
						'*************************************************
						'
						nTempLength = CheckSpecialChars(nCurrentByte, sDest, plIndexOther)
						plIndexOther = plIndexOther + nTempLength
						nCounter = nCounter + nTempLength
						'
					Next nLoopCounter
				End If
			End If
		Else
			'
			'*************************************************
			'*  loop through plIndex                            *
			'*************************************************
			'
			For nLoopCounter = 0 To (nCurrentCount - 1)
				'
				'*************************************************
				'*  check current byte for special characters       *
				'*************************************************
				'
				nTempLength = CheckSpecialChars(nCurrentByte, sDest, plIndexOther)
				plIndexOther = plIndexOther + nTempLength
				nCounter = nCounter + nTempLength
				'
			Next nLoopCounter
		End If
		'
		'*************************************************
		'*  set CompressData function to nCounter           *
		'*************************************************
		CompressData = nCounter
		'
	End Function
	
	
	''' <summary>
	''' Writes sData at sDest(nIndex) and returns how many bytes it used. Bytes 2, 3, 6, 17, 19, 21,
	''' 35, 36 and ':' become '#' followed by one character. All other values are copied as is and
	''' return 1. Since '#' (35) and '$' (36) are themselves escaped, a raw '#' or '$' in
	''' CompressData output is always an escape or run marker. The caller must leave room at nIndex
	''' + 1.
	''' </summary>
	Function CheckSpecialChars(ByVal sData As Byte,  ByRef sDest() As Byte,  ByVal nIndex As Integer) As Integer
		
		'
		'*************************************************
		'*  initialize variables                           *
		'*  check data byte for special characters         *
		'*************************************************
		'
		CheckSpecialChars = 1
		Select Case sData
			Case 2
				'
				'*************************************************
				'*  check data byte for special characters         *
				'*************************************************
				'
				sDest(nIndex) = Asc("#")
				sDest((nIndex + 1)) = Asc("2")
				CheckSpecialChars = 2
			Case 3
				'
				'*************************************************
				'*  check data byte for special characters         *
				'*************************************************
				'
				sDest(nIndex) = Asc("#")
				sDest((nIndex + 1)) = Asc("3")
				CheckSpecialChars = 2
			Case 6
				'
				'*************************************************
				'*  check data byte for special characters         *
				'*************************************************
				'
				sDest(nIndex) = Asc("#")
				sDest((nIndex + 1)) = Asc("6")
				CheckSpecialChars = 2
			Case 17
				'
				'*************************************************
				'*  check data byte for special characters         *
				'*************************************************
				'
				sDest(nIndex) = Asc("#")
				sDest((nIndex + 1)) = Asc("A")
				CheckSpecialChars = 2
			Case 19
				'
				'*************************************************
				'*  check data byte for special characters         *
				'*************************************************
				'
				sDest(nIndex) = Asc("#")
				sDest((nIndex + 1)) = Asc("C")
				CheckSpecialChars = 2
			Case 21
				'
				'*************************************************
				'*  check data byte for special characters         *
				'*************************************************
				'
				sDest(nIndex) = Asc("#")
				sDest((nIndex + 1)) = Asc("E")
				CheckSpecialChars = 2
			Case 35
				'
				'*************************************************
				'*  check data byte for special characters         *
				'*************************************************
				'
				sDest(nIndex) = Asc("#")
				sDest((nIndex + 1)) = Asc("S")
				CheckSpecialChars = 2
			Case 36
				'
				'*************************************************
				'*  check data byte for special characters         *
				'*************************************************
				'
				sDest(nIndex) = Asc("#")
				sDest((nIndex + 1)) = Asc("T")
				CheckSpecialChars = 2
			Case Asc(":")
				'
				'*************************************************
				'*  check data byte for special characters         *
				'*************************************************
				'
				sDest(nIndex) = Asc("#")
				sDest((nIndex + 1)) = Asc("j")
				CheckSpecialChars = 2
			' A new reserved value needs its own Case that returns 2, so that the caller's index
			' stays in step.
			Case Else
				'
				'*************************************************
				'*  check all other data bytes - place back into *
				'*  DEST array                                   *
				'*************************************************
				'
				sDest(nIndex) = sData
				CheckSpecialChars = 1
		End Select
		
	End Function
	
	
	
	
	'function receives full file path to load file
	'address range to be calculated
	'checksum is returned
	'in addition is a success or fail return value
	Function CalculateBlockChecksumAA(ByVal FullFilePath As String, ByVal StartAddress As UInteger, ByVal EndAddress As UInteger, ByRef CalculatedChecksum As UInteger) As Integer
		
		'receive buffer data string
		Dim ReceiveData As String
		' Sums the bytes of every S2 record, counting each address with no data as 255 from
		' StartAddress on, and pads up to EndAddress at each S8 record. Unlike
		' CalculateBlockChecksum, it keeps reading after S8 and does not stop at EndAddress.
		Dim ByteCount As Integer
		Dim CurrentAddress As UInteger
		Dim DataCount As UInteger
		Dim TempBytes As String
		Dim ByteCounter As UInteger
		Dim AddressDifference As UInteger
		Dim PreviousAddressEndPosition As UInteger
		Dim TempChecksum As UInteger
		
		ReceiveData = ""
		
		' There is no Using block, so each early Return closes the reader itself first.
		With New IO.StreamReader(FullFilePath)
			Do Until .EndOfStream
				ReceiveData = CStr(.ReadLine)
				If ReceiveData.Length <> 0 Then
					
					' ToUpper lets lowercase record types through. Types other than S2 and S8 are
					' ignored.
					If ReceiveData.ToUpper.StartsWith("S2") Then
						'get byte count
						TempBytes = ReceiveData.Substring(2, 2)
						' The pattern matches when any character is not hex, so a match means a
						' damaged field.
						If TempBytes Like "*[!0-9A-Fa-f]*" Then
							frmMain.SS_Status.Items(0).Text = "Load file currupted-Bad count, load aborted"
							.Close()
							Return RTN_ERROR
						End If
						' The S2 count covers three address bytes and one checksum byte besides
						' the data, so 4 is taken off. A count of &H14 (20) leaves 16 data bytes.
						' The record's own checksum byte is never read.
						ByteCount = Convert.ToInt32(TempBytes, 16) - 4
						
						'get address
						TempBytes = ReceiveData.Substring(4, 6)
						If TempBytes Like "*[!0-9A-Fa-f]*" Then
							frmMain.SS_Status.Items(0).Text = "Load file currupted-Bad address, load aborted"
							.Close()
							Return RTN_ERROR
						End If
						' On the first S2 record only, the addresses from StartAddress up to this
						' one count as 255 each. With StartAddress &H40000 and a first record at
						' &H40010, this adds 16 * 255 = 4,080.
						CurrentAddress = Convert.ToInt32(TempBytes, 16)
						
						'if first pass, get difference between the two addresses - multiply by 255 and place on receive checksum
						If DataCount = 0 Then
							
							'start address up to current address, multiplied by 255 in order to set up for following bytes
							TempChecksum = (CurrentAddress - StartAddress) * 255
							
						Else
							'not first time through: add 255 for every address skipped since the previous record
							AddressDifference = CurrentAddress - PreviousAddressEndPosition
							' Records are taken in ascending address order. If the previous record
							' ended at &H4000F, a next one at &H40010 adds nothing, while one at
							' &H40020 adds 16 * 255 for the skipped addresses.
							If AddressDifference = 1 Then
								'so nothing just continue
							Else
								TempChecksum = TempChecksum + (AddressDifference - 1) * 255
							End If
							
							
						End If
						
						'loop through data bytes - adding each data byte
						For ByteCounter = 0 To ByteCount - 1
							TempBytes = ReceiveData.Substring(10 + (ByteCounter * 2), 2)
							If TempBytes Like "*[!0-9A-Fa-f]*" Then
								frmMain.SS_Status.Items(0).Text = "Load file currupted-Bad count, load aborted"
								.Close()
								Return RTN_ERROR
							End If
							TempChecksum = TempChecksum + Convert.ToInt32(TempBytes, 16)
							
							' DataCount counts bytes here but is only tested for zero, to tell the
							' first record from the rest.
							DataCount = DataCount + 1
							' This is the last address the record covers. It is set inside the
							' loop, so a record with no data bytes leaves it unchanged.
							PreviousAddressEndPosition = CurrentAddress + ByteCount - 1
						Next ByteCounter
						
					ElseIf ReceiveData.ToUpper.StartsWith("S8") Then
						'this is end of block of data
						'take distance from end address to last previous address
						'add and assume all 255
						TempChecksum = TempChecksum + (EndAddress - PreviousAddressEndPosition) * 255
					End If
				End If
			Loop 
			
			.Close()
		End With
		
		CalculatedChecksum = TempChecksum
		
		Return RTN_GOOD
	End Function
	
	
	''' <summary>
	''' Same checksum on Integer values: addresses without data count as 255, up to and including
	''' EndAddress. Reading stops at the first S8 record, and with no S8 nothing is added after the
	''' last data. After the first S2 record, records starting at or past EndAddress are skipped.
	''' Lines over 256 characters return RTN_ERROR with no status text.
	''' </summary>
	Function CalculateBlockChecksum(ByVal FullFilePath As String, ByVal StartAddress As Integer, ByVal EndAddress As Integer, ByRef CalculatedChecksum As Integer) As Integer
		
		'receive buffer data string
		Dim ReceiveData As String
		Dim ByteCount As Integer
		Dim CurrentAddress As Integer
		Dim DataCount As Integer
		Dim TempByteCount As Integer
		'byte(s) are stored here
		Dim TempStore As Integer
		Dim TempBytes As String
		Dim ByteCounter As Integer
		Dim AddressDifference As Integer
		Dim PreviousAddressEndPosition As Integer
		Dim TempChecksum As Integer
		
		
		ReceiveData = ""
		
		With New IO.StreamReader(FullFilePath)
			Do Until .EndOfStream
				ReceiveData = CStr(.ReadLine)
				If ReceiveData.Length <> 0 Then
					If ReceiveData.Length > 256 Then
						.Close()
						Return RTN_ERROR
					End If
					
					If ReceiveData.ToUpper.StartsWith("S2") Then
						'get byte count
						TempBytes = ReceiveData.Substring(2, 2)
						If TempBytes Like "*[!0-9A-Fa-f]*" Then
							frmMain.SS_Status.Items(0).Text = "Load file currupted-Bad byte count, checksum aborted"
							.Close()
							Return RTN_ERROR
						End If
						ByteCount = Convert.ToInt32(TempBytes, 16)
						ByteCount = ByteCount - 4
						
						'get address
						TempBytes = ReceiveData.Substring(4, 6)
						If TempBytes Like "*[!0-9A-Fa-f]*" Then
							frmMain.SS_Status.Items(0).Text = "Load file currupted-Bad address, checksum aborted"
							.Close()
							Return RTN_ERROR
						End If
						CurrentAddress = Convert.ToInt32(TempBytes, 16)
						
						'if first pass, get difference between the two addresses - multiply by 255 and place on receive checksum
						If DataCount = 0 Then
							
							'start address up to current address, multiplied by 255 in order to set up for following bytes
							TempChecksum = (CurrentAddress - StartAddress) * 255
							
						Else
							'if we've reached the end, skip this record
							If CurrentAddress >= EndAddress Then
								' Continue Do leaves DataCount and PreviousAddressEndPosition
								' untouched, so the S8 pad still starts from the last record
								' inside the range.
								Continue Do
							End If
							
							'not first time through: add 255 for every address skipped since the previous record
							AddressDifference = CurrentAddress - PreviousAddressEndPosition
							If AddressDifference <> 1 Then
								TempChecksum = TempChecksum + ((AddressDifference - 1) * 255)
							End If
							
							
							' A record that reaches past EndAddress counts only its bytes up to and
							' including EndAddress.
							If CurrentAddress + ByteCount > EndAddress Then
								ByteCount = EndAddress - CurrentAddress + 1
							End If
							
							
						End If
						
						'loop through data bytes - adding each data byte
						For ByteCounter = 0 To ByteCount - 1
							' 10 is the position where data starts after "S2", two count digits
							' and six address digits.
							TempBytes = ReceiveData.Substring(10 + (ByteCounter * 2), 2)
							If TempBytes Like "*[!0-9A-Fa-f]*" Then
								frmMain.SS_Status.Items(0).Text = "Load file currupted-Bad byte, chceksum aborted"
								.Close()
								Return RTN_ERROR
							End If
							TempStore = Convert.ToInt32(TempBytes, 16)
							TempChecksum = TempChecksum + TempStore
						Next ByteCounter
						' Counted once per record here. Only whether it is zero matters.
						DataCount = DataCount + 1
						PreviousAddressEndPosition = CurrentAddress + ByteCount - 1
						' DoEvents lets the form repaint between records of a large file. Any
						' event handler it runs executes while the file is still open.
						Application.DoEvents()
					ElseIf ReceiveData.ToUpper.StartsWith("S8") Then
						'this is end of block of data
						'take distance from end address to last previous address
						'add and assume all 255
						TempByteCount = EndAddress - PreviousAddressEndPosition
						' The final gap includes EndAddress itself. A last record ending at
						' &HEFFF0 with EndAddress &HEFFFB adds 11 * 255 = 2,805.
						TempChecksum = TempChecksum + (TempByteCount * 255)
						TempChecksum = TempChecksum And &HFFFFFFFF
						' Leaving at the first S8 means later lines, including any further S2
						' records, are never read.
						Exit Do
					End If
				End If
			Loop 
			
			.Close()
		End With
		
		CalculatedChecksum = TempChecksum
		
		Return RTN_GOOD
	End Function
	
End Module
