''' <summary>
''' Device stand-in (not a device): plays one family of the devices LanneVo loads, on the device
''' side of the stand-in serial line (/dev/ttyUSB91, or $DEVICE_PORT). It answers only from what it
''' receives (checksums checked, bytes counted and stored) and prints what it got.
''' Usage: Device.exe FAMILY [IDENTITY]
'''   record [ID]   Intel-hex record boot loader (dsPIC / PIC24 / PIC18); ";ID" verification
'''   cc8531        audio boot loader: "spib V..." answered READY, then the record loader
'''   ti [CAPACITY] DSP boot loader (TMS320C5535 / ADSP-21479 / ADSP-21489): "ml SIZE" or "bl SIZE",
'''                 16-byte blocks, 16-bit checksum; a SIZE over CAPACITY is answered with 4199
'''   fpga ID       HD-18 video board console (FPGA): "CMD>", identity ID on "I", "L", S-records,
'''                 flash commit dialogue after S9 (Y, password, flash updated)
'''   video ID      video board console answering E0 (FPGA_V2, FPGA_V passthrough, UXHD tunnel,
'''                 CCU CAT-5 / wireless): identity ID on "V", "l", "W...", "L", S-records, "U...", "p"
'''   fiber ID      CCU fiber video board (FPGA_V4): identity ID on "V", S-records paced with XOFF/XON
'''   visca MODEL   VISCA camera: commands acknowledged and completed, version inquiries answered with
'''                 MODEL, serial load query and mode; pixel correction only on an HD18 model;
'''                 text lines echoed
'''   gp_mh322      camera module of the PowerVIEW HD-22 / HD-30: Sanyo frames (80/A0 ... FF) and
'''                 Panasonic STX...ETX text commands; flash image 40000..EFFFB (FF where unwritten)
'''                 written from %WFZ run-length data, %RFS answered with its sum; EEPROM writes stored
''' </summary>
Module Device

    Private Port As IO.Ports.SerialPort

    Sub Main(ByVal args() As String)
        Dim family As String = args(0).ToLower()
        Dim identity As String = If(args.Length > 1, args(1), "")
        Port = New IO.Ports.SerialPort(If(Environment.GetEnvironmentVariable("DEVICE_PORT"), "/dev/ttyUSB91"), 9600)
        Port.Encoding = Text.Encoding.GetEncoding(28591)
        Port.Open()
        Port.DiscardInBuffer()
        Console.WriteLine("ready " & family)
        Select Case family
            Case "record"
                RecordLoader(identity)
            Case "cc8531"
                Dim request As String = ReadLine()
                Console.WriteLine("request " & request)
                If request.StartsWith("spib V") Then
                    Reply(Text.Encoding.ASCII.GetBytes("spib READY" & vbCrLf))
                    Port.BaudRate = 19200
                    RecordLoader(identity)
                End If
            Case "ti"
                DspLoader(If(identity = "", Integer.MaxValue, CInt(identity)))
            Case "fpga", "video", "fiber"
                VideoConsole(family, identity)
            Case "visca"
                ViscaCamera(identity)
            Case "gp_mh322"
                CameraModule()
            Case Else
                Console.WriteLine("unknown family " & family)
        End Select
    End Sub

    ''' <summary>Reads up to a CR; LF bytes are skipped.</summary>
    Function ReadLine() As String
        Dim line As New Text.StringBuilder
        Do
            Dim b As Integer = Port.ReadByte()
            If b = 13 Then Return line.ToString()
            If b <> 10 Then line.Append(ChrW(b))
        Loop
    End Function

    ''' <summary>Each reply goes out in one write.</summary>
    Sub Reply(ByVal ParamArray bytes() As Byte)
        Port.Write(bytes, 0, bytes.Length)
    End Sub

    Function HexBytes(ByVal text As String) As Byte()
        If text.Length Mod 2 <> 0 OrElse Not text.All(Function(c) Uri.IsHexDigit(c)) Then Return Nothing
        Return Enumerable.Range(0, text.Length \ 2).Select(Function(i) Convert.ToByte(text.Substring(i * 2, 2), 16)).ToArray()
    End Function

    Sub RecordLoader(ByVal identity As String)
        Dim records As Integer = 0
        Dim dataBytes As Integer = 0
        Do
            Dim line As String = ReadLine().Trim()
            If line.StartsWith(":") Then
                Dim record As Byte() = HexBytes(line.Substring(1))
                If record Is Nothing OrElse record.Length < 5 OrElse record(0) <> record.Length - 5 OrElse record.Sum(Function(b) CInt(b)) Mod 256 <> 0 Then
                    Console.WriteLine("refused " & line)
                    Reply(&H15)
                Else
                    records += 1
                    dataBytes += record(0)
                    Reply(6)
                    If record(3) = 1 Then Console.WriteLine("loaded {0} records, {1} data bytes", records, dataBytes)
                End If
            ElseIf line.StartsWith("#Serial_Load") Then
                Console.WriteLine("speed change to 57600")
                Reply(27)
                Port.BaudRate = 57600
            ElseIf line.StartsWith(";") Then
                Console.WriteLine("directive " & line)
                If identity <> "" AndAlso line.Substring(1) = identity Then
                    Reply(&H13, &H16, 6, &H11)
                Else
                    Reply(6)
                End If
            Else
                Console.WriteLine("refused " & line)
                Reply(&H15)
            End If
        Loop
    End Sub

    Sub DspLoader(ByVal capacity As Integer)
        Dim request As String = ReadLine().Trim()
        Console.WriteLine("request " & request)
        Dim size As Integer = CInt(request.Split(" "c)(1))
        If size > capacity Then
            Reply(Text.Encoding.ASCII.GetBytes(vbCrLf & "4199 Image size " & size & " over " & capacity & vbCrLf & ">"))
            Return
        End If
        Reply(Text.Encoding.ASCII.GetBytes("READY" & vbCrLf))
        Dim sum As Integer = 0
        Dim received As Integer = 0
        Do While received < size
            For n = 1 To Math.Min(16, size - received)
                sum += Port.ReadByte()
                received += 1
            Next
            Reply(6)
        Loop
        Dim checksum As Integer = Port.ReadByte() << 8
        checksum = checksum Or Port.ReadByte()
        Console.WriteLine("received {0} bytes, sum {1:X4}, checksum {2:X4}", received, sum And &HFFFF, checksum)
        If ((sum + checksum) And &HFFFF) = 0 Then
            Reply(6)
            Threading.Thread.Sleep(500)
            Console.WriteLine("installed")
            Reply(6)
        Else
            Console.WriteLine("checksum mismatch")
            Reply(&H15)
        End If
    End Sub

    ''' <summary>A console message ends at a CR or after 200 ms of silence.</summary>
    Function ReadMessage() As String
        Dim message As New Text.StringBuilder
        Do
            Try
                Dim b As Integer = Port.ReadByte()
                If b = 13 Then Exit Do
                If b <> 10 Then message.Append(ChrW(b))
                Port.ReadTimeout = 200
            Catch ex As TimeoutException
                Exit Do
            End Try
        Loop
        Port.ReadTimeout = -1
        Return message.ToString()
    End Function

    Sub ReplyText(ByVal message As String)
        Reply(Text.Encoding.ASCII.GetBytes(message & vbCrLf))
    End Sub

    Sub VideoConsole(ByVal family As String, ByVal identity As String)
        Dim pending As String = ""
        Dim records As Integer = 0
        Dim dataBytes As Integer = 0
        Do
            Dim message As String = ReadMessage()
            If message = "" AndAlso pending = "" Then ReplyText("CMD>")
            pending &= message
            Do While pending.Length > 0
                If pending.StartsWith("LGOOD") Then
                    Console.WriteLine("section LGOOD")
                    pending = pending.Substring(5)
                ElseIf pending.StartsWith("S") AndAlso pending.Length > 1 AndAlso Char.IsDigit(pending(1)) Then
                    If pending.Length < 4 Then Exit Do
                    Dim recordLength As Integer = 4 + 2 * Convert.ToInt32(pending.Substring(2, 2), 16)
                    If pending.Length < recordLength Then Exit Do
                    Dim record As String = pending.Substring(0, recordLength)
                    pending = pending.Substring(recordLength)
                    Dim bytes As Byte() = HexBytes(record.Substring(2))
                    If bytes Is Nothing OrElse bytes.Sum(Function(b) CInt(b)) Mod 256 <> 255 Then
                        Console.WriteLine("refused " & record)
                        ReplyText("E4")
                        Continue Do
                    End If
                    records += 1
                    If "123".Contains(record(1)) Then dataBytes += bytes.Length - 3 - AscW(record(1)) + AscW("0")
                    If family = "fiber" Then
                        Reply(&H13)
                        Threading.Thread.Sleep(20)
                        Reply(&H11)
                    End If
                    If "789".Contains(record(1)) Then
                        Console.WriteLine("accepted {0} S records, {1} data bytes", records, dataBytes)
                        If family = "fpga" Then ReplyText("ENTER Y TO SAVE TO FLASH")
                        If family = "video" Then ReplyText("E0")
                    ElseIf family <> "fiber" Then
                        ReplyText("GetNextRecord(CR)")
                    End If
                Else
                    Console.WriteLine("command " & pending)
                    Select Case pending
                        Case "I"
                            ReplyText(identity & vbCrLf & "CMD>")
                        Case "V"
                            ReplyText(identity)
                        Case "L"
                            ReplyText("UPDATE RECORD" & vbCrLf & "GetNextRecord(CR)")
                        Case "l", "p"
                            ReplyText("E0")
                        Case "Y"
                            ReplyText("ENTER PASSWORD")
                        Case "GOOD"
                            ReplyText("FLASH UPDATING -- PLEASE WAIT")
                            Threading.Thread.Sleep(5000)
                            Console.WriteLine("flash updated")
                            ReplyText("FLASH UPDATED SUCCESSFULLY")
                        Case Else
                            If pending.StartsWith("W") OrElse pending.StartsWith("U") Then
                                ReplyText("E0")
                            End If
                    End Select
                    pending = ""
                End If
            Loop
        Loop
    End Sub

    Sub ViscaCamera(ByVal model As String)
        Do
            Dim first As Integer = Port.ReadByte()
            If first >= &H80 AndAlso first <> &HFF Then
                Dim packet As New List(Of Byte) From {CByte(first)}
                Do
                    packet.Add(CByte(Port.ReadByte()))
                Loop Until packet.Last() = &HFF
                Dim shown As String = String.Join(" ", packet.Select(Function(b) b.ToString("X2")))
                Console.WriteLine("packet " & shown)
                If packet.Count = 5 AndAlso shown.EndsWith("09 00 02 FF") Then
                    Dim version As New List(Of Byte) From {&H90, &H50}
                    version.AddRange(Text.Encoding.ASCII.GetBytes(model & " V1.0"))
                    version.Add(&HFF)
                    Reply(version.ToArray())
                ElseIf shown = "89 09 08 00 FF" Then
                    Reply(&H90, &H50, 3, &HFF)
                ElseIf packet.Count > 3 AndAlso packet(1) = 1 AndAlso packet(2) = 8 AndAlso (packet(3) = 4 OrElse packet(3) = 2) AndAlso packet(0) = &H81 Then
                    If model.ToUpper().Contains("HD18") Then
                        Reply(&H90, &H41, &HFF)
                        Threading.Thread.Sleep(1000)
                        Console.WriteLine("pixel correction done")
                        Reply(&H90, &H51, &HFF)
                    Else
                        Reply(&H90, &H61, &H41, &HFF)
                    End If
                ElseIf packet.Count > 3 AndAlso packet(1) = 1 Then
                    Reply(&H90, &H41, &HFF, &H90, &H51, &HFF)
                Else
                    Reply(&H90, &H60, 2, &HFF)
                End If
            ElseIf first <> 10 Then
                Dim line As String = If(first = 13, "", ChrW(first) & ReadLine())
                Console.WriteLine("text " & line)
                Reply(Text.Encoding.ASCII.GetBytes(line & vbCr))
            End If
        Loop
    End Sub

    Private ReadOnly Flash(&HEFFFB) As Byte
    Private ReadOnly EEProm(&HFFFF) As Byte

    Sub CameraModule()
        For n = 0 To Flash.Length - 1
            Flash(n) = &HFF
        Next
        Do
            Dim first As Integer = Port.ReadByte()
            Dim frame As New List(Of Byte)
            If first = 2 Then
                Do
                    Dim b As Integer = Port.ReadByte()
                    If b = 3 Then Exit Do
                    frame.Add(CByte(b))
                Loop
                Dim answer As String = PanasonicCommand(frame.ToArray())
                Reply(New Byte() {2}.Concat(Text.Encoding.ASCII.GetBytes(answer)).Concat({CByte(3)}).ToArray())
            ElseIf first >= &H80 AndAlso first <> &HFF Then
                frame.Add(CByte(first))
                Do
                    frame.Add(CByte(Port.ReadByte()))
                Loop Until frame.Last() = &HFF
                Reply(SanyoCommand(frame.ToArray()))
            End If
        Loop
    End Sub

    ''' <summary>Sanyo frame: header, fields, checksum (two's complement of the sum, 7 bits), FF.</summary>
    Function SanyoCommand(ByVal frame As Byte()) As Byte()
        Dim shown As String = String.Join(" ", frame.Select(Function(b) b.ToString("X2")))
        Dim sum As Integer = frame.Take(frame.Length - 2).Sum(Function(b) CInt(b))
        If (((sum And &HFF) Xor &HFF) + 1 And &H7F) <> frame(frame.Length - 2) Then
            Console.WriteLine("sanyo refused " & shown)
            Return {&HC0, &HFB}
        End If
        Console.WriteLine("sanyo " & shown)
        If frame.Length < 9 Then Return {&HC0, &HFA}
        Dim address As Integer = CInt(frame(3)) << 12 Or CInt(frame(4)) << 8 Or CInt(frame(5)) << 4 Or frame(6)
        If frame(0) = &HA0 AndAlso frame.Length = 11 Then
            EEProm(address) = CByte(CInt(frame(7)) << 4 Or frame(8))
            Console.WriteLine("eeprom {0:X4} = {1:X2}", address, EEProm(address))
            Return {&HC0, &HFA}
        End If
        Return {&HC0, CByte(EEProm(address) >> 4), CByte(EEProm(address) And 15), &HFA}
    End Function

    Function PanasonicCommand(ByVal frame As Byte()) As String
        Dim fields As String() = Text.Encoding.GetEncoding(28591).GetString(frame).Split(":"c)
        Dim command As String = fields(0)
        If command = "%WFZ" Then Return WriteFlashFrame(frame)
        Console.WriteLine("panasonic " & Text.Encoding.GetEncoding(28591).GetString(frame))
        Select Case command
            Case "%EF"
                Dim block As Integer = Convert.ToInt32(fields(1), 16)
                For n = block To Math.Min(block + &HFFFF, Flash.Length - 1)
                    Flash(n) = &HFF
                Next
            Case "%RFS"
                Dim sum As Integer = 0
                For n = &H40000 To &HEFFFB
                    sum += Flash(n)
                Next
                Console.WriteLine("flash sum {0:X8}", sum)
                Return "%RFS:" & sum.ToString("X8")
            Case "%WE"
                Dim data As Integer = Convert.ToInt32(fields(3), 16)
                If (data Xor &HAA) <> Convert.ToInt32(fields(4), 16) Then Return "%WE:NG"
                EEProm(Convert.ToInt32(fields(1), 16)) = CByte(data)
                Console.WriteLine("eeprom {0} = {1:X2}", fields(1), data)
            Case "%RE"
                Return "%RE:" & EEProm(Convert.ToInt32(fields(1), 16)).ToString("X2")
        End Select
        Return command & ":OK"
    End Function

    ''' <summary>%WFZ:address:size:data:xor - data run-length coded ($ byte count) with # escapes.</summary>
    Function WriteFlashFrame(ByVal frame As Byte()) As String
        Dim header As String = Text.Encoding.ASCII.GetString(frame, 0, 17)
        Dim address As Integer = Convert.ToInt32(header.Substring(5, 6), 16)
        Dim size As Integer = Convert.ToInt32(header.Substring(12, 4), 16)
        Dim coded As Byte() = frame.Skip(17).Take(frame.Length - 20).ToArray()
        Dim check As Byte = &HAA
        For Each b In coded
            check = check Xor b
        Next
        If check <> Convert.ToInt32(Text.Encoding.ASCII.GetString(frame, frame.Length - 2, 2), 16) Then
            Console.WriteLine("flash frame refused at {0:X6}", address)
            Return "%WFZ:NG"
        End If
        Dim data As New List(Of Byte)
        Dim escapes As String = "23" & "6ACESTj"
        Dim values As Byte() = {2, 3, 6, 17, 19, 21, 35, 36, 58}
        Dim index As Integer = 0
        Dim nextByte = Function() As Byte
                           Dim b As Byte = coded(index)
                           index += 1
                           If b <> 35 Then Return b
                           index += 1
                           Return values(escapes.IndexOf(ChrW(coded(index - 1))))
                       End Function
        Do While index < coded.Length
            If coded(index) = 36 Then
                index += 1
                Dim value As Byte = nextByte()
                Dim count As Byte = nextByte()
                data.AddRange(Enumerable.Repeat(value, count))
            Else
                data.Add(nextByte())
            End If
        Loop
        If data.Count <> size Then
            Console.WriteLine("flash frame size {0} of {1} at {2:X6}", data.Count, size, address)
            Return "%WFZ:NG"
        End If
        data.CopyTo(Flash, address)
        Console.WriteLine("flash wrote {0} bytes at {1:X6}", size, address)
        Return "%WFZ:OK"
    End Function

End Module
