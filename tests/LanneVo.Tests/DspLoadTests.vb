''' <summary>
''' The DSP loads of the microphones (TMS320C5535) and of the mixer and AudioBRIDGE (ADSP-21479 /
''' ADSP-21489), with the DSP boot loader stand-in on the line.
''' </summary>
Public Class DspLoadTests

    ''' <summary>
    ''' The bytes follow (i × 7) And 255: 0, 7, 14, … 252, then 3 at i = 37. The image is
    ''' deterministic and not constant.
    ''' </summary>
    Private Function WriteImage(ByVal name As String, ByVal size As Integer) As String
        Dim path = LoadFilePath(name)
        IO.File.WriteAllBytes(path, Enumerable.Range(0, size).Select(Function(i) CByte((i * 7) And 255)).ToArray())
        Return path
    End Function

    <Fact>
    Public Sub AMicrophoneImageIsSentInBlocksWithItsChecksumAndInstalled()
        SelectLoadFile("CeilingMIC", WriteImage("ceilingmic_2.bin", 1000))
        Using device As New DeviceStandIn("ti")
            Assert.Equal("Firmware Load and Install Successful", RunLoad())
            ' The microphone request uses "ml" with the size in bytes, and the device must receive
            ' exactly that many bytes.
            Assert.True(device.Printed("request ml 1000"))
            Assert.True(device.Printed("received 1000 bytes"))
            Assert.True(device.Printed("installed"))
        End Using
    End Sub

    <Fact>
    Public Sub AMixerImageIsRequestedWithBlAndAnImageTooLargeIsRefused()
        SelectLoadFile("EasyUSB Mixer/Amp", WriteImage("mixamp_3.ldr", 300))
        Using device As New DeviceStandIn("ti")
            Assert.Equal("Firmware Load and Install Successful", RunLoad())
            Assert.True(device.Printed("request bl 300"))
        End Using
        Using device As New DeviceStandIn("ti", "200")
            Assert.StartsWith("EasyUSB Mixer/Amp Load failed. 4199", RunLoad())
        End Using
    End Sub

    <Fact>
    Public Sub AChecksumTheDeviceRejectsFailsTheLoad()
        Dim main = TheProgram.Main()
        SelectLoadFile("EasyUSB AudioBRIDGE", WriteImage("audiobridge_1.ldr", 400))
        Using device As New DeviceStandIn("ti")
            ' Start is clicked directly instead of through RunLoad, so the test can act while the
            ' load is running.
            Click(main.BtnStart)
            ' The stray byte is sent only after the device has asked for the image, so it lands
            ' ahead of the image data.
            WaitUntil(Function() device.Printed("request bl 400"))
            ' line noise: one stray byte reaches the device ahead of the image
            Using line As New IO.FileStream(ProgramPort, IO.FileMode.Open, IO.FileAccess.Write)
                line.WriteByte(0)
            End Using
            ' The load is over once the button reads "Start" again and the options group is
            ' enabled.
            WaitUntil(Function() OnUi(Function() main.BtnStart.Text = "Start" AndAlso main.GroupBox1.Enabled), 60)
            Assert.Equal("Write Firmware checksum failed", Status())
            Assert.True(device.Printed("checksum mismatch"))
        End Using
    End Sub

End Class
