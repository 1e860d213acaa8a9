''' <summary>
''' The PowerVIEW HD-22 / HD-30 video camera module (GP_MH322): firmware (*.s) and definition (*.dft)
''' loads with the camera module stand-in. These loads wait on the program's fixed reset delays.
''' </summary>
Public Class CameraModuleLoadTests

    ''' <summary>S2 records of 16 bytes each at the given addresses, runs and escaped bytes included, then S8.</summary>
    Private Shared Function WriteFirmwareFile(ByVal name As String, ByVal addresses As Integer()) As String
        ' SRecord takes a record type, an address and the data bytes; the file starts with a type
        ' 0 record, then the S2 data records, then S8.
        Dim lines As New List(Of String) From {SRecord(0, 0, {})}
        For Each address In addresses
            ' Each record carries the same fixed bytes except the second to last, which is the low
            ' byte of its address (&H40010 gives &H10). This keeps the records distinct, so a byte
            ' in the wrong place changes the checksum.
            lines.Add(SRecord(2, address, {2, 3, 6, 17, 19, 21, 35, 36, 58, 0, 0, 0, 0, 0, CByte(address And 255), 255}))
        Next
        lines.Add(SRecord(8, 0, {}))
        Dim path = LoadFilePath(name)
        IO.File.WriteAllLines(path, lines)
        Return path
    End Function

    ''' <summary>
    ''' A Nothing firmware skips the firmware chooser, so only the definition file is set. The order
    ''' is the same as a user's: select the product, then the file buttons.
    ''' </summary>
    Private Shared Sub SetFiles(ByVal product As String, ByVal firmware As String, ByVal definition As String)
        Dim main = TheProgram.Main()
        SelectProduct(product)
        If firmware IsNot Nothing Then
            Click(main.btnSetLoadFileName)
            ChooseFile("Select Firmware Load file", firmware)
        End If
        Click(main.btnSetDefintionFileName)
        ChooseFile("Select Definition Load file", definition)
    End Sub

    <Fact>
    Public Sub FirmwareAndDefinitionAreLoadedAndTheFlashChecksumsMatch()
        Dim main = TheProgram.Main()
        ' The &H40200 record leaves a gap after &H4002F, so the flash sum covers unwritten bytes
        ' as well as data.
        Dim firmware = WriteFirmwareFile("hd22.s", {&H40000, &H40010, &H40020, &H40200})
        Dim definition = LoadFilePath("hd22.dft")
        ' A definition line is address,value; the second line has a third field, and the test
        ' expects it to be loaded anyway.
        IO.File.WriteAllLines(definition, {"0100,5A", "0101,A5,comment"})
        SetFiles("PowerVIEW HD-22(Video)", firmware, definition)
        Assert.Equal("hd22.s", OnUi(Function() main.lblLoadFileName.Text))
        Assert.Equal("hd22.dft", OnUi(Function() main.lblDefinitionFileName.Text))
        Dim expected As Integer = 0
        LanneVo.modGP_MH322API.CalculateBlockChecksum(firmware, &H40000, &HEFFFB, expected)
        Using camera As New DeviceStandIn("gp_mh322")
            ' This load passes 600 to RunLoad, while the definition-only loads pass 300.
            Assert.Equal("Firmware Flash and Config Loads successful", RunLoad(600))
            Assert.True(camera.Printed("flash sum " & expected.ToString("X8")))
            Assert.Contains("Checksums Match", OnUi(Function() main.txtResponse.Text))
            Assert.True(camera.Printed("eeprom 0101 = A5"))
        End Using
    End Sub

    <Fact>
    Public Sub ADefinitionAloneIsLoadedAndAMalformedOneIsRefused()
        Dim main = TheProgram.Main()
        Dim definition = LoadFilePath("hd30.dft")
        IO.File.WriteAllLines(definition, {"0200,11", "0201,22"})
        SetFiles("PowerVIEW HD-30(Video)", WriteFirmwareFile("hd30.s", {&H40000}), definition)
        ' Clearing the firmware file leaves only the definition, so the load must report a config
        ' load and send nothing to flash.
        OnUi(Sub() main.btnClearLoadFileName.PerformClick())
        Assert.Equal("", OnUi(Function() main.lblLoadFileName.Text))
        Using camera As New DeviceStandIn("gp_mh322")
            Assert.Equal("Config Load successful", RunLoad(300))
            Assert.True(camera.Printed("eeprom 0201 = 22"))
            ' Printed matches substrings, so this fails on any output line that contains "flash".
            Assert.False(camera.Printed("flash"))
        End Using
        ' The middle line is not a hex address. The first line is still written and the third is
        ' not, so the load stops at the bad line instead of skipping it.
        IO.File.WriteAllLines(definition, {"0300,33", "03X1,44", "0302,55"})
        Using camera As New DeviceStandIn("gp_mh322")
            Assert.Equal("Config Loads Failed", RunLoad(300))
            Assert.True(camera.Printed("eeprom 0300 = 33"))
            Assert.False(camera.Printed("eeprom 0302"))
        End Using
    End Sub

    <Fact>
    Public Sub AFirmwareFileForAnotherMemoryMapFailsTheFlashChecksum()
        Dim main = TheProgram.Main()
        Dim definition = LoadFilePath("other.dft")
        IO.File.WriteAllLines(definition, {"0500,01"})
        ' The first record starts at &H3FFF0, below the &H40000 start of the range the checksum
        ' calls in this file use.
        SetFiles("PowerVIEW HD-22(Video)", WriteFirmwareFile("other_map.s", {&H3FFF0, &H40000}), definition)
        Using camera As New DeviceStandIn("gp_mh322")
            Assert.Equal("Flash Load Failed", RunLoad(600))
            Assert.True(camera.Printed("flash sum"))
            Assert.DoesNotContain("Checksums Match", OnUi(Function() main.txtResponse.Text))
            ' Once the flash checksum fails, the definition is never sent.
            Assert.False(camera.Printed("eeprom 0500"))
        End Using
    End Sub

    <Fact>
    Public Sub TheFileChecksumsCountEachDataByteInTheFlashRangeOnce()
        TheProgram.Main()
        ' 16 bytes of 1 at &H40010, then 16 bytes of 2 at &HEFFF0 of which 12 lie up to &HEFFFB.
        Dim path = LoadFilePath("range.s")
        Dim first = SRecord(2, &H40010, Enumerable.Repeat(CByte(1), 16).ToArray())
        IO.File.WriteAllLines(path, {first, SRecord(2, &HEFFF0, Enumerable.Repeat(CByte(2), 16).ToArray()), SRecord(8, 0, {})})
        ' Bytes in the range that no record covers count as 255 each. The range is &HEFFFB -
        ' &H40000 + 1 = 720892 bytes, minus 28 data bytes, times 255 = 183820320. Adding 16×1 +
        ' 12×2 gives 183820360.
        Dim blank As Integer = (&HEFFFB - &H40000 + 1 - 28) * 255
        Dim sum As Integer = 0
        Assert.Equal(0, OnUi(Function() LanneVo.modGP_MH322API.CalculateBlockChecksum(path, &H40000, &HEFFFB, sum)))
        Assert.Equal(blank + 16 + 12 * 2, sum)
        ' With only the first record, the AA sum is (720892 - 16) × 255 + 16 = 183823396. This sum
        ' is held as a UInteger.
        IO.File.WriteAllLines(path, {first, SRecord(8, 0, {})})
        Dim sumAA As UInteger = 0
        Assert.Equal(0, OnUi(Function() LanneVo.modGP_MH322API.CalculateBlockChecksumAA(path, &H40000, &HEFFFB, sumAA)))
        Assert.Equal(CUInt((&HEFFFB - &H40000 + 1 - 16) * 255 + 16), sumAA)
    End Sub

    <Fact>
    Public Sub AdvancedWidensAndNarrowsTheWindow()
        Dim main = TheProgram.Main()
        SelectProduct("PowerVIEW HD-30(Video)")
        ' The Advanced menu must be available for this product before it is toggled.
        Assert.True(OnUi(Function() main.AdvancedToolStripMenuItem.Available))
        OnUi(Sub() main.AdvancedToolStripMenuItem.PerformClick())
        ' The first click widens the form and the second click restores its narrow width.
        Assert.Equal(735, OnUi(Function() main.Width))
        OnUi(Sub() main.AdvancedToolStripMenuItem.PerformClick())
        Assert.Equal(493, OnUi(Function() main.Width))
    End Sub

End Class
