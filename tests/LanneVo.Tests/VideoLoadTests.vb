''' <summary>
''' The video board loads: FPGA and FPGA_V2 (HD-18 class boards), FPGA_V passthrough, FPGA_V1 UXHD
''' tunnel, FPGA_V3 CCU CAT-5 and FPGA_V4 CCU fiber, with the video console stand-ins.
''' </summary>
Public Class VideoLoadTests

    ''' <summary>A *.flash file: the lines before, an S0 header naming the image, 3 S3 data records, S9, the lines after.</summary>
    Private Shared Function WriteFlashFile(ByVal name As String, ByVal header As String, ByVal before As String(), ByVal after As String()) As String
        Dim lines As New List(Of String)(before)
        ' The S0 record carries the header text as its data, with a 2-byte address of 0.
        lines.Add(SRecord(0, 0, Text.Encoding.ASCII.GetBytes(header)))
        For n = 0 To 2
            ' There are three 16-byte S3 records at &H8000, &H8010 and &H8020, with data n to
            ' n+15. That is 48 data bytes, and with S0 and S9 it makes the "5 S records" the
            ' device reports.
            lines.Add(SRecord(3, &H8000 + n * 16, Enumerable.Range(n, 16).Select(Function(i) CByte(i)).ToArray()))
        Next
        ' This S9 has no data: count 3, address 0000, checksum 255-3=252, giving "S9030000FC".
        lines.Add(SRecord(9, 0, {}))
        lines.AddRange(after)
        Dim path = LoadFilePath(name)
        IO.File.WriteAllLines(path, lines)
        Return path
    End Function

    <Fact>
    Public Sub AnHd18BoardLoadCommitsTheFlashAndAFileForTheOtherBoardIsRefused()
        Dim main = TheProgram.Main()
        SelectLoadFile("ClearVIEW HD-18(Video)", WriteFlashFile("video_3P3.flash", "HD18_VIDEO_3P3", {}, {}))
        ' The header and file name carry 3P3, which matches the device identity given here.
        Using device As New DeviceStandIn("fpga", "HD18_VIDEO_3P3")
            Assert.Equal("Load Successful", RunLoad())
            Assert.True(device.Printed("accepted 5 S records, 48 data bytes"))
            Assert.True(device.Printed("flash updated"))
        End Using
        Using device As New DeviceStandIn("fpga", "HD18_VIDEO_1P8")
            ' Click is used instead of RunLoad because the refusal appears as a message box that
            ' has to be answered.
            Click(main.BtnStart)
            Assert.Contains("Hardware requires '*_1P8*.flash' version", Answer("verification Failed", "OK"))
        End Using
        ' Records garbled on the line: the board answers each with a transmission error.
        Dim garbled = WriteFlashFile("garbled_3P3.flash", "HD18_VIDEO_3P3", {}, {})
        ' The last two hex digits of every line, the checksum, get their low bit flipped, so
        ' "S9030000FC" becomes "S9030000FD". Every record, S0 and S9 included, then fails its
        ' checksum.
        IO.File.WriteAllLines(garbled, IO.File.ReadAllLines(garbled).Select(Function(l) l.Substring(0, l.Length - 2) & (Convert.ToInt32(l.Substring(l.Length - 2), 16) Xor 1).ToString("X2")))
        SelectLoadFile("ClearVIEW HD-18(Video)", garbled)
        Using device As New DeviceStandIn("fpga", "HD18_VIDEO_3P3")
            Assert.Equal("Load Failed", RunLoad())
            Assert.True(device.Printed("refused"))
            Assert.False(device.Printed("flash updated"))
        End Using
    End Sub

    <Fact>
    Public Sub AnHd19BoardLoadEndsWithTheFlashUpdateRecord()
        ' The "U0001" line after the S9 record is printed by the device as a command, so the
        ' program sends the trailing lines as well.
        SelectLoadFile("ClearVIEW HD-19(Video)", WriteFlashFile("hd19_3P3.flash", "HD19_VIDEO_3P3", {}, {"U0001"}))
        Using device As New DeviceStandIn("video", "HD19_VIDEO_3P3")
            Assert.Equal("Load Successful", RunLoad())
            Assert.True(device.Printed("accepted 5 S records"))
            Assert.True(device.Printed("command U0001"))
        End Using
    End Sub

    <Fact>
    Public Sub APassthroughLoadSelectsTheFlashDeviceAndAWrongIdentityFails()
        Dim main = TheProgram.Main()
        ' "W1" comes before the records and "U0001" after them, and both reach the device as
        ' commands.
        SelectLoadFile("ProductionVIEW HD-MV(Video)", WriteFlashFile("hdmv.flash", "HD_MV_VIDEO", {"W1"}, {"U0001"}))
        Using device As New DeviceStandIn("video", "HD_MV_V1.2")
            Assert.Equal("Load Successful", RunLoad())
            Assert.True(device.Printed("command W1"))
            Assert.True(device.Printed("accepted 5 S records"))
        End Using
        ' A device identity of "ZOOMSHOT_V1" ends in a communication failure message box instead
        ' of a load.
        Using device As New DeviceStandIn("video", "ZOOMSHOT_V1")
            Click(main.BtnStart)
            Answer("Device communication failed", "OK")
        End Using
    End Sub

    <Fact>
    Public Sub AUxhdLoadGoesThroughTheTunnel()
        SelectLoadFile("UXHD CrossPoint(Video)", WriteFlashFile("uxhd.flash", "UXHD_VIDEO", {}, {"U0001"}))
        Using device As New DeviceStandIn("video", "UXHD_V3")
            Assert.Equal("Load Successful", RunLoad())
            ' The file holds no "tunnel on" line, so the program sends this command itself before
            ' the records.
            Assert.True(device.Printed("command tunnel on"))
            Assert.True(device.Printed("accepted 5 S records"))
        End Using
    End Sub

    <Fact>
    Public Sub ACcuCat5LoadSendsTheMatchingSectionAndAWirelessBoardIsAMismatch()
        Dim main = TheProgram.Main()
        ' The lines before the records add a second S0 record with "CCU" and a "LGOOD" line. The
        ' device reports that line as the section it received.
        Dim path = WriteFlashFile("QCU_CCU_CAT5_T_V2.flash", "QCU_CCU_CAT5_T", {SRecord(0, 0, Text.Encoding.ASCII.GetBytes("CCU")), "LGOOD"}, {})
        SelectLoadFile("Quick-Connect CCU CAT-5(Video)", path)
        Using device As New DeviceStandIn("video", "QCU_CCU_CAT5_T_V2.0")
            ' This product reports success with this status text, not "Load Successful".
            Assert.Equal("( ) Video file loaded", RunLoad())
            Assert.True(device.Printed("section LGOOD"))
            Assert.True(device.Printed("accepted 5 S records, 48 data bytes"))
        End Using
        Using device As New DeviceStandIn("video", "QCU_CCU_WL_V1.0")
            ' A wireless identity fails through the status bar without a message box, so RunLoad
            ' can wait for the end.
            Assert.Equal("Failed. Video Load Mismatch, Load Failed", RunLoad())
        End Using
        Using device As New DeviceStandIn("video", "QCU_CCU_CAT5_REV_2_V1.0")
            ' Answer returns as soon as OK is pressed, so the test waits for Start and GroupBox1
            ' to come back before checking that no section was sent.
            Click(main.BtnStart)
            Answer("REV02 hardware requires QCU CAT5 REV02 firmware", "OK")
            WaitUntil(Function() OnUi(Function() main.BtnStart.Text = "Start" AndAlso main.GroupBox1.Enabled))
            Assert.False(device.Printed("section"))
        End Using
    End Sub

    <Fact>
    Public Sub ACcuFiberLoadIsPacedByTheBoard()
        SelectLoadFile("Quick Connect CCU FB(Video)", WriteFlashFile("QCU_CCU_FIBER_V1.flash", "QCU_CCU_WIRELESS_FIBER", {}, {}))
        Using device As New DeviceStandIn("fiber", "QCU_CCU_FIBER_V1.0")
            ' Assert.Equal compares case by case, and this product's success text has a lowercase
            ' "s".
            Assert.Equal("Load successful", RunLoad())
            ' The device's report is polled for up to 5 seconds because it may print after RunLoad
            ' has seen the status.
            WaitUntil(Function() device.Printed("accepted 5 S records, 48 data bytes"), 5)
        End Using
    End Sub

End Class
