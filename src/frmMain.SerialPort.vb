Imports System.IO
Imports System.IO.Ports


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    '========================================||
    '||    Get Load File Verification Type
    '||------------------------------------------------------------------
    '|| Purpose:
    '||    Get verification part data from .ldf Header File
    '||------------------------------------------------------------------
    '|| Parameters:
    '||   strLoadFilePath - string - Load file path
    '||   strVerificationData - string - Verification string to be found
    '||                                  in Load File Header
    '||------------------------------------------------------------------
    '|| Returns:
    '||    GetLoadFileVerification - boolean 
    '========================================
    Private Function GetLoadFileVerification(ByVal strLoadFilePath As String, ByVal strVerificationData As String) As Boolean
        Dim sLine As String = ""
        Dim bLoadFileVerification As Boolean = False
        Try
            ' Header lines start with ";" and the first ":" line ends the header, so only header
            ' lines are searched. Lines starting with anything else are skipped, and the match is
            ' case-sensitive.
            While (Not rdrLoadFile.EndOfStream)
                sLine = rdrLoadFile.ReadLine
                If (sLine.StartsWith(";")) Then
                    If (sLine.Contains(strVerificationData)) Then
                        bLoadFileVerification = True
                        Exit While
                    End If

                ElseIf (sLine.StartsWith(":")) Then
                    Exit While
                End If
            End While
            rdrLoadFile.Close()
            ' The scan consumes lines from rdrLoadFile, so the reader is reopened at the start of
            ' the file for later reads. rdrLoadFile must already be open on strLoadFilePath before
            ' this is called, since strLoadFilePath is used only for the reopen.
            rdrLoadFile = File.OpenText(strLoadFilePath)
        Catch ex As Exception
            MsgBox("Get file verification failed. Error: " & ex.Message, MsgBoxStyle.Critical, "LanneVo-GetLoadFileVerification")
        End Try
        ' On an exception, the message box is shown and whatever result was reached before the
        ' failure is returned.
        Return bLoadFileVerification
    End Function

    '========================================||
    '||    Open Serial Communications
    '||------------------------------------------------------------------
    '|| Purpose:
    '||    Setup all serial parameters based on requirements from the
    '||    current load. If parity is set low, Framing Error may
    '||    result from auto baud rate detection.
    '||------------------------------------------------------------------
    '|| Parameters:
    '||   none
    '||------------------------------------------------------------------
    '|| Returns:
    '||    OpenSerialCommunications - Boolean - Pass/Fail
    '========================================
    Public Function OpenSerialCommunications() As Boolean
        'Close Serial Communication
        Try
            If (SerialPortLoad.IsOpen = True) Then
                Call SerialPortLoad.Close()
                bCommPortSelectError = False
            End If
        Catch ex As Exception
            ' A failed close returns False without any message, unlike
            ' OpenSerialForSerialCommands.
            bCommPortSelectError = True
            Return False
        End Try

        ' -1 means no load is selected. The port has already been closed above and is left closed.
        If (nProductLoadSelectIndex > -1) Then
            'Setup all serial parameters based on requirements from the
            'current load. If parity is set low, Framing Error may result 
            'from auto baud rate detection.
            Try
                SerialPortLoad.DataBits = 8
                SerialPortLoad.Parity = Parity.None
                SerialPortLoad.StopBits = System.IO.Ports.StopBits.One
                ' Column 3 holds the load's baud rate. A missing or non-numeric value throws and
                ' is reported in the status bar.
                SerialPortLoad.BaudRate = DGV_Products.Rows.Item(nProductLoadSelectIndex).Cells(3).Value    'Apply baudrate present in load module
                SerialPortLoad.PortName = CommPort                                                          'Apply comm port
                SerialPortLoad.RtsEnable = False
                SerialPortLoad.DtrEnable = False
                SerialPortLoad.Encoding = System.Text.Encoding.ASCII
                SerialPortLoad.Open()

                bCommPortSelectError = False
                Return True
            Catch ex As Exception
                SS_Status.Items(0).Text = CommPort.ToString & " Error: " & ex.Message
                bCommPortSelectError = True
                Return False
            End Try
        Else
            Return False
        End If
    End Function

    '========================================||
    '||    Open Serial For Serial Commands
    '||------------------------------------------------------------------
    '|| Purpose:
    '||    Setup all serial parameters for serials commands
    '||------------------------------------------------------------------
    '|| Parameters:
    '||    nBaudRate - Integer - Baud Rate number.  Default 9600.
    '||------------------------------------------------------------------
    '|| Returns:
    '||    OpenSerialForSerialCommands - Boolean - Pass/Fail
    '========================================
    Public Function OpenSerialForSerialCommands(Optional ByVal nBaudRate As Integer = 9600) As Boolean
        'Close Serial Communication
        Try
            If (SerialPortLoad.IsOpen = True) Then
                Call SerialPortLoad.Close()
                bCommPortSelectError = False
            End If
        Catch ex As Exception
            Call MsgBox("Close/Open, serial communications failed. Error: " & ex.Message, _
                    MsgBoxStyle.Critical, "LanneVo-OpenCommunications")
            bCommPortSelectError = True
            Return False
        End Try
        'Setup all serial parameters for serials commands
        Try
            SerialPortLoad.DataBits = 8
            SerialPortLoad.Parity = Parity.None
            SerialPortLoad.StopBits = System.IO.Ports.StopBits.One
            SerialPortLoad.BaudRate = nBaudRate                                                         'Apply requested baudrate
            SerialPortLoad.PortName = CommPort                                                          'Apply comm port
            SerialPortLoad.RtsEnable = False
            SerialPortLoad.DtrEnable = False
            ' Null bytes stay in the input so that the receive routines can report them.
            ' Unlike the ASCII encoding in OpenSerialCommunications, which writes "?" for every
            ' character above 127, code page 1252 encodes each character it maps as a single byte.
            SerialPortLoad.Encoding = System.Text.Encoding.GetEncoding(1252)
            SerialPortLoad.Open()

            bCommPortSelectError = False
            Return True
        Catch ex As Exception
            MsgBox("Open serial communications failed. Error: " & ex.Message, _
                MsgBoxStyle.Critical, "LanneVo-OpenCommunications")
            SS_Status.Items(0).Text = CommPort.ToString & " Error: " & ex.Message
            bCommPortSelectError = True
            Return False
        End Try
    End Function

    '========================================||
    '||    Open Communications
    '||------------------------------------------------------------------
    '|| Purpose:
    '||    Open serial bus and set protocal (baud, data, parity, stop bit,
    '||    hand shake, RTS, DTR
    '||------------------------------------------------------------------
    '|| Parameters:  bSanyoMode - Boolean - True - Sanyo Mode (default), 
    '||                          False - Panasonic Mode
    '||------------------------------------------------------------------
    '|| Returns:
    '||    OpenCommunications - Integer
    '||         0 - Success
    '||        -1 - Failure
    '========================================
    Public Function OpenCommunications(Optional ByVal bSanyoMode As Boolean = True) As Integer

        Try
            If (SerialPortLoad.IsOpen = True) Then
                Call SerialPortLoad.Close()
            End If

            SerialPortLoad.PortName = CommPort
            ' The rate of 38400 baud is fixed here regardless of the selected load, and only
            ' parity depends on bSanyoMode.
            SerialPortLoad.BaudRate = 38400
            SerialPortLoad.DataBits = 8
            SerialPortLoad.StopBits = StopBits.One

            SerialPortLoad.Handshake = Handshake.None
            If (bSanyoMode = True) Then
                SerialPortLoad.Parity = Parity.None
                ' The radio buttons are set and repainted so the form shows the mode the port was
                ' opened in, even when the call comes from code.
                RBSanyo.Checked = True
                RBSanyo.Refresh()
            Else
                SerialPortLoad.Parity = Parity.Even
                RBPanasonic.Checked = True
                RBPanasonic.Refresh()
            End If
            SerialPortLoad.RtsEnable = True
            SerialPortLoad.DtrEnable = True    'DTR line is asserted
            ' ReadBufferSize and Handshake are assigned only here, so the other open routines keep
            ' whatever this routine last set.
            SerialPortLoad.ReadBufferSize = 250
            ' Code page 28591 maps characters 0 to 255 one-to-one onto bytes, so byte values pass
            ' through unchanged in both directions.
            SerialPortLoad.Encoding = System.Text.Encoding.GetEncoding(28591)
            SerialPortLoad.Open()

            ' Bytes left over from before the open are dropped so that replies start clean.
            SerialPortLoad.DiscardInBuffer()
            SerialPortLoad.DiscardOutBuffer()

            Return RTN_GOOD
        Catch ex As Exception
            SS_Status.Items(0).Text = ex.Message
            Return RTN_ERROR
        End Try

    End Function


    '========================================||
    '||    Close Communications
    '||------------------------------------------------------------------
    '|| Purpose:
    '||    Close serial bus
    '||------------------------------------------------------------------
    '|| Parameters:  none
    '||------------------------------------------------------------------
    '|| Returns:
    '||    CloseCommunications - integer
    '||         0 - Success
    '||        -1 - Failure
    '========================================
    Public Function CloseCommunications() As Integer
        Try

            If (SerialPortLoad.IsOpen = True) Then
                Call SerialPortLoad.Close()
            End If

            Return 0
        Catch ex As Exception
            SS_Status.Items(0).Text = ex.Message
            Return -1
        End Try

    End Function

    '========================================||
    '||    Send Serial Data
    '||------------------------------------------------------------------
    '|| Purpose:
    '||    Send a string command to the product.
    '|| Parameters:  sData - String - Data to send to the product
    '||              ostatus - StatusStrip - Product reference connection
    '||                                      status bar
    '||------------------------------------------------------------------
    '|| Returns:
    '||    SendSerialData - boolean - Indicates send success
    '========================================
    Public Function SendSerialData(ByVal sData As String, ByRef ostatus As StatusStrip) As Boolean

        Dim nOut As Integer = 0             'Initialize output character bytes
        Dim k As Integer = 0                'Initialize character count

        Try

            ' The port is closed and reopened at 9600 baud on every send, and the result is not
            ' checked. If the port is not open afterward, the discard below throws and the send is
            ' reported as "Port error".
            OpenSerialForSerialCommands()

            ' Stale input is dropped so that the following receive call sees only the reply to
            ' this command.
            SerialPortLoad.DiscardInBuffer()
            SerialPortLoad.DiscardOutBuffer()

            Try
                k = 0
                While (k < sData.Length)                                                'Go through data string HEX characters
                    ' Each pair of hex digits is one byte, so "1B41" sends 0x1B and then 0x41. An
                    ' odd-length string throws on the last Substring after the earlier bytes have
                    ' already gone out, and this is reported as "Write Failed".
                    nOut = Val("&h" & sData.Substring(k, 2))                            'Convert HEX string to decimal value
                    SerialPortLoad.Write(Chr(nOut))                                     'Send character to product serial line
                    k = k + 2
                End While
            Catch ex As Exception
                ostatus.Items(0).Text = "Write Failed: " & ex.Message
                ostatus.Refresh()
                Return False
            End Try


        Catch ex As Exception
            ostatus.Items(0).Text = "Port error: " & ex.Message
            ostatus.Refresh()
            Return False
        End Try

        Return True

    End Function
    '========================================||
    '||    Send ASCII Serial Data
    '||------------------------------------------------------------------
    '|| Purpose:
    '||    Send a ASCII string data to loader.
    '||------------------------------------------------------------------
    '|| Parameters:
    '||    sData - String - ASCII string to send.
    '||    ostatus - StatusStrip - Display status
    '||    nBaudRate - Integer - Baud rate default is 9600
    '||------------------------------------------------------------------
    '|| Returns:
    '||    SendASCIISerialData - Boolean - Indicates send success
    '========================================
    Public Function SendASCIISerialData(ByVal sData As String, ByRef ostatus As StatusStrip, Optional ByVal nBaudRate As Integer = 9600) As Boolean

        Dim k As Integer = 0                'Initialize character count

        Try
            ' An empty sData still reopens the port and returns True without sending anything.
            OpenSerialForSerialCommands(nBaudRate)

            SerialPortLoad.DiscardInBuffer()
            SerialPortLoad.DiscardOutBuffer()

            Try
                k = 0
                While (k < sData.Length)                                                'Go through data string characters
                    ' Each character goes out in its own Write, encoded with code page 1252 at
                    ' nBaudRate.
                    SerialPortLoad.Write(sData.Substring(k, 1))                         'Send character to product serial line
                    k = k + 1
                End While
            Catch ex As Exception
                ostatus.Items(0).Text = "Write Failed: " & ex.Message
                ostatus.Refresh()
                Return False
            End Try


        Catch ex As Exception
            ostatus.Items(0).Text = "Port error: " & ex.Message
            ostatus.Refresh()
            Return False
        End Try

        Return True

    End Function

    '========================================||
    '||    Receive Serial ASCII Response
    '||------------------------------------------------------------------
    '|| Purpose:
    '||    Receive a string value from a host.
    '|| Parameters:  sStatus - String - Status display text
    '||              ostatus - StatusStrip - Host connection status area
    '||------------------------------------------------------------------
    '|| Returns:
    '||    Receive_ASCII_Serial_Response - String - Host string response
    '========================================
    Public Function Receive_ASCII_Serial_Response(ByVal sStatus As String, _
                                                  ByRef ostatus As StatusStrip) As String
        Dim nIn As Integer = 0              'Initialize input character bytes
        Dim sIn As String = ""              'Initialize input string
        Dim sResponse As String = ""        'Initialize input response
        Dim dtStartTime As DateTime = Now   'Timeout start timer

        ostatus.Items(0).Text = sStatus                         'Display status
        Try

            ' The port must be open. On a closed port BytesToRead throws, and the call returns ""
            ' with "Read Failed" in the status bar.
            While (SerialPortLoad.BytesToRead = 0)              'Check for first character
                ostatus.Items(0).Text = sStatus                 'Display status
                ostatus.Refresh()
                ' The wait for the first byte lasts a little over 10 seconds and spins on the UI
                ' thread, with Refresh keeping the status text painted. A timeout returns "", the
                ' same as an empty reply or a read error.
                If (DateDiff(DateInterval.Second, dtStartTime, Now) > 10) Then       'timeout check
                    ostatus.Items(0).Text = "Read Timeout."     'Timeout status
                    ostatus.Refresh()                           'Refresh status strip
                    Return ""                                   'Return empty string
                End If
            End While
            ostatus.Items(0).Text = ""
            ostatus.Refresh()                                  'Refresh serial status strip

            'Store byte information coming from the product
            While (SerialPortLoad.BytesToRead > 0)
                nIn = SerialPortLoad.ReadByte                                               'Store input character byte

                ' Printable ASCII is kept, and CR becomes CrLf while LF and NUL are dropped, so a
                ' CR LF pair from the device yields one line break.
                If (nIn >= 32) And (nIn <= 126) Then        'Check for ascii characters
                    sIn = Chr(nIn)                          'Its is ascii char so convert it
                    sResponse = sResponse & sIn             'Append to response string
                ElseIf (nIn = 10) Or (nIn = 0) Then         'Ignore LF or NULL characters
                ElseIf (nIn = 13) Then                      'Check for Carriage Returns <CR>
                    sResponse = sResponse & ControlChars.CrLf    'Append CR LF
                ElseIf (nIn = XON) Or (nIn = XOFF) Then     'Ignore 17 and 19 characters
                Else
                    ' Any other byte is shown as bracketed two-digit hex, so byte 7 becomes "[07]
                    ' " and 127 becomes "[7F] ".
                    sIn = Hex(nIn)                              'Ternerw HEX
                    If (sIn.Length = 1) Then                    'Adjust Hex result for spacing
                        sResponse = sResponse & "[0" & sIn & "] "
                    Else
                        sResponse = sResponse & "[" & sIn & "] "
                    End If


                End If

                ' A reply ends when no further byte arrives within about one second of the last
                ' one, so a device pause of a second or more splits one reply across two calls.
                dtStartTime = Now                           'Set start time of last response bype
                While (SerialPortLoad.BytesToRead = 0)      'Check if there are still bytes to read
                    If DateDiff(DateInterval.Second, dtStartTime, Now) >= 1 Then       'Wait for one second timeout maximum
                        Exit While
                    End If
                End While
            End While

            ostatus.Items(0).Text = ""                      'Reset status display
            Return sResponse                                'Display response
        Catch ex As Exception
            ostatus.Items(0).Text = "Read Failed: " & ex.Message
            ostatus.Refresh()
        End Try

        ' This line is reached only after an exception.
        Return ""
    End Function

    '========================================||
    '||    Receive Serial Data Response
    '||------------------------------------------------------------------
    '|| Purpose:
    '||    Receive serial data from current load module.
    '|| Parameters:  nAsciiResp - boolean - 
    '||                  True - ascii response
    '||                  False - Hex Response
    '||              sStatus - status loading message
    '||              ostatus - status bar to show progress
    '||------------------------------------------------------------------
    '|| Returns:
    '||    Receive_ASCII_Serial_Data - String - data in hex format
    '========================================
    Public Function Receive_ASCII_Serial_Data(ByVal nAsciiResp As Boolean, _
                                              ByVal sStatus As String, _
                                              ByRef ostatus As StatusStrip) As String
        Dim nIn As Integer = 0              'Initialize input character bytes
        Dim k As Integer = 0
        Dim sIn As String = ""              'Initialize input string
        Dim sResponse As String = ""        'Initialize input response
        Dim dtStartTime As DateTime = Now   'Timeout start timer

        ostatus.Items(0).Text = sStatus                         'Display status
        Try
            While (SerialPortLoad.BytesToRead = 0)              'Check for first character
                ostatus.Items(0).Text = sStatus                 'Display status
                ostatus.Refresh()
                If (DateDiff(DateInterval.Second, dtStartTime, Now) > 10) Then       'timeout check
                    ostatus.Items(0).Text = "Read Timeout."     'Timeout status
                    ostatus.Refresh()                           'Refresh status strip
                    Return ""                                   'Return empty string
                End If
            End While

            'Store byte information coming from the product
            While (SerialPortLoad.BytesToRead > 0)
                nIn = SerialPortLoad.ReadByte                                               'Store input character byte
                ' The first two bytes (k of 0 and 1) are always written as hex, even in ASCII
                ' mode, and 127 counts as printable here but not in Receive_ASCII_Serial_Response.
                ' For example, bytes 02 05 48 49 in ASCII mode give "02 05 HI".
                If (nAsciiResp = True) And (nIn >= 32) And (nIn <= 127) And (k > 1) Then 'Check for ascii characters
                    sIn = Chr(nIn)                          'Its is ascii char so convert it
                    sResponse = sResponse & sIn             'Append to response string
                Else
                    ' Every byte not kept as text becomes two hex digits plus a space, so bytes 6
                    ' and 65 in hex mode give "06 41 ".
                    sIn = Hex(nIn)                          'Ternerw HEX
                    If (sIn.Length = 1) Then                'Adjust Hex result for spacing
                        sResponse = sResponse & "0" & sIn & " "
                    Else
                        sResponse = sResponse & sIn & " "
                    End If
                End If
                ' k counts every byte received in this call, including those shown as hex.
                k = k + 1
                dtStartTime = Now                           'Set start time of last response bype
                While (SerialPortLoad.BytesToRead = 0)      'Check if there are still bytes to read
                    If DateDiff(DateInterval.Second, dtStartTime, Now) >= 1 Then       'Wait for one second timeout maximum
                        Exit While
                    End If
                End While
            End While

            ostatus.Items(0).Text = ""                      'Reset status display
            Return sResponse                                'Display response
        Catch ex As Exception
            ostatus.Items(0).Text = "Read Failed: " & ex.Message
            ostatus.Refresh()
        End Try

        Return ""
    End Function


End Class
