''' <summary>
''' Start, port setup, product categories, choosing a product, About and the saved settings.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub StartListsControlProductsAndLeadsFromTheMissingPortToThePortDialog()
        Dim main = TheProgram.Main()
        Assert.Contains("COM1 unavailable", StartPrompt)
        Assert.Contains(ProgramPort, StartPortList)
        ' The title is the executable's file name cut at its first dot, so a path ending in
        ' "LanneVo.exe" gives "LanneVo".
        Assert.Equal(IO.Path.GetFileName(Application.ExecutablePath).Split("."c)(0), OnUi(Function() main.Text))
        Assert.Equal(81, LanneVo.ModSettings.dsDataProductTable.Rows.Count)
        ' After start the list holds exactly the products whose column 7 is "N", the code that
        ' rbtnControl shows in CategoryRadiosFilterTheProductListByCameraSystem.
        Assert.Equal(ProductsOf("N"), ListedProducts())
        ' StartProgram points XDG_CONFIG_HOME at UserDirectory, so the product table is written
        ' under the test run's own folder.
        Assert.True(IO.File.Exists(IO.Path.Combine(UserDirectory, "LanneVo", "LanneVo_ProductInfo.xml")))
        Assert.Equal("&Setup " & ProgramPort, OnUi(Function() main.SetupToolStripMenuItem.Text))
        Assert.Contains(ProgramPort, IO.File.ReadAllText(IO.Path.Combine(UserDirectory, "LanneVo", "LanneVo_ApplicationInfo.xml")))
    End Sub

    <Fact>
    Public Sub SetupKeepsThePreviousPortWhenTheNewOneCannotBeOpenedAndSavesOneThatOpens()
        Dim main = TheProgram.Main()
        Dim settingsFile = IO.Path.Combine(UserDirectory, "LanneVo", "LanneVo_ApplicationInfo.xml")
        ' The unopenable port must come first: it has to leave ProgramPort in place, or the second
        ' pass's dialog would not open on ProgramPort.
        For Each port In {"/dev/ttyUSB-none", ProgramPort}
            Click(main.SetupToolStripMenuItem)
            Dim dlg = DirectCast(WaitForForm(Function(f) TypeOf f Is LanneVo.frmSettings), LanneVo.frmSettings)
            Assert.Equal(ProgramPort, OnUi(Function() dlg.comPort))
            ' The file is deleted before each OK, so its existence afterwards shows whether that
            ' OK saved. Only the pass with the port that opens should write it.
            IO.File.Delete(settingsFile)
            OnUi(Sub()
                     dlg.comPort = port
                     dlg.OK_Button.PerformClick()
                 End Sub)
            WaitClosed(dlg)
            ' CommPort is ProgramPort after both passes, because the failing port is dropped and
            ' the second pass sets the same value again.
            Assert.Equal(ProgramPort, LanneVo.ModSettings.CommPort)
            Assert.Equal(port = ProgramPort, IO.File.Exists(settingsFile))
        Next
        Assert.Equal("&Setup " & ProgramPort, OnUi(Function() main.SetupToolStripMenuItem.Text))
    End Sub

    <Fact>
    Public Sub CategoryRadiosFilterTheProductListByCameraSystem()
        Dim main = TheProgram.Main()
        Dim radios = {main.rbtnCamera, main.rbtnAudio, main.rBbtnDiscontinued, main.rbtnControl}
        ' These codes line up by index with the radios, the same mapping that SelectProduct uses.
        Dim systems = {"Y", "2", "D", "N"}
        For i = 0 To radios.Length - 1
            Dim radio = radios(i)
            OnUi(Sub()
                     radio.Checked = True
                     radio.PerformClick()
                 End Sub)
            ' Checking for a non-empty list first keeps the next equality from passing on two
            ' empty arrays.
            Assert.NotEmpty(ProductsOf(systems(i)))
            Assert.Equal(ProductsOf(systems(i)), ListedProducts())
            ' After a category change no product is selected, so Start stays disabled.
            Assert.False(OnUi(Function() main.BtnStart.Enabled))
        Next
    End Sub

    <Fact>
    Public Sub ChoosingAProductShowsItsSavedLoadFileAndEnablesTheButtons()
        Dim main = TheProgram.Main()
        Dim folder = IO.Path.Combine(UserDirectory, "loads")
        IO.Directory.CreateDirectory(folder)
        ' The file holds only an Intel-hex end-of-file record, which is enough for the program to
        ' show its name, folder and date.
        IO.File.WriteAllText(IO.Path.Combine(folder, "control.hex"), ":00000001FF" & vbCrLf)
        Dim row = ProductRow("TrackVIEW")
        ' Column 1 of the row is the load file name and column 2 its folder, as lblLoadFileName
        ' and lblPath show next.
        row(1) = "control.hex"
        row(2) = folder
        OnUi(Sub()
                 ' The control category is shown first so that "TrackVIEW" is among the list
                 ' items. Otherwise setting SelectedItem would select nothing.
                 main.rbtnControl.PerformClick()
                 main.CboProducts.SelectedItem = "TrackVIEW"
             End Sub)
        Assert.Equal("control.hex", OnUi(Function() main.lblLoadFileName.Text))
        Assert.Equal(folder, OnUi(Function() main.lblPath.Text))
        Assert.NotEqual("", OnUi(Function() main.lblDate.Text))
        Assert.True(OnUi(Function() main.BtnStart.Enabled AndAlso main.BtnNewLoadFile.Enabled))
        ' With column 1 empty the product has no load file, so the name label clears and Start
        ' stays disabled.
        ProductRow("ControlVIEW XHD")(1) = ""
        OnUi(Sub() main.CboProducts.SelectedItem = "ControlVIEW XHD")
        Assert.Equal("", OnUi(Function() main.lblLoadFileName.Text))
        Assert.False(OnUi(Function() main.BtnStart.Enabled))
    End Sub

    <Fact>
    Public Sub AboutShowsNameVersionAndCopyrightAndCloses()
        Dim main = TheProgram.Main()
        Click(main.AboutToolStripMenuItem)
        ' Click only posts the click, so the test does not block while the dialog is open.
        ' WaitForForm then finds the dialog.
        Dim about = DirectCast(WaitForForm(Function(f) TypeOf f Is LanneVo.AboutBox), LanneVo.AboutBox)
        Dim info = OnUi(Function() about.lblInfo.Text)
        Assert.Contains("LanneVo", info)
        Assert.Contains("Version", info)
        OnUi(Sub() about.OKButton.PerformClick())
        WaitClosed(about)
    End Sub

    <Fact>
    Public Sub SettingsSavedOnExitAreReadBackAtTheNextStart()
        TheProgram.Main()
        Dim saved = LanneVo.ModSettings.CommPort
        ' Saving, then overwriting CommPort in memory with "COM1", then loading back means the
        ' equality holds only if the value came from the saved file.
        LanneVo.ModSettings.SaveApplicationInfoSettings()
        LanneVo.ModSettings.CommPort = "COM1"
        LanneVo.ModSettings.LoadApplicationInfoSettings()
        Assert.Equal(saved, LanneVo.ModSettings.CommPort)
    End Sub

End Class
