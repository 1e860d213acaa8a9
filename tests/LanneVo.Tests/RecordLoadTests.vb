''' <summary>
''' Select Load File and the record load of the control, camera, motor and audio processors,
''' with the record-loader stand-in on the line.
''' </summary>
Public Class RecordLoadTests

    <Fact>
    Public Sub SelectLoadFileSavesTheFileAndAPic24LoadSendsEveryRecord()
        Dim main = TheProgram.Main()
        ' WriteHexFile takes the file name, the processor line and a record count.
        Dim path = WriteHexFile("camera_v2.hex", "PIC24HJ256GP206A", 20)
        SelectLoadFile("ZoomSHOT(Camera/Control)", path)
        Assert.Equal("camera_v2.hex", OnUi(Function() main.lblLoadFileName.Text))
        ' Selecting a load file saves its name into the product list file at once.
        Dim saved = IO.File.ReadAllText(IO.Path.Combine(UserDirectory, "LanneVo", "LanneVo_ProductInfo.xml"))
        Assert.Contains("<LoadFile>camera_v2.hex</LoadFile>", saved)
        Using device As New DeviceStandIn("record")
            Assert.Equal("Load Successful", RunLoad())
            Assert.Contains("100% Complete", OnUi(Function() main.Text))
            Assert.True(device.Printed("loaded 21 records, 320 data bytes"))
        End Using
    End Sub

    <Fact>
    Public Sub AFileForAnotherProcessorIsRefused()
        Dim main = TheProgram.Main()
        SelectLoadFile("TrackVIEW", WriteHexFile("motor.hex", "PIC18F67K22", 2))
        ' The file names another processor, so the label is cleared and Start stays disabled.
        Assert.Equal("Select Load Failed. No Processor match.", Status())
        Assert.Equal("", OnUi(Function() main.lblLoadFileName.Text))
        Assert.False(OnUi(Function() main.BtnStart.Enabled))
    End Sub

    <Fact>
    Public Sub ARecordTheDeviceRefusesIsResentAndThenTheLoadFails()
        ' badRecord:=2 makes one record the device refuses. It is refused five times in all, and
        ' nothing is reported loaded.
        SelectLoadFile("ClearVIEW HD-20(Motor)", WriteHexFile("motor_bad.hex", "PIC18F67K22", 5, badRecord:=2))
        Using device As New DeviceStandIn("record")
            Assert.StartsWith("Load Failed", RunLoad())
            Assert.Equal(5, device.Output().Count(Function(l) l.StartsWith("refused")))
            Assert.False(device.Printed("loaded"))
        End Using
    End Sub

    <Fact>
    Public Sub AMotorThatDoesNotConfirmItsLoadTypeIsRefused()
        TheProgram.Main()
        ' The row belongs to the shared product table, so Finally resets LoadType for the other
        ' tests.
        Dim row = ProductRow("ClearVIEW HD-20(Motor)")
        Try
            row("LoadType") = "HD20"
            SelectLoadFile("ClearVIEW HD-20(Motor)", WriteHexFile("motor_HD20.hex", "HD20 PIC18F67K22", 2))
            Using device As New DeviceStandIn("record", "HD30")
                Assert.Equal("Load Failed: Requested load file not compatible.", RunLoad())
                Assert.True(device.Printed("directive ;HD20"))
                Assert.False(device.Printed("loaded"))
            End Using
        Finally
            row("LoadType") = ""
        End Try
    End Sub

    <Fact>
    Public Sub ALowMemoryProductRefusesAFirstVersionFile()
        Dim main = TheProgram.Main()
        Dim row = ProductRow("AutoPresenter")
        Try
            ' LowMemConvert is set only for this test and cleared in Finally.
            row("LowMemConvert") = "Y"
            SelectLoadFile("AutoPresenter", WriteHexFile("control_v01.hex", "DSPIC33FJ256GP710", 2))
            Click(main.BtnStart)
            Answer("not valid low memory load file", "OK")
            ' After the message, the form is given back with the options group enabled.
            WaitUntil(Function() OnUi(Function() main.GroupBox1.Enabled))
        Finally
            row("LowMemConvert") = ""
        End Try
    End Sub

    <Fact>
    Public Sub WithNoDeviceOnTheLineTheLoadEndsInATimeout()
        SelectLoadFile("AutoPresenter", WriteHexFile("control.hex", "DSPIC33FJ256GP710", 2))
        Assert.Equal("Load Failed: Device communication timeout", RunLoad())
    End Sub

    <Fact>
    Public Sub AnAudioLoadAsksForItsVersionThenLoadsTheRecords()
        Dim main = TheProgram.Main()
        Dim path = WriteHexFile("belt_V1.2.3.hex", "CC8531", 8)
        SelectLoadFile("EasyTalk Wireless Belt Pack(Audio)", path)
        Using device As New DeviceStandIn("cc8531")
            Assert.Equal("Load Successful", RunLoad())
            ' The version requested is taken from the file name: belt_V1.2.3.hex gives V1.2.3.
            ' belt_V1.hex gives V1, which is refused.
            Assert.True(device.Printed("request spib V1.2.3"))
            Assert.True(device.Printed("loaded 9 records, 128 data bytes"))
        End Using
        SelectLoadFile("EasyTalk Wireless Belt Pack(Audio)", WriteHexFile("belt_V1.hex", "CC8531", 1))
        Click(main.BtnStart)
        Assert.Equal("Invalid version number V1", Answer("Invalid version", "OK"))
    End Sub

    <Fact>
    Public Sub ExitDuringAPic24LoadWarnsAndCancelEndsTheLoad()
        Dim main = TheProgram.Main()
        ' 3000 records make the load long enough to interrupt.
        SelectLoadFile("ZoomSHOT(Camera/Control)", WriteHexFile("camera_big.hex", "PIC24HJ256GP206A", 3000))
        Using device As New DeviceStandIn("record")
            Click(main.BtnStart)
            ' The load is known to be running once Start reads Cancel and the progress bar has
            ' moved.
            WaitUntil(Function() OnUi(Function() main.BtnStart.Text = "Cancel" AndAlso main.PBLoadProgress.Value > 0))
            Click(main.ExitToolStripMenuItem)
            ' Answering No to the exit warning keeps the load going.
            Answer("Interrupting this product load", "No")
            Click(main.BtnStart)
            ' Answering No to the camera-power question also keeps the load going.
            Answer("camera power is not interrupted", "No")
            WaitUntil(Function() OnUi(Function() main.BtnStart.Enabled))
            Click(main.BtnStart)
            ' Only Yes here, followed by Yes to the interrupt warning, cancels the load.
            Answer("camera power is not interrupted", "Yes")
            Answer("Interrupting this product load", "Yes")
            WaitUntil(Function() OnUi(Function() main.BtnStart.Text = "Start"))
            Assert.Equal("Load Canceled", Status())
            Assert.False(device.Printed("loaded"))
        End Using
    End Sub

    <Fact>
    Public Sub TestModeAcceptsAFileWithoutProcessorLineAndMaxSpeedChangesTheLineSpeed()
        Dim main = TheProgram.Main()
        Dim headed = LoadFilePath("headed.hex")
        ' The headed file starts with a version line. The plain file starts with a data record and
        ' has its processor line after it; test mode must accept both.
        IO.File.WriteAllLines(headed, {"Version 2", "; DSPIC33FJ256GP710", ":00000001FF"})
        Dim path = LoadFilePath("plain.hex")
        IO.File.WriteAllLines(path, {":0400000001020304F2", "; DSPIC33FJ256GP710", ":00000001FF"})
        Try
            OnUi(Sub()
                     ' The flags are set on the UI thread and cleared in Finally, because the main
                     ' form is shared between tests.
                     main.bFactoryTestMode = True
                     main.bFactorySpeedOverride = True
                 End Sub)
            SelectLoadFile("TrackVIEW", headed)
            Assert.Equal("headed.hex", OnUi(Function() main.lblLoadFileName.Text))
            SelectLoadFile("TrackVIEW", path)
            Assert.Equal("plain.hex", OnUi(Function() main.lblLoadFileName.Text))
            Assert.Equal(Color.LightCyan, OnUi(Function() main.lblDate.BackColor))
            Using device As New DeviceStandIn("record")
                Assert.Equal("Load Successful", RunLoad())
                Assert.True(device.Printed("speed change to 57600"))
                Assert.True(device.Printed("loaded 2 records, 4 data bytes"))
            End Using
        Finally
            OnUi(Sub()
                     main.bFactoryTestMode = False
                     main.bFactorySpeedOverride = False
                 End Sub)
        End Try
    End Sub

End Class
