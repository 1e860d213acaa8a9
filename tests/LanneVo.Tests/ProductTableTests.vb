''' <summary>
''' Part numbers, Help > Instructions, Help > Reset Products and Help > Migrate Products.
''' </summary>
Public Class ProductTableTests

    <Fact>
    Public Sub APartNumberListsTheProductsOfItsGroup()
        Dim main = TheProgram.Main()
        ' In the part number table, column 1 is the group name and column 0 is the part number.
        Dim partNumber = LanneVo.ModSettings.dsDataPartNumberTable.Rows.Cast(Of DataRow).First(Function(r) r(1).ToString = "ClearVIEW HD-18")(0).ToString
        OnUi(Sub()
                 ' Checked is set and the click is also raised, so the radio button's click
                 ' handler runs.
                 main.rBbtnPartNo.Checked = True
                 main.rBbtnPartNo.PerformClick()
             End Sub)
        ' In part-number mode, the part list is shown and the product list is locked.
        Assert.True(OnUi(Function() main.CboPartNumbers.Visible AndAlso Not main.CboProducts.Enabled))
        OnUi(Sub() main.CboPartNumbers.SelectedItem = partNumber)
        Assert.Equal({"ClearVIEW HD-18(Camera/Control)", "ClearVIEW HD-18(Motor)", "ClearVIEW HD-18(Video)"}, ListedProducts())
        Assert.Equal("ClearVIEW HD-18(Camera/Control)", OnUi(Function() CStr(main.CboProducts.SelectedItem)))
        Assert.True(OnUi(Function() main.BtnNewLoadFile.Enabled))
        ' Selecting a product by name leaves part-number mode, and the full product list comes
        ' back.
        SelectProduct("TrackVIEW")
        Assert.False(OnUi(Function() main.CboPartNumbers.Visible))
        Assert.Equal(ProductsOf("N"), ListedProducts())
    End Sub

    <Fact>
    Public Sub InstructionsShowTheStepsBaudRateAndPartNumbersOfTheSelectedProduct()
        Dim main = TheProgram.Main()
        SelectProduct("ClearVIEW HD-18(Motor)")
        Click(main.InstructionsToolStripMenuItem)
        Dim dlg = DirectCast(WaitForForm(Function(f) TypeOf f Is LanneVo.frmInstructions), LanneVo.frmInstructions)
        Dim partNumber = LanneVo.ModSettings.dsDataPartNumberTable.Rows.Cast(Of DataRow).First(Function(r) r(1).ToString = "ClearVIEW HD-18")(0).ToString
        ' The status strip's first item shows the line settings of the selected product.
        Assert.Equal("19200,8,N,1", OnUi(Function() dlg.SS_Status.Items(0).Text))
        Assert.Contains("Motor", OnUi(Function() dlg.txtUserInstructions.Text))
        Assert.Equal(partNumber, OnUi(Function() dlg.txtPartNumbers.Text))
        ' Opening Instructions writes the instructions file to the user folder.
        Assert.True(IO.File.Exists(IO.Path.Combine(UserDirectory, "LanneVo", "LanneVo_Instructions.xml")))
        ' Clicking the menu again while the dialog is open, then changing product, must update the
        ' same dialog. Only one visible instance is allowed.
        Click(main.InstructionsToolStripMenuItem)
        SelectProduct("ClearVIEW HD-18(Video)")
        Assert.Equal("57600,8,N,1", OnUi(Function() dlg.SS_Status.Items(0).Text))
        Assert.Equal(3, OnUi(Function() dlg.DGV_Instructions.Columns.Count))
        Assert.Equal(1, OnUi(Function() Application.OpenForms.OfType(Of LanneVo.frmInstructions).Count(Function(f) f.Visible)))
        OnUi(Sub() dlg.Close())
        WaitClosed(dlg)
    End Sub

    <Fact>
    Public Sub ResetProductsRebuildsTheTableAndKeepsTheChosenLoadFiles()
        Dim main = TheProgram.Main()
        ' Column 1 holds the load file and column 2 its folder; a reset must keep both.
        ProductRow("TrackVIEW")(1) = "kept.hex"
        ProductRow("TrackVIEW")(2) = "/kept/folder"
        ' The kept values are written to disk before the reset, which reads the saved product
        ' list.
        LanneVo.ModSettings.dsDataProductTable.WriteXml(IO.Path.Combine(UserDirectory, "LanneVo", "LanneVo_ProductInfo.xml"))
        ' This change is only in memory, and the reset must restore the default.
        ProductRow("AutoPresenter")(4) = "CHANGED"
        Click(main.ResetProductsToolStripMenuItem)
        ' The message shows folder and file joined by a backslash.
        Assert.Contains("/kept/folder\kept.hex", Answer("Migration complete", "OK"))
        ' Waits for both the reset flag and the refilled product list before reading rows.
        WaitUntil(Function() ProductsReset() AndAlso OnUi(Function() main.CboProducts.Items.Count > 0))
        Assert.Equal("DSPIC33FJ256GP710", ProductRow("AutoPresenter")(4))
        Assert.Equal("kept.hex", ProductRow("TrackVIEW")(1))
        Assert.Contains("<LoadFile>kept.hex</LoadFile>", IO.File.ReadAllText(IO.Path.Combine(UserDirectory, "LanneVo", "LanneVo_ProductInfo.xml")))
        Assert.True(IO.File.Exists(IO.Path.Combine(UserDirectory, "LanneVo", "LanneVo_Instructions.xml")))
    End Sub

    <Fact>
    Public Sub MigrateProductsCopiesThePathsOfAnOlderListAndRefusesAnUnreadableOne()
        Dim main = TheProgram.Main()
        ' The copy stands for an older product list. Only Hot-Shot's file and folder differ.
        Dim older = LanneVo.ModSettings.dsDataProductTable.Copy()
        older.Rows.Cast(Of DataRow).First(Function(r) r(0).ToString = "Hot-Shot")(1) = "hotshot_v3.hex"
        older.Rows.Cast(Of DataRow).First(Function(r) r(0).ToString = "Hot-Shot")(2) = "/old/loads"
        Dim olderFile = IO.Path.Combine(UserDirectory, "older", "LanneVo_ProductInfo.xml")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(olderFile))
        older.WriteXml(olderFile)
        Click(main.MigrateProductsToolStripMenuItem)
        ChooseFile("previous product list", olderFile)
        Assert.Contains("/old/loads\hotshot_v3.hex", Answer("Product Loadfile Path(s) updated", "OK"))
        Assert.Equal("hotshot_v3.hex", ProductRow("Hot-Shot")(1))

        ' An unreadable list is reported and must leave the migrated values in place.
        IO.File.WriteAllText(olderFile, "not a product list")
        Click(main.MigrateProductsToolStripMenuItem)
        ChooseFile("previous product list", olderFile)
        Answer("Unable to Read Old Product table", "OK")
        Assert.Equal("hotshot_v3.hex", ProductRow("Hot-Shot")(1))

        ' After a migration no product is selected, yet Start is enabled: pressing it gives the form back.
        WaitUntil(Function() OnUi(Function() main.BtnStart.Enabled))
        Click(main.BtnStart)
        Answer("Requested product not found", "OK")
        WaitUntil(Function() OnUi(Function() main.CboProducts.Enabled AndAlso main.GroupBox1.Enabled))
    End Sub

End Class
