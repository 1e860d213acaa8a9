' Lets the user send serial commands to a device and keep a named list of commands.
' BtnSendData_Click takes one path: a fixed or built camera-type command, a device inquiry, an
' even-length hex string, a mixed string with bracketed byte escapes built by MixedSerialCommand,
' or plain ASCII text. Each path sends and reads back through frmMain's serial methods. The
' Description/Command list lives in dsDataSerialCommandsTable, which is loaded from an XML file in
' the user application directory and bound to DGV_SerialCommands. refreshDescriptionCombo mirrors
' it in the description combo, and the Add, Update and Remove buttons edit it and set
' bSerialCommandTableChanged. The write-only properties are read at Load, Shown and send time, so
' they must be set first; with RebuildTable set, Load merges the stored list with built-in
' defaults and closes the form.
Imports System.IO
Imports System.Xml

Public Class frmSerialCommands
    ''' <summary>
    ''' Set through BaudRate; passed to SendASCIISerialData on the plain-text path, and any value
    ''' other than 9600 locks out the two inquiry checkboxes.
    ''' </summary>
    Dim UserBaudRate As Integer
    ''' <summary>
    ''' Only read by BtnClose_Click, where it decides whether Close leaves edit mode or closes the
    ''' form.
    ''' </summary>
    Dim bEditcommandListActive As Boolean = False
    ''' <summary>
    ''' When True, plain-text commands are sent without the carriage return that is otherwise
    ''' appended.
    ''' </summary>
    Dim bFPGA_Console As Boolean = False
    ''' <summary>
    ''' Checked once in the Load handler, so RebuildTable has to be set before the form is shown.
    ''' </summary>
    Dim bRebuildTable As Boolean = False
    ''' <summary>
    ''' Row of dsDataSerialCommandsTable that Update overwrites; set when a description is picked
    ''' and reset to -1 after a removal.
    ''' </summary>
    Dim nSerialCommandTableIndex As Integer = 0
    ''' <summary>
    ''' Starts True and is the inverse of No_BinaryConversion; when False, even a pure hex command
    ''' falls through to the bracket/ASCII branch and is sent as text.
    ''' </summary>
    Dim bBinaryConversion As Boolean = True
    ''' <summary>
    ''' Only used in the Shown handler to switch to the compact group-box layout.
    ''' </summary>
    Dim bCustom_DEV_INQ As Boolean = False
    Private Sub BtnClose_Click(sender As System.Object, e As System.EventArgs) Handles BtnClose.Click
        ' In edit mode the first click restores the button captions and disables Send instead of
        ' closing; a second click then closes.
        If bEditcommandListActive Then
            BtnSendData.Text = "Send"
            BtnClose.Text = "Close"
            bEditcommandListActive = False
            cboCommandDescription.SelectedItem = -1
            BtnSendData.Enabled = False
        Else
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Must be set before the form is shown for the lockout to take effect, because the setter
    ''' changes the checkboxes directly and nothing re-enables them.
    ''' </summary>
    Public WriteOnly Property BaudRate() As Integer
        Set(ByVal iValue As Integer)
            Me.UserBaudRate = iValue
            ' Only a 9600 rate keeps the camera-type and device-inquiry options usable; for
            ' example 115200 greys out both checkboxes.
            If Me.UserBaudRate <> 9600 Then
                cBoxSetCamType.Enabled = False
                cBoxDeviceInq.Enabled = False
            End If
        End Set
    End Property

    Public WriteOnly Property FPGA_Console() As Boolean
        Set(ByVal bValue As Boolean)
            Me.bFPGA_Console = bValue
        End Set
    End Property

    Public WriteOnly Property Custom_DEV_INQ() As Boolean
        Set(ByVal bValue As Boolean)
            Me.bCustom_DEV_INQ = bValue
        End Set
    End Property

    Public WriteOnly Property No_BinaryConversion() As Boolean
        Set(ByVal bValue As Boolean)
            ' Stored inverted: setting No_BinaryConversion = True makes bBinaryConversion False.
            Me.bBinaryConversion = Not bValue
        End Set
    End Property

    Public WriteOnly Property RebuildTable() As Boolean
        Set(ByVal bValue As Boolean)
            Me.bRebuildTable = bValue
        End Set
    End Property

    ''' <summary>
    ''' Shared handler for both special-command checkboxes; it makes them mutually exclusive and
    ''' locks the free-form command fields while either one is ticked.
    ''' </summary>
    Private Sub CboxUserDefined_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cBoxSetCamType.CheckStateChanged, cBoxDeviceInq.CheckStateChanged
        Dim oSender As CheckBox = DirectCast(sender, CheckBox)

        ' AcceptButton is cleared first so Enter sends only while a special command is armed.
        Me.AcceptButton = Nothing
        Me.cboCommandDescription.SelectedIndex = -1
        Me.cboCommandDescription.Text = ""
        Me.cboCommandDescription.Enabled = False
        Me.txtSendCommand.Text = ""
        Me.txtSendCommand.Enabled = False

        If oSender.CheckState = CheckState.Checked Then
            If oSender.Name = "cBoxSetCamType" Then
                ' Unchecking the other box re-enters this handler for that box; on re-entry the
                ' Else branch finds this box still checked and does nothing.
                cBoxDeviceInq.Checked = False
                BtnSendData.Enabled = True
                Me.AcceptButton = BtnSendData
            ElseIf oSender.Name = "cBoxDeviceInq" Then
                cBoxSetCamType.Checked = False
                BtnSendData.Enabled = True
                Me.AcceptButton = BtnSendData
            End If
        Else
            ' Free-form entry comes back only when both boxes end up unchecked, so switching
            ' directly from one box to the other keeps the fields locked.
            If Me.cBoxSetCamType.CheckState = CheckState.Unchecked And cBoxDeviceInq.CheckState = CheckState.Unchecked Then
                Me.BtnSendData.Enabled = False
                Me.cboCommandDescription.Enabled = True
                Me.cboCommandDescription.SelectedIndex = -1
                Me.txtSendCommand.Enabled = True
            End If
        End If 'If oSender.CheckState = CheckState.Checked Then

    End Sub

    ''' <summary>
    ''' Works through the modes in priority order: camera type, then device inquiry, then the text
    ''' box. Each special mode exits early, so only one command goes out per click.
    ''' </summary>
    Private Sub BtnSendData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSendData.Click
        Dim sCommand As String = ""
        Dim sData As String = ""
        ' Placeholder only; the bracket path replaces it with the array returned by
        ' MixedSerialCommand.
        Dim baSendBuffer(80) As Byte
        Dim tDelay As Date = Now

        ' The receive box is cleared and repainted before sending, so a stale reply is not shown
        ' while the blocking read waits.
        txtReceiveData.Text = ""
        txtReceiveData.Refresh()

        'Notes:Sony Visca terminator - FFh
        'all comamnds fixed length - 01 xx xx yy zz FF
        'all responses query: fixed length 11 xx xx yy zz fFh or cancel: fixed length 01 G1h FFh
        'all responses clear-command: fixed length 01 41h FFh
        'all Onscreen Display Controls: Not fixed length 01 yy zz FFh     04-2= 13-8=5  20-2=22-8=14 02, 

        'Sony EVI_HD1 Inquiry sent: 81 01 08 10 01 05 04 FF  w/Display:81090002FF cmd: 81090002FF str: 8901000102030405FF
        If cBoxSetCamType.CheckState = CheckState.Checked Then
            ' The two preset buttons send fixed hex strings; any other selection builds the
            ' command from the ID boxes below.
            If RbtnSonyHD1.Checked Then
                If frmMain.SendSerialData("81010810010504ff", StatusStripSerialCommand) Then
                    txtReceiveData.Text = frmMain.Receive_Binary_Serial_Data(False, "Wait for Serial response", StatusStripSerialCommand)  'Sony Visca versions
                End If
            ElseIf RbtnSonyVisca.Checked Then
                If frmMain.SendSerialData("81010810010000ff", StatusStripSerialCommand) Then
                    txtReceiveData.Text = frmMain.Receive_Binary_Serial_Data(False, "Wait for Serial response", StatusStripSerialCommand)  'Sony Visca versions
                End If
            Else
                ' Convert Manufacturer and Model number to hex values
                sData = "81010810"
                ' The manufacturer ID is padded to two hex digits; any other length, including
                ' empty, becomes "00".
                Select Case Me.txtManufacturerID.Text.Trim.Length
                    Case 1
                        sData &= "0" & Me.txtManufacturerID.Text.Trim
                    Case 2
                        sData &= Me.txtManufacturerID.Text.Trim
                    Case Else
                        sData &= "00"
                End Select
                ' The model ID is padded to four digits. For example, manufacturer "5" and model
                ' "1A" build "8101081005001A", and FF is appended when sending.
                Select Case Me.txtModelID.Text.Trim.Length
                    Case 1
                        sData &= "000" & Me.txtModelID.Text.Trim
                    Case 2
                        sData &= "00" & Me.txtModelID.Text.Trim
                    Case 3
                        sData &= "0" & Me.txtModelID.Text.Trim
                    Case 4
                        sData &= Me.txtModelID.Text.Trim
                    Case Else
                        sData &= "0000"
                End Select
                ' The padded values are written back to the boxes; offset 8 skips the 8-character
                ' prefix, so the boxes show "05" and "001A" for the example above.
                Me.txtManufacturerID.Text = sData.Substring(8, 2)
                Me.txtManufacturerID.Refresh()
                Me.txtModelID.Text = sData.Substring(10, 4)
                Me.txtModelID.Refresh()
                If frmMain.SendSerialData(sData + "FF", StatusStripSerialCommand) Then
                    txtReceiveData.Text = frmMain.Receive_Binary_Serial_Data(False, "Wait for Serial response", StatusStripSerialCommand)  'Sony Visca versions
                    txtReceiveData.Refresh()
                End If
            End If
            Exit Sub
        End If

        'Sony Visca Inquiry sent: 81 01 04 20 02 FF    w/Display: 81 01090002 FF   cmd: w/Inquiry - 81090002FF  w/Display 81090002ff
        '                                           response: 90 50 7D FE FF      cmd: vadddio  8901005103000100040817FF   str: 89 01 00 51 03 00 01 00 04 08 17 FF  w/display 0
        'Sony Visca software version response: beta versions  83132003  55 FF  m4a-0232
        '                                      ver. 1.1.24 12/15/09  20030355FF 89010051030001000101631FF
        'Evvivel BRC-300 Inquiry sent: 81 01 04 20 01 FF        cmd: 8901005103000100040817FF   str: 89 01 00 51 03 00 01 01 00 42 86 FF
        If cBoxDeviceInq.CheckState = CheckState.Checked Then
            ' Both inquiry commands read an ASCII-formatted reply; they differ in the command sent
            ' and in the flag passed to Receive_ASCII_Serial_Data.
            If rBtnSonyDeviceInq.Checked Then
                If frmMain.SendSerialData("81090002ff", StatusStripSerialCommand) Then
                    txtReceiveData.Text = frmMain.Receive_ASCII_Serial_Data(False, "Wait for Serial response", StatusStripSerialCommand)
                End If
            Else
                If frmMain.SendSerialData("89090002ff", StatusStripSerialCommand) Then
                    txtReceiveData.Text = frmMain.Receive_ASCII_Serial_Data(True, "Wait for Serial response", StatusStripSerialCommand)
                End If
            End If
            txtReceiveData.Refresh()
            Exit Sub
        End If
        ' Spaces are removed only for the hex test, so "81 09 00 02 FF" qualifies as the 10-digit
        ' hex string "81090002FF".
        sData = Me.txtSendCommand.Text
        sData = sData.Replace(" ", "")
        ' IsHexNumeric returns 0 only when every character is a hex digit; an odd digit count or a
        ' disabled binary conversion sends the text down the Else branch instead.
        If sData.Length > 1 And IsHexNumeric(sData) = 0 And (sData.Length Mod 2 = 0) And Me.bBinaryConversion Then
            If frmMain.SendSerialData(CStr(sData), StatusStripSerialCommand) Then
                ' The native-response option passes False to the receive call; the alternative
                ' passes True, matching the flag the other receive calls use.
                If rBtnNativeResp.Checked Then
                    txtReceiveData.Text = frmMain.Receive_ASCII_Serial_Data(False, "Wait for Serial response", StatusStripSerialCommand)
                Else
                    txtReceiveData.Text = frmMain.Receive_ASCII_Serial_Data(True, "Wait for Serial response", StatusStripSerialCommand)
                End If

                txtReceiveData.Refresh()

                'Keep reading responses from save GavelBand serial buffer until bytes to read 
                If sData.Length > 3 AndAlso sData.Substring(2, 2) = "01" And Not Me.txtReceiveData.Text.ToUpper.Contains("0 51 FF") And Not Me.txtReceiveData.Text.ToUpper.Contains("0 61 41 FF") And Not Me.txtReceiveData.Text.ToUpper.Contains("0 60 02 FF") And Not Me.txtReceiveData.Text.ToUpper.Contains("0 60 03 FF") Then
                    'Pause until response complete or timeout:30 sec
                    StatusStripSerialCommand.Items.Item(0).Text = "Response still pending."
                    StatusStripSerialCommand.Refresh()
                    tDelay = Now
                    Try
                        ' Polling blocks the UI thread until at least one byte is waiting or more
                        ' than 30 whole seconds pass. DateDiff counts whole seconds, so the wait
                        ' can run nearly 31 seconds. An exception from the port is shown and ends
                        ' the send.
                        Do Until frmMain.SerialPortLoad.BytesToRead <> 0
                            If DateDiff(DateInterval.Second, tDelay, Now) > 30 Then
                                StatusStripSerialCommand.Items.Item(0).Text = "Read Timeout."
                                StatusStripSerialCommand.Refresh()
                                Exit Do
                            End If
                        Loop
                    Catch Exc As Exception
                        StatusStripSerialCommand.Items.Item(0).Text = Exc.Message
                        Exit Sub
                    End Try
                    txtReceiveData.Refresh()
                End If

                'Gavelband serial port not empty
                If frmMain.SerialPortLoad.BytesToRead > 0 Then
                    If rBtnNativeResp.Checked Then
                        txtReceiveData.Text = txtReceiveData.Text & frmMain.Receive_ASCII_Serial_Data(False, "Wait for Serial response", StatusStripSerialCommand)
                    Else
                        txtReceiveData.Text = txtReceiveData.Text & frmMain.Receive_ASCII_Serial_Data(True, "Wait for Serial response", StatusStripSerialCommand)
                    End If 'Me.rBtnNativeResp.Checked
                    txtReceiveData.Refresh()
                    Exit Sub
                End If  'Gavelband serial port not empty
            End If 'frmMain.SendSerialData
        Else 'sData.Length > 1 And IsHexNumeric(sData) = 0 And sData.Length Mod 2 = 0  ------ Not a pure hex string
            'Me.txtSendCommand.Text is not 2 digit byte 
            sData = Me.txtSendCommand.Text
            ' Only leading spaces are dropped here; inner spacing and trailing text are sent as
            ' typed.
            sData = LTrim(sData)

            ' Both a "[" and a "]" must be present anywhere in the text to take the byte-escape
            ' path; text with only one of them goes out as plain ASCII.
            If sData.Contains("[") And sData.Contains("]") Then
                'accepts [FF] or [F] for single bytes
                baSendBuffer = MixedSerialCommand(sData)
                ' SendBinaryData reports success with 0 here, unlike SendSerialData, whose Boolean
                ' result is tested on the other paths.
                If frmMain.SendBinaryData(baSendBuffer) = 0 Then
                    If rBtnNativeResp.Checked Then
                        txtReceiveData.Text = frmMain.Receive_Binary_Serial_Data(False, "Wait for Serial response", StatusStripSerialCommand)
                    Else
                        txtReceiveData.Text = frmMain.Receive_Binary_Serial_Data(True, "Wait for Serial response", StatusStripSerialCommand)
                    End If
                    txtReceiveData.Refresh()
                    Exit Sub
                End If
            Else  'Not sData.Contains("[") And Not sData.Contains("]")
                'this is any ASCII string command
                If Not bFPGA_Console Then sData = sData + Chr(13)  'add <CR>to string for EDID8200 loading
                ' The form's baud rate goes with the text, and the reply is read by the ASCII
                ' response reader rather than the hex-formatted ones.
                If frmMain.SendASCIISerialData(CStr(sData), StatusStripSerialCommand, UserBaudRate) Then
                    txtReceiveData.Text = frmMain.Receive_ASCII_Serial_Response("Wait for ASCII Serial response", StatusStripSerialCommand)
                    txtReceiveData.Refresh()
                End If

            End If 'sData.Contains("[") And sData.Contains("]")
        End If 'sData.Length > 1 And IsHexNumeric(sData) = 0 And sData.Length Mod 2 = 0  ------ Not a pure hex string

    End Sub 'BtnSendData_Click

    ''' <summary>
    ''' Turns text with bracketed hex escapes into bytes: plain characters become their character
    ''' codes, and [h] or [hh] becomes one byte. Byte 0 holds the next free index, which is the
    ''' payload length plus one. For example, "A[0D]" gives 65 at index 1, 13 at index 2, and 3 at
    ''' index 0.
    ''' </summary>
    Function MixedSerialCommand(ByVal sCommand As String) As Byte()
        ' Index 0 is the length; the payload never has more bytes than the command has characters.
        Dim ba(sCommand.Length) As Byte
        Dim nIndex As Integer = 0
        Dim iBuffIndex As Integer = 1


        ' Bracket handling checks the closing bracket three characters ahead first, so "[0D]" is
        ' one byte. A "[" with no "]" within three positions is dropped without output.
        For nIndex = 0 To sCommand.Length - 1
            If sCommand.Substring(nIndex, 1) <> "[" Then 'pass asci char
                ba(iBuffIndex) = Asc(sCommand.Substring(nIndex, 1)) 'all besides []
                iBuffIndex = iBuffIndex + 1
            Else

                If nIndex + 3 < sCommand.Length AndAlso sCommand.Substring(nIndex + 3, 1) = "]" Then 'pass 2 digit value between []
                    ' Chr(38) is "&", so this builds "&hXX" for Val; digits that are not valid hex
                    ' parse to 0, for example "[ZZ]" gives a 0 byte.
                    ba(iBuffIndex) = Val(Chr(38) + "h" + sCommand.Substring(nIndex + 1, 2))
                    iBuffIndex = iBuffIndex + 1
                    nIndex = nIndex + 3
                ElseIf nIndex + 2 < sCommand.Length AndAlso sCommand.Substring(nIndex + 2, 1) = "]" Then 'pass 1 digit value between []
                    ba(iBuffIndex) = Val(Chr(38) + "h" + sCommand.Substring(nIndex + 1, 1))
                    iBuffIndex = iBuffIndex + 1
                    nIndex = nIndex + 2
                ElseIf nIndex + 1 < sCommand.Length AndAlso sCommand.Substring(nIndex + 1, 1) = "]" Then 'if value is 0 or null then move to next index 
                    nIndex = nIndex + 1
                End If 'If sCommand.Substring(nIndex + 3, 1) = "]"
            End If 'If sCommand.Substring(nIndex, 1) <> "["
        Next
        ' The value stored here counts the length slot itself, so a consumer must subtract one to
        ' get the number of payload bytes.
        ba(0) = iBuffIndex
        Return ba
    End Function

    ''' <summary>
    ''' Returns 0 when every character is a digit or a-f/A-F; otherwise it returns the string's full
    ''' length, not the bad-character count. The count is shown in the status strip instead. For
    ''' example, "AT+X" yields 4 with the message "3 ASCII characters found in string".
    ''' </summary>
    Function IsHexNumeric(ByVal sData As String) As Integer
        Dim nCount As Integer = 0

        For nIndex As Integer = 0 To sData.Length - 1
            ' Spaces and punctuation are not digits and sort below "a", so they count as non-hex;
            ' callers that allow spaced hex strip the spaces before calling.
            If Not IsNumeric(sData.Substring(nIndex, 1)) Then
                If sData.ToLower.Substring(nIndex, 1) < "a" Or sData.ToLower.Substring(nIndex, 1) > "f" Then
                    nCount = nCount + 1
                End If
            End If
        Next

        ' An empty string has no bad characters and returns 0, so callers that must reject empty
        ' input check its length themselves.
        If nCount = 0 Then
            StatusStripSerialCommand.Items.Item(0).Text = ""
        Else
            StatusStripSerialCommand.Items.Item(0).Text = nCount.ToString & " ASCII characters found in string"
            nCount = sData.Length
        End If
        StatusStripSerialCommand.Refresh()

        IsHexNumeric = nCount
    End Function

    ''' <summary>
    ''' And binds tighter than Or, so the first keyword only counts when the text is non-empty,
    ''' while the second keyword opens the dialog on its own.
    ''' </summary>
    Private Sub txtReceiveData_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtReceiveData.DoubleClick
        If txtReceiveData.Text.Length > 0 And txtReceiveData.Text.ToLower.Contains("hd18") Or txtReceiveData.Text.ToLower.Contains("reveal") Then
            ProcessHD18SpotCheck()
            Me.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Hides this form while the spot-check dialog runs modally and disposes the dialog afterwards;
    ''' the double-click handler shows this form again once the dialog closes.
    ''' </summary>
    Sub ProcessHD18SpotCheck()

        Dim frmHD18SpotCheck As New frmHD18SpotCheck
        Me.Visible = False
        frmHD18SpotCheck.TopMost = True
        frmHD18SpotCheck.ShowDialog()
        frmHD18SpotCheck.Dispose()
    End Sub

    Private Sub txtSendCommand_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSendCommand.KeyPress
        ' Enter in an empty box stores a lone carriage return and enables Send, so a bare CR can
        ' go out on the ASCII path; Enter in a non-empty box is passed through unchanged.
        If e.KeyChar = ChrW(13) Then
            If txtSendCommand.Text.Length = 0 Then
                txtSendCommand.Text = txtSendCommand.Text + ChrW(13)
                Me.BtnSendData.Enabled = True
                e.Handled = True
            End If
        End If
    End Sub

    Private Sub txtSendCommand_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSendCommand.KeyUp
        Me.btnAdd.Visible = False
        ' Add is offered only for a command not already in the grid, with a description that is
        ' not a case-insensitive prefix match of an existing item, as FindString works.
        If FindInSerialCommandTable("Command", Me.txtSendCommand.Text) = -1 Then
            If Me.cboCommandDescription.Text.Length > 0 And Me.cboCommandDescription.FindString(Me.cboCommandDescription.Text) = -1 Then
                Me.btnAdd.Visible = True
            End If
        End If

        StatusStripSerialCommand.Items.Item(0).Text = ""
        ' Because IsHexNumeric returns either 0 or the full length, the ElseIf covers every string
        ' that contains a non-hex character. Send is disabled only for all-hex text of odd trimmed
        ' length; for example "810" disables it, and an empty box counts as even.
        If IsHexNumeric(txtSendCommand.Text) = 0 And txtSendCommand.Text.Trim.Length Mod 2 = 0 Then
            BtnSendData.Enabled = True
        ElseIf IsHexNumeric(txtSendCommand.Text) = txtSendCommand.Text.Length Then
            BtnSendData.Enabled = True
        Else
            BtnSendData.Enabled = False
        End If

        If Me.cboCommandDescription.Text.Length > 0 Or txtSendCommand.Text.Length > 0 Then
            Me.btnNewCancel.Visible = True
        Else
            Me.btnNewCancel.Visible = False
        End If

    End Sub 'txtSendCommand_KeyUp

    Private Sub cboCommandDescription_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboCommandDescription.SelectedIndexChanged
        StatusStripSerialCommand.Items.Item(0).Text = ""

        ' The grid row found by description is used as the DataTable row index, which relies on
        ' the grid showing the table's rows in the same order.
        If Me.cboCommandDescription.SelectedIndex > -1 Then
            Me.nSerialCommandTableIndex = FindInSerialCommandTable("Description", Me.cboCommandDescription.Text)
            Me.txtSendCommand.Text = CStr(dsDataSerialCommandsTable.Rows(nSerialCommandTableIndex).Item("Command"))
            ' A picked entry with a non-empty command arms Send, Remove and Update and exits; an
            ' empty command or no selection falls through and clears the whole edit area.
            If Me.txtSendCommand.Text.Length > 0 Then
                BtnSendData.Enabled = True
                btnRemove.Visible = True

                btnUpdate.Visible = True

                Me.btnNewCancel.Visible = True

                Exit Sub
            End If
        End If

        Me.cboCommandDescription.Text = ""
        Me.txtSendCommand.Text = ""
        BtnSendData.Enabled = False
        btnRemove.Visible = False
        btnUpdate.Visible = False
        btnAdd.Visible = False

        Me.btnNewCancel.Visible = False

    End Sub

    Private Sub btnRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        If Me.cboCommandDescription.SelectedIndex > -1 Then
            Me.txtSendCommand.Text = ""
            ' The combo index is used as the table row index; this matches only while every row
            ' has a description, because refreshDescriptionCombo skips rows with a null
            ' description.
            dsDataSerialCommandsTable.Rows.RemoveAt(Me.cboCommandDescription.SelectedIndex)
            Me.cboCommandDescription.Items.RemoveAt(Me.cboCommandDescription.SelectedIndex)
            StatusStripSerialCommand.Items.Item(0).Text = ""
            Me.cboCommandDescription.Text = ""
            ' The edit index is reset to -1, so Update cannot target a row until a description is
            ' picked again.
            Me.cboCommandDescription.SelectedIndex = -1
            Me.nSerialCommandTableIndex = -1
            bSerialCommandTableChanged = True
            refreshDescriptionCombo()
        End If

        BtnSendData.Enabled = False
        btnRemove.Visible = False
        btnUpdate.Visible = False
        btnAdd.Visible = False
        Me.btnNewCancel.Visible = False

    End Sub

    Private Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim sData As String = ""
        Dim iCount As Integer = 0

        sData = Me.txtSendCommand.Text
        If sData.Length > 0 Then
            ' Validation order decides which status message appears: a duplicate command is
            ' reported first, then a missing description, then a duplicate description.
            If FindInSerialCommandTable("Command", Me.txtSendCommand.Text) = -1 Then
                If Me.cboCommandDescription.Text.Length > 0 Then
                    ' FindString is a case-insensitive prefix match, so a new description such as
                    ' "Power" is rejected when "Power On" already exists.
                    If Me.cboCommandDescription.FindString(Me.cboCommandDescription.Text) = -1 Then
                        iCount = DGV_SerialCommands.RowCount
                        ' Text with spaces is counted as non-hex by IsHexNumeric and goes to the
                        ' Else branch, where it is stored as typed.
                        If IsHexNumeric(sData) = 0 Then
                            sData = sData.Replace(" ", "")
                            ' An odd-length hex command is not stored; the fields are kept and the
                            ' status strip says why. The stored command keeps its original spacing,
                            ' not the compacted sData.
                            If sData.Length Mod 2 = 0 Then
                                dsDataSerialCommandsTable.Rows.Add(New Object() {Me.cboCommandDescription.Text, Me.txtSendCommand.Text})
                            Else
                                StatusStripSerialCommand.Items.Item(0).Text = "Hex command needs an even number of digits"
                                Exit Sub
                            End If
                        Else
                            sData = sData.Trim
                            dsDataSerialCommandsTable.Rows.Add(New Object() {Me.cboCommandDescription.Text, Me.txtSendCommand.Text})
                        End If
                        ' The combo is rebuilt from the table after the add, then the edit fields
                        ' are cleared and the changed flag is set for the closing save.
                        refreshDescriptionCombo()
                        bSerialCommandTableChanged = True
                        Me.cboCommandDescription.Text = ""
                        Me.txtSendCommand.Text = ""
                        StatusStripSerialCommand.Items.Item(0).Text = ""
                        Me.btnRemove.Visible = False
                        Me.btnUpdate.Visible = False
                        btnAdd.Visible = False
                        Me.btnNewCancel.Visible = False
                    Else
                        StatusStripSerialCommand.Items.Item(0).Text = "Description already in table"
                    End If
                Else
                    StatusStripSerialCommand.Items.Item(0).Text = "Entry Description required"
                End If
            Else
                StatusStripSerialCommand.Items.Item(0).Text = "Command already in table"
            End If

        End If
    End Sub

    ''' <summary>
    ''' Linear scan of a grid column by its cell Name; returns the first matching grid row index or
    ''' -1. The comparison is an exact equality test, unlike the combo's FindString. The flag
    ''' switches the search to the migration grid.
    ''' </summary>
    Private Function FindInSerialCommandTable(ByRef sColumnName As String, ByVal sSearchString As String, Optional ByVal bOptionalGrid As Boolean = False) As Integer

        If Not bOptionalGrid Then
            For Each oRow As DataGridViewRow In DGV_SerialCommands.Rows
                If oRow.Cells(sColumnName).Value = sSearchString Then
                    Return oRow.Index
                End If
            Next
            Return -1
        Else
            For Each oRow As DataGridViewRow In DGV_OldSerialCommands.Rows
                If oRow.Cells(sColumnName).Value = sSearchString Then
                    Return oRow.Index
                End If
            Next
            Return -1
        End If
    End Function

    Private Sub cboCommandDescription_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboCommandDescription.Leave, cboCommandDescription.TextChanged
        ' The Leave event shares this handler, so the status hint is refreshed when focus moves
        ' off the combo.
        If Me.cboCommandDescription.Text.Length = 0 Or Me.cboCommandDescription.FindString(Me.cboCommandDescription.Text) <> -1 Then
            Me.btnAdd.Visible = False
            If Me.cboCommandDescription.FindString(Me.cboCommandDescription.Text) <> -1 Then
                StatusStripSerialCommand.Items.Item(0).Text = "Description in table"
            Else
                StatusStripSerialCommand.Items.Item(0).Text = "Description missing"
            End If
        End If
    End Sub

    Private Sub txtSendCommand_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSendCommand.Leave
        Dim bSCdata As Boolean = False
        ' Only runs while a stored description is selected; with nothing selected, leaving the box
        ' changes nothing.
        If Me.cboCommandDescription.SelectedIndex = -1 Then Exit Sub

        Me.btnAdd.Visible = False
        bSCdata = Me.txtSendCommand.Text.Length > 0
        If bSCdata And FindInSerialCommandTable("Command", Me.txtSendCommand.Text) = -1 Then
            If Me.cboCommandDescription.Text.Length > 0 And Me.cboCommandDescription.FindString(Me.cboCommandDescription.Text) = -1 Then
                Me.btnAdd.Visible = True
                StatusStripSerialCommand.Items.Item(0).Text = ""
            End If
        Else
            If FindInSerialCommandTable("Command", Me.txtSendCommand.Text) <> -1 Then
                StatusStripSerialCommand.Items.Item(0).Text = "Command in table"
            End If
        End If

    End Sub

    Private Sub cboCommandDescription_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cboCommandDescription.KeyUp
        ' Shows Add while a command is typed and the description is not a prefix match of an
        ' existing entry; it does not check whether the command itself is already stored.
        If Me.txtSendCommand.Text.Length > 0 And Me.cboCommandDescription.FindString(Me.cboCommandDescription.Text) = -1 And Me.txtSendCommand.Text.Length > 0 Then
            Me.btnAdd.Visible = True
        Else
            Me.btnAdd.Visible = False
        End If

    End Sub

    Private Sub btnUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Dim sData As String = ""
        Dim iRow As Integer = 0

        sData = Me.txtSendCommand.Text
        If sData.Length > 0 Then
            ' A command match is allowed when it is the row being edited, so saving an unchanged
            ' command does not trigger a "Command already in table" message.
            iRow = FindInSerialCommandTable("Command", Me.txtSendCommand.Text) 'index of matching command
            If iRow = -1 Or iRow = nSerialCommandTableIndex Then
                If Me.cboCommandDescription.Text.Length > 0 Then
                    iRow = FindInSerialCommandTable("Description", Me.cboCommandDescription.Text) 'index of matching description
                    ' The description check uses exact matching through the grid, unlike Add's
                    ' prefix test, and also allows a match on the edited row itself.
                    If iRow = -1 Or iRow = nSerialCommandTableIndex Then
                        If IsHexNumeric(sData) = 0 Then
                            sData = sData.Replace(" ", "")
                            ' An odd-length hex command leaves the row unwritten, but the steps
                            ' after this branch still run and clear the edit fields.
                            If sData.Length Mod 2 = 0 Then
                                dsDataSerialCommandsTable.Rows(Me.nSerialCommandTableIndex).Item("Description") = Me.cboCommandDescription.Text
                                dsDataSerialCommandsTable.Rows(Me.nSerialCommandTableIndex).Item("Command") = Me.txtSendCommand.Text
                            End If
                        Else
                            sData = sData.Trim
                            dsDataSerialCommandsTable.Rows(Me.nSerialCommandTableIndex).Item("Description") = Me.cboCommandDescription.Text
                            dsDataSerialCommandsTable.Rows(Me.nSerialCommandTableIndex).Item("Command") = Me.txtSendCommand.Text
                        End If
                        ' The flag is set before the combo rebuild so the pending change is
                        ' recorded even if the rebuild fails internally.
                        bSerialCommandTableChanged = True
                        refreshDescriptionCombo()
                        Me.cboCommandDescription.Text = ""
                        Me.txtSendCommand.Text = ""
                        StatusStripSerialCommand.Items.Item(0).Text = ""
                        Me.btnRemove.Visible = False
                        Me.btnUpdate.Visible = False
                        Me.btnAdd.Visible = False
                        Me.btnNewCancel.Visible = False
                    Else
                        StatusStripSerialCommand.Items.Item(0).Text = "Description already in table"
                    End If
                Else
                    StatusStripSerialCommand.Items.Item(0).Text = "Entry Description required"
                End If
            Else
                StatusStripSerialCommand.Items.Item(0).Text = "Command already in table"
            End If

        End If
    End Sub

    Private Sub SetupSerialCommandGrid()

        ' The grid and table are defined and bound first so ReadXml fills a table whose schema
        ' matches the file's element names.
        DefineSerialTableGrid(DGV_SerialCommands, dsDataSerialCommandsTable)

        'read serial commands list from file
        Try
            If FileIO.FileSystem.FileExists(sUserApplicationDirectory & "\LanneVo_SerialCommands.xml") Then
                dsDataSerialCommandsTable.ReadXml(sUserApplicationDirectory & "\LanneVo_SerialCommands.xml")
                ' A file that exists but holds no rows is treated like a missing file and filled
                ' by LoadSerialCommandTable instead.
                If dsDataSerialCommandsTable.Rows.Count = 0 Then
                    LoadSerialCommandTable(dsDataSerialCommandsTable)
                End If
            Else
                LoadSerialCommandTable(dsDataSerialCommandsTable)
            End If

        Catch ex As Exception
            ' A read failure closes this form from inside Load; the combo refresh below is
            ' skipped.
            MsgBox("Unable to Read Serial command table. (" & ex.Message & ") Application Terminated", MsgBoxStyle.Critical, "LanneVo-SetupSerialCommandGrid")
            Me.Close()
            Exit Sub
        End Try

        Try
            refreshDescriptionCombo()

        Catch Exc As Exception
            MsgBox("Serial command list load failed. (" & Exc.Message & ") Application Terminated", MsgBoxStyle.Critical, "LanneVo-SetupSerialCommandGrid")
            Me.Close()

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the combo from column 0 in table row order, skipping null descriptions; errors are
    ''' swallowed so a partly built list stays. It also clears both edit fields, which callers rely
    ''' on after add, update and cancel.
    ''' </summary>
    Private Sub refreshDescriptionCombo()
        Dim iCount As Integer = 0

        iCount = 0
        Try
            Me.cboCommandDescription.Items.Clear()
            For Each oRow As DataRow In dsDataSerialCommandsTable.Rows
                If Not IsDBNull(oRow(0)) Then
                    Me.cboCommandDescription.Items.Insert(iCount, oRow(0).ToString)
                    iCount = iCount + 1
                End If
            Next
        Catch Exc As Exception
        End Try

        Me.cboCommandDescription.Text = ""
        Me.txtSendCommand.Text = ""
    End Sub
    ''' <summary>
    ''' Runs on every close, including the close triggered by the rebuild path in Load.
    ''' </summary>
    Private Sub frmSerialCommands_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        'Save buttons/indicators settings to file
        SaveSerialCommandTable()

    End Sub
    Private Sub frmSerialCommands_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Rebuild mode never shows the list: it migrates, clears the changed flag, then calls
        ' Close, which raises FormClosing and its save call.
        If Me.bRebuildTable Then
            MigrateSerialCommandTable()
            bSerialCommandTableChanged = False
            Me.Close()
        Else
            SetupSerialCommandGrid()
        End If
    End Sub
    ''' <summary>
    ''' Loads the stored command file into a temporary table bound to the old-commands grid. It then
    ''' fills a second table bound to DGV_SerialCommands with the built-in defaults and hands the
    ''' file path to MigrateSerialCommands for the merge and rewrite.
    ''' </summary>
    Public Sub MigrateSerialCommandTable()
        'load old serial command table into temporary data set
        'load current serial command table into temporary data set
        'display temporary datasets
        'load update serial command current commands
        Dim dsDataSerialCommandsTempTable As New DataTable
        Dim dsDataSerialCommandsNewTempTable As New DataTable

        Dim Path As String = ""
        Dim sNewTablePath As String = ""

        Try
            ' The directory is created when missing and checked again, so a failed creation stops
            ' the migration with a message.
            If Not FileIO.FileSystem.DirectoryExists(sUserApplicationDirectory) Then
                FileIO.FileSystem.CreateDirectory(sUserApplicationDirectory)
                If Not FileIO.FileSystem.DirectoryExists(sUserApplicationDirectory) Then
                    MsgBox("Create Application Settings directory failed", MsgBoxStyle.Critical, "LanneVo-MigrateSerialCommandTable")
                    Exit Sub
                End If
            End If

            sNewTablePath = sUserApplicationDirectory & "\LanneVo_SerialCommands.xml"

            If FileIO.FileSystem.FileExists(sNewTablePath) Then
                ' The existing user file is read into the old-commands grid's table; the main grid
                ' is then rebound to a fresh table that receives the defaults.
                If DefineSerialTableGrid(DGV_OldSerialCommands, dsDataSerialCommandsTempTable) Then
                    dsDataSerialCommandsTempTable.ReadXml(sNewTablePath)
                    If DefineSerialTableGrid(DGV_SerialCommands, dsDataSerialCommandsNewTempTable) Then
                        BuildDefaultSerialCommandTable(dsDataSerialCommandsNewTempTable)
                        MigrateSerialCommands(sNewTablePath)
                    Else
                        MsgBox("Build structure for embedded commands failed. ", MsgBoxStyle.Critical, "LanneVo-MigrateSerialCommandTable")
                    End If
                End If
            Else
                'No existing serial commands
                MsgBox("Current Serial Command list not found. Done!", MsgBoxStyle.Critical, "LanneVo-MigrateSerialCommandTable")
            End If

        Catch Exc As Exception
            MsgBox("File error ? " & Exc.Message, MsgBoxStyle.Exclamation, "LanneVo-MigrateSerialCommandTable")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the defaults plus every old entry whose description does not exactly match a default
    ''' to the given path, replacing the file. For example, a file holding "Reset" and "My Cmd",
    ''' with "Reset" among the defaults, gains only "My Cmd", and the count shown is 1.
    ''' </summary>
    Public Sub MigrateSerialCommands(ByVal sNewTablePath As String)
        ' An unbound grid is created only so DefineSerialTableGrid can build the output table's
        ' schema.
        Dim dsDataSerialCommandsTempTable As New DataGridView
        Dim dsDataSerialCommandsNewTempTable As New DataTable
        Dim sNewList As String = "Serial commands migrated: " & vbCrLf
        Dim nCount As Integer = 0

        Try
            ' Both grids must hold rows; if either is empty the file is left untouched and only a
            ' message is shown.
            If Me.DGV_SerialCommands.Rows.Count > 0 And Me.DGV_OldSerialCommands.Rows.Count > 0 Then
                If DefineSerialTableGrid(dsDataSerialCommandsTempTable, dsDataSerialCommandsNewTempTable) Then
                    'Load new table with custom commands
                    For Each oRow As Object In DGV_SerialCommands.Rows
                        dsDataSerialCommandsNewTempTable.Rows.Add(New Object() {oRow.Cells.Item(0).Value.ToString, oRow.Cells.Item(1).Value.ToString})
                    Next
                    'Load unique custom commands from custom commands
                    For Each oRow As Object In DGV_OldSerialCommands.Rows
                        ' When descriptions collide, the default entry wins and the old one is
                        ' dropped.
                        If FindInSerialCommandTable("Description", oRow.Cells.Item(0).Value.ToString) = -1 Then
                            dsDataSerialCommandsNewTempTable.Rows.Add(New Object() {oRow.Cells.Item(0).Value.ToString, oRow.Cells.Item(1).Value.ToString})
                            sNewList = sNewList & oRow.Cells.Item(0).Value.ToString & " : " & oRow.Cells.Item(1).Value.ToString & vbCrLf
                            nCount = nCount + 1
                        End If
                    Next

                    'Finally rewrite updated table to file
                    dsDataSerialCommandsNewTempTable.WriteXml(sNewTablePath)

                    If nCount > 0 Then
                        MsgBox(sNewList & vbCrLf & "Migration complete", MsgBoxStyle.Exclamation, "LanneVo-MigrateSerialCommands")
                    Else
                        MsgBox("Migration complete", MsgBoxStyle.Exclamation, "LanneVo-MigrateSerialCommands")
                    End If
                Else
                    MsgBox("Configure Serial Command table structure failed", MsgBoxStyle.Exclamation, "LanneVo-MigrateSerialCommands")
                End If
            Else
                MsgBox("Nothing to Migration", MsgBoxStyle.Exclamation, "LanneVo-MigrateSerialCommands")
            End If
        Catch Exc As Exception
            MsgBox("Migrate serial commands failed. (" & Exc.Message & ") Application Terminated", MsgBoxStyle.Information, "LanneVo-MigrateSerialCommands")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Builds the old-commands grid from a previous command file, either chosen in an open-file
    ''' dialog or, when bResetProducts is set, taken from a fixed "Old" file in the user application
    ''' directory. Returns True once the file is read and bound, and False otherwise.
    ''' </summary>
    Private Function SetupMigrateSerialCommandsGrid(Optional ByVal bResetProducts As Object = False) As Boolean

        Dim oDialog As New OpenFileDialog
        Dim CommonAppDataFolder As String = ""
        Dim Path As String = ""
        Dim sSerialCommandsFileName As String = ""

        CommonAppDataFolder = System.Windows.Forms.Application.CommonAppDataPath
        ' Both separator checks must pass before anything happens; otherwise the function returns
        ' False without reading a file.
        If CommonAppDataFolder.LastIndexOf(IO.Path.DirectorySeparatorChar) > 0 And CommonAppDataFolder.LastIndexOf(IO.Path.DirectorySeparatorChar) < CommonAppDataFolder.Length Then
            Path = CommonAppDataFolder.Substring(0, CommonAppDataFolder.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
            If Path.LastIndexOf(IO.Path.DirectorySeparatorChar) > 0 And Path.LastIndexOf(IO.Path.DirectorySeparatorChar) < Path.Length Then
                Path = Path.Substring(0, Path.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
                If bResetProducts = False Then
                    oDialog.InitialDirectory = sUserApplicationDirectory
                    oDialog.Filter = "Load Files (LanneVo_SerialCommands.xml) | LanneVo_SerialCommands.xml"
                    oDialog.CheckFileExists = True
                    oDialog.CheckPathExists = True
                    oDialog.Title = "Select previous Serial Command list to migrate"
                    oDialog.CheckPathExists = True
                    oDialog.Multiselect = False
                    With oDialog
                        ' When the dialog is cancelled, FileName stays empty, so no file is loaded
                        ' and the function falls through to the cleanup and returns False.
                        .ShowDialog()
                        sSerialCommandsFileName = .FileName
                        .Dispose()
                    End With
                Else
                    sSerialCommandsFileName = sUserApplicationDirectory & "\LanneVo_SerialCommandsOld.xml"
                End If

                If sSerialCommandsFileName <> "" Then
                    Try
                        With DGV_OldSerialCommands
                            .AllowUserToOrderColumns = False
                            .AllowUserToDeleteRows = False
                            .AllowUserToAddRows = False

                            .AlternatingRowsDefaultCellStyle.BackColor = SystemColors.InactiveCaptionText

                            .AutoGenerateColumns = False
                            .MultiSelect = False

                            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                            .VirtualMode = True

                            ' Serial command Description column
                            Dim serialcommand_CommandName As New DataGridViewTextBoxColumn
                            serialcommand_CommandName.AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
                            serialcommand_CommandName.DataPropertyName = "Description"
                            serialcommand_CommandName.HeaderText = "Description"
                            serialcommand_CommandName.Name = "Description"
                            serialcommand_CommandName.ReadOnly = False
                            serialcommand_CommandName.Visible = True
                            DGV_OldSerialCommands.Columns.Add(serialcommand_CommandName)

                            ' Serial command column
                            Dim serialcommand_Command As New DataGridViewTextBoxColumn
                            serialcommand_Command.AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
                            serialcommand_Command.DataPropertyName = "Command"
                            serialcommand_Command.HeaderText = "Command"
                            serialcommand_Command.Name = "Command"
                            serialcommand_Command.ReadOnly = False
                            serialcommand_Command.Visible = True
                            DGV_OldSerialCommands.Columns.Add(serialcommand_Command)

                            dsDataSerialCommandsOldTable.TableName = "SerialCommands"
                            'Need to rebuild table here
                            dsDataSerialCommandsOldTable.Columns.Clear()

                            'Setup Columns
                            dsDataSerialCommandsOldTable.Columns.Add("Description")
                            dsDataSerialCommandsOldTable.Columns.Add("Command")

                            dsDataSerialCommandsOldTable.Rows.Clear()
                            Try
                                dsDataSerialCommandsOldTable.ReadXml(sSerialCommandsFileName)
                            Catch ex As Exception
                                MsgBox("Unable to Read Old Serial Command table. (" & ex.Message & ") Migrate request cancled", MsgBoxStyle.Information, "LanneVo-SetupMigrateGrid")
                                Return False
                            End Try
                            'Load form from XML 

                            Try
                                Me.DGV_OldSerialCommands.Rows.Clear()
                                DGV_OldSerialCommands.DataSource = dsDataSerialCommandsOldTable

                                ' Returning here skips the temporary-file deletion below; that
                                ' file is removed only on the paths that return False.
                                Return True

                            Catch ex As Exception
                                MsgBox("Unable to load old Serial Command table. (" & ex.Message & ") Application Terminated", MsgBoxStyle.Information, "LanneVo-SetupMigrateGrid")
                            End Try

                        End With '
                    Catch ex As Exception
                        MsgBox("Unable to rebuild old Serial Command table structure. (" & ex.Message & ") Application Terminated", MsgBoxStyle.Information, "LanneVo-SetupMigrateGrid")
                    End Try
                End If
            End If
            'Delete temp file if it exists
            Try
                If FileIO.FileSystem.FileExists(sUserApplicationDirectory & "\LanneVo_SerialCommandsOld.xml") Then
                    FileIO.FileSystem.DeleteFile(sUserApplicationDirectory & "\LanneVo_SerialCommandsOld.xml")
                End If
            Catch Exc As Exception
            End Try
            Return False
        End If 'If CommonAppDataFolder.LastIndexOf(IO.Path.DirectorySeparatorChar) > 0 And CommonAppDataFolder.LastIndexOf(IO.Path.DirectorySeparatorChar) < CommonAppDataFolder.Length Then
        Return False
    End Function

    ''' <summary>
    ''' Sets up a grid with Description and Command text columns, resets the given table to those
    ''' two columns with table name "SerialCommands", empties it and binds it to the grid. The
    ''' column names are what FindInSerialCommandTable looks up and what ReadXml and WriteXml match
    ''' in the file. Returns False after showing a message if any step throws.
    ''' </summary>
    Private Function DefineSerialTableGrid(ByRef oDataGridView As DataGridView, ByRef oTable As DataTable) As Boolean
        Dim sSerialCommandsFileName As String = ""

        Try
            With oDataGridView
                .AllowUserToOrderColumns = False
                .AllowUserToDeleteRows = False
                .AllowUserToAddRows = False

                .AlternatingRowsDefaultCellStyle.BackColor = SystemColors.InactiveCaptionText

                ' With auto-generation off, only the two columns added below appear; their
                ' DataPropertyName values tie them to the table columns of the same name.
                .AutoGenerateColumns = False
                .MultiSelect = False

                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .VirtualMode = True

                ' Serial command Description column
                Dim serialcommand_CommandName As New DataGridViewTextBoxColumn
                serialcommand_CommandName.AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
                serialcommand_CommandName.DataPropertyName = "Description"
                serialcommand_CommandName.HeaderText = "Description"
                serialcommand_CommandName.Name = "Description"
                serialcommand_CommandName.ReadOnly = False
                serialcommand_CommandName.Visible = True
                oDataGridView.Columns.Add(serialcommand_CommandName)

                ' Serial command column
                Dim serialcommand_Command As New DataGridViewTextBoxColumn
                serialcommand_Command.AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
                serialcommand_Command.DataPropertyName = "Command"
                serialcommand_Command.HeaderText = "Command"
                serialcommand_Command.Name = "Command"
                serialcommand_Command.ReadOnly = False
                serialcommand_Command.Visible = True
                oDataGridView.Columns.Add(serialcommand_Command)

                oTable.TableName = "SerialCommands"
                'Need to rebuild table here
                oTable.Columns.Clear()

                'Setup Columns
                oTable.Columns.Add("Description")
                oTable.Columns.Add("Command")
                ' Rows are cleared after the schema reset, so each call leaves the table empty
                ' until the caller reads or builds content.
                oTable.Rows.Clear()
                oDataGridView.DataSource = oTable

                Return True
            End With '
        Catch Exc As Exception
            MsgBox("Create Serial command data structure failed: " & Exc.Message, MsgBoxStyle.Critical, "LanneVo-DefineSerialTableGrid")
        End Try
        Return False

    End Function

    ''' <summary>
    ''' Abandons the current entry by rebuilding the combo and hiding the edit buttons; it also
    ''' marks the table as changed even though no row is touched.
    ''' </summary>
    Private Sub btnNewCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewCancel.Click
        bSerialCommandTableChanged = True
        refreshDescriptionCombo()
        Me.cboCommandDescription.Text = ""
        Me.txtSendCommand.Text = ""
        StatusStripSerialCommand.Items.Item(0).Text = ""
        Me.btnRemove.Visible = False
        Me.btnUpdate.Visible = False
        Me.btnAdd.Visible = False
        Me.btnNewCancel.Visible = False
    End Sub

    Private Sub RbtnCustomVisca_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RbtnSonyHD1.Click, RbtnSonyVisca.Click, RbtnCustomVisca.Click, RbtnSonyVisca.Click
        ' The button is identified by its Text; the ID boxes become editable only when "Custom" is
        ' clicked and checked, and any other button locks them.
        If CType(sender, RadioButton).Text = "Custom" Then
            If Me.RbtnCustomVisca.Checked Then
                Me.txtManufacturerID.ReadOnly = False
                Me.txtModelID.ReadOnly = False
            Else
                Me.txtManufacturerID.ReadOnly = True
                Me.txtModelID.ReadOnly = True
            End If
        Else
            Me.txtManufacturerID.ReadOnly = True
            Me.txtModelID.ReadOnly = True
        End If
    End Sub

    Private Sub txtManufacturerID_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtManufacturerID.KeyPress, txtModelID.KeyPress
        Select Case e.KeyChar
            ' Only hex digits and backspace (key code 8) reach the ID boxes; any other key is
            ' swallowed.
            Case "0"c To "9"c, "a"c To "f"c, "A"c To "F"c, _
             Chr(CInt(Val(System.Windows.Forms.Keys.Back)))

            Case Else
                e.Handled = True
        End Select
    End Sub

    Private Sub txtManufacturerID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtManufacturerID.TextChanged
        ' A two-digit ID above 7F is masked to seven bits; for example "9F" (159) becomes 159 And
        ' 127 = 31, shown as "1F". "80" becomes "0" because no padding is applied here.
        If Me.txtManufacturerID.Text.Trim.Length = 2 And Val("&h" & Me.txtManufacturerID.Text.Trim) > 127 Then
            Me.txtManufacturerID.Text = Hex(CLng(Val("&h" & Me.txtManufacturerID.Text.Trim)) And 127)
        End If
    End Sub
    ''' <summary>
    ''' Masks each two-digit group of the model ID to seven bits. Setting Text re-enters this
    ''' handler, so a change is re-checked at once. For example, "FF80" first becomes "7F80"; the
    ''' nested call then turns it into "7F00".
    ''' </summary>
    Private Sub txtModelID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtModelID.TextChanged
        Dim sUpperString As String = ""
        Dim sLowerString As String = ""

        Select Case Me.txtModelID.Text.Trim.Length
            Case 4
                'check upper
                sUpperString = Me.txtModelID.Text.Trim.Substring(0, 2)
                If Val("&h" & sUpperString) > 127 Then
                    ' Padding keeps four digits, so a masked "80" becomes "00" rather than
                    ' shortening the ID.
                    sUpperString = Hex(CLng(Val("&h" & sUpperString)) And 127).PadLeft(2, "0"c)
                    Me.txtModelID.Text = sUpperString & Me.txtModelID.Text.Trim.Substring(2, 2)
                End If
                'check lower
                sLowerString = Me.txtModelID.Text.Trim.Substring(2, 2)
                If Val("&h" & sLowerString) > 127 Then
                    sLowerString = Hex(CLng(Val("&h" & sLowerString)) And 127).PadLeft(2, "0"c)
                    Me.txtModelID.Text = Me.txtModelID.Text.Trim.Substring(0, 2) & sLowerString
                End If
            Case 3
                'check lower
                sLowerString = Me.txtModelID.Text.Trim.Substring(1, 2)
                If Val("&h" & sLowerString) > 127 Then
                    sLowerString = Hex(CLng(Val("&h" & sLowerString)) And 127).PadLeft(2, "0"c)
                    Me.txtModelID.Text = Me.txtModelID.Text.Trim.Substring(0, 1) & sLowerString
                End If
            Case 2
                'check lower
                sLowerString = Me.txtModelID.Text.Trim.Substring(0, 2)
                If Val("&h" & sLowerString) > 127 Then
                    ' The two-digit case is not padded, so "80" becomes "0" while the four- and
                    ' three-digit cases keep their width.
                    sLowerString = Hex(CLng(Val("&h" & sLowerString)) And 127)
                    Me.txtModelID.Text = sLowerString
                End If
            Case Else
        End Select
    End Sub

    Private Sub frmSerialCommands_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        ' Layout is adjusted in Shown, after the designer layout is applied, and only when
        ' Custom_DEV_INQ was set beforehand.
        If bCustom_DEV_INQ Then
            Me.GrpSerialCommands.Height = 130
            Me.GroupBox1.Top = 88
            Me.GroupBox2.Height = 63
        End If
    End Sub
End Class
