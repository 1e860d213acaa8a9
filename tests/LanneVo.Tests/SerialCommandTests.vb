''' <summary>
''' File > Serial Commands, the HD18 pixel correction and Set Load Mode, with the VISCA camera
''' stand-in on the line.
''' </summary>
Public Class SerialCommandTests

    ''' <summary>Opens File > Serial Commands; after a product reset the first opening rebuilds the table.</summary>
    Private Shared Function OpenSerialCommands() As LanneVo.frmSerialCommands
        Dim main = TheProgram.Main()
        SelectProduct("TrackVIEW")
        ' ProductsReset is read before opening, because the first opening after a reset shows a
        ' rebuild message that must be answered.
        Dim rebuild = ProductsReset()
        Click(main.CommandModeToolStripMenuItem)
        Dim dlg = DirectCast(WaitForForm(Function(f) TypeOf f Is LanneVo.frmSerialCommands), LanneVo.frmSerialCommands)
        If rebuild Then
            Answer("", "OK")
            ' The private bRebuildTable field is read through reflection. The dialog is ready once
            ' the field is False and the dialog is visible.
            Dim rebuilding = GetType(LanneVo.frmSerialCommands).GetField("bRebuildTable", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            OnUi(Sub() dlg.BtnClose.PerformClick())
            WaitUntil(Function() Not CBool(rebuilding.GetValue(dlg)) AndAlso OnUi(Function() dlg.Visible))
        End If
        Return dlg
    End Function

    Private Shared Sub CloseSerialCommands(ByVal dlg As LanneVo.frmSerialCommands)
        OnUi(Sub() dlg.BtnClose.PerformClick())
        WaitClosed(dlg)
    End Sub

    ''' <summary>Types the command as a user would: the text, then the key-up handler of the box.</summary>
    Private Shared Sub TypeCommand(ByVal dlg As LanneVo.frmSerialCommands, ByVal description As String, ByVal command As String)
        OnUi(Sub()
                 dlg.cboCommandDescription.Text = description
                 dlg.txtSendCommand.Text = command
                 ' Setting Text raises no KeyUp, so the private handler is invoked directly. Any
                 ' ordinary key will do.
                 dlg.GetType().GetMethod("txtSendCommand_KeyUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(dlg, New Object() {dlg.txtSendCommand, New KeyEventArgs(Keys.A)})
             End Sub)
    End Sub

    Private Shared Function Send(ByVal dlg As LanneVo.frmSerialCommands) As String
        ' The reply box is cleared first, so the text returned is only the reply to this send.
        OnUi(Sub() dlg.txtReceiveData.Text = "")
        OnUi(Sub() dlg.BtnSendData.PerformClick())
        ' The reply is read right after the click, so this relies on the send handler filling the
        ' box before it returns.
        Return OnUi(Function() dlg.txtReceiveData.Text)
    End Function

    <Fact>
    Public Sub HexBracketedAndAsciiCommandsAreSentAndTheirRepliesShown()
        Dim main = TheProgram.Main()
        Using camera As New DeviceStandIn("visca", "HD18")
            Dim dlg = OpenSerialCommands()
            ' The main form is hidden while Serial Commands is open and shown again after it
            ' closes.
            Assert.False(OnUi(Function() main.Visible))
            ' Hex digits are sent as bytes, and replies are shown as spaced hex.
            TypeCommand(dlg, "", "8101040002FF")
            Assert.Contains("90 41 FF 90 51 FF", Send(dlg))
            ' The text is sent as ASCII with the bracketed hex byte appended: 41 42 0D.
            TypeCommand(dlg, "", "AB[0D]")
            Assert.Contains("41 42 0D", Send(dlg))
            Assert.True(camera.Printed("text AB"))
            TypeCommand(dlg, "", "hello")
            Assert.Contains("hello", Send(dlg))
            ' Two hex digits alone are sent as one byte, echoed as "0D " with a trailing space.
            TypeCommand(dlg, "", "0D")
            Assert.Equal("0D ", Send(dlg))
            CloseSerialCommands(dlg)
            Assert.True(OnUi(Function() main.Visible))
        End Using
    End Sub

    <Fact>
    Public Sub DeviceInquiryAndOverrideCameraTypeAskTheCamera()
        Using camera As New DeviceStandIn("visca", "HD18")
            Dim dlg = OpenSerialCommands()
            OnUi(Sub() dlg.cBoxDeviceInq.CheckState = CheckState.Checked)
                        Assert.StartsWith("90 50 ", Send(dlg))
            ' The Evvivel inquiry sends 89 09 00 02 FF, and the reply carries the model and
            ' version.
            OnUi(Sub() dlg.rBoxEvvivelInq.PerformClick())
            Assert.Contains("HD18 V1.0", Send(dlg))
            Assert.True(camera.Printed("packet 89 09 00 02 FF"))
            OnUi(Sub()
                     dlg.cBoxSetCamType.CheckState = CheckState.Checked
                     dlg.RbtnCustomVisca.PerformClick()
                     dlg.txtManufacturerID.Text = "2"
                     dlg.txtModelID.Text = "123"
                 End Sub)
            Assert.Contains("90 41 FF 90 51 FF", Send(dlg))
            ' The manufacturer ID "2" becomes 02, and the model ID "123" becomes 01 23.
            Assert.True(camera.Printed("packet 81 01 08 10 02 01 23 FF"))
            OnUi(Sub() dlg.RbtnSonyHD1.PerformClick())
            Send(dlg)
            Assert.True(camera.Printed("packet 81 01 08 10 01 05 04 FF"))
            CloseSerialCommands(dlg)
        End Using
    End Sub

    <Fact>
    Public Sub SavedCommandsAreAddedUpdatedRemovedAndKeptAcrossResetProducts()
        Dim main = TheProgram.Main()
        Dim saved = IO.Path.Combine(UserDirectory, "LanneVo", "LanneVo_SerialCommands.xml")
        Dim dlg = OpenSerialCommands()
        OnUi(Sub() dlg.cboCommandDescription.SelectedItem = "Serial Load Query")
        ' A saved description fills in its command. These bytes are the query that Set Load Mode
        ' sends first.
        Assert.Equal("89090800FF", OnUi(Function() dlg.txtSendCommand.Text))
        TypeCommand(dlg, "Zoom Tele", "8101040702FF")
        OnUi(Sub() dlg.btnAdd.PerformClick())
        Assert.Contains("Zoom Tele", OnUi(Function() dlg.cboCommandDescription.Items.Cast(Of String).ToArray()))
        ' A new name with an existing command hides Add.
        TypeCommand(dlg, "Zoom Wide", "8101040702FF")
        Assert.False(OnUi(Function() dlg.btnAdd.Visible))
        ' An existing name with a new command also hides Add.
        TypeCommand(dlg, "Zoom Tele", "8101040703FF")
        Assert.False(OnUi(Function() dlg.btnAdd.Visible))
        ' An odd number of hex digits shows Add, but clicking it stores nothing.
        TypeCommand(dlg, "Odd", "8101040")
        Assert.True(OnUi(Function() dlg.btnAdd.Visible))
        OnUi(Sub() dlg.btnAdd.PerformClick())
        Assert.DoesNotContain("Odd", OnUi(Function() dlg.cboCommandDescription.Items.Cast(Of String).ToArray()))
        OnUi(Sub() dlg.cboCommandDescription.SelectedItem = "Pixel Correction Save")
        OnUi(Sub() dlg.btnRemove.PerformClick())
        OnUi(Sub()
                 dlg.cboCommandDescription.SelectedItem = "Zoom Tele"
                 dlg.txtSendCommand.Text = "8101040723FF"
                 dlg.btnUpdate.PerformClick()
             End Sub)
        ' The commands file is read after closing, so the changes must be saved by then.
        CloseSerialCommands(dlg)
        Dim file = IO.File.ReadAllText(saved)
        Assert.Contains("8101040723FF", file)
        Assert.DoesNotContain("Pixel Correction Save", file)

        ' After a reset, the first opening rebuilds the commands. The file then holds the updated
        ' command and the restored default.
        Click(main.ResetProductsToolStripMenuItem)
        Answer("Migration complete", "OK")
        WaitUntil(AddressOf ProductsReset)
        CloseSerialCommands(OpenSerialCommands())
        file = IO.File.ReadAllText(saved)
        Assert.Contains("8101040723FF", file)
        Assert.Contains("Pixel Correction Save", file)
        dlg = OpenSerialCommands()
        Assert.Contains("Zoom Tele", OnUi(Function() dlg.cboCommandDescription.Items.Cast(Of String).ToArray()))
        CloseSerialCommands(dlg)
    End Sub

    Private Shared Function PixelCorrection(ByVal model As String) As String
        Using camera As New DeviceStandIn("visca", model)
            Dim dlg = OpenSerialCommands()
            OnUi(Sub()
                     dlg.cBoxDeviceInq.CheckState = CheckState.Checked
                     dlg.rBoxEvvivelInq.PerformClick()
                 End Sub)
            Assert.Contains(model, Send(dlg))
            ' The handler is posted with BeginInvoke instead of run through OnUi, so the test
            ' thread does not wait on it and can go on to find the spot-check form.
            TheProgram.Main().BeginInvoke(New Action(Sub() dlg.GetType().GetMethod("txtReceiveData_DoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(dlg, New Object() {dlg.txtReceiveData, EventArgs.Empty})))
            Dim spot = DirectCast(WaitForForm(Function(f) TypeOf f Is LanneVo.frmHD18SpotCheck), LanneVo.frmHD18SpotCheck)
            OnUi(Sub() spot.btnPixelCorrection.PerformClick())
            ' The correction is over once its button is enabled again.
            WaitUntil(Function() OnUi(Function() spot.btnPixelCorrection.Enabled), 60)
            ' The status text is read before the form is cancelled.
            Dim result = OnUi(Function() spot.ssPixelCorrectionStatus.Items(0).Text)
            OnUi(Sub() spot.Cancel_Button.PerformClick())
            WaitClosed(spot)
            CloseSerialCommands(dlg)
            Return result
        End Using
    End Function

    <Fact>
    Public Sub PixelCorrectionCompletesOnAnHd18AndFailsWhenTheCameraRefuses()
        Assert.Equal("Pixel Correction Complete", PixelCorrection("HD18"))
        ' The same steps on a Reveal_HD12 camera must end in failure.
        Assert.Equal("Pixel Correction Failed", PixelCorrection("Reveal_HD12"))
    End Sub

    <Fact>
    Public Sub SetLoadModeQueriesTheCameraAndSetsTheSerialLoadMode()
        Dim main = TheProgram.Main()
        SelectProduct("CeilingVIEW(HD / SD)")
        Assert.True(OnUi(Function() main.BtnSetLoadMode.Visible))
        Dim port = LanneVo.ModSettings.CommPort
        ' A port that cannot be opened forces the open failure. The saved port is put back
        ' afterwards.
        LanneVo.ModSettings.CommPort = "/dev/ttyUSB-none"
        Click(main.BtnSetLoadMode)
        Answer("Open serial communications failed", "OK")
        LanneVo.ModSettings.CommPort = port
        ' After the failure, the menus and New Load File must be enabled again.
        WaitUntil(Function() OnUi(Function() main.FileToolStripMenuItem.Enabled AndAlso main.HelpToolStripMenuItem.Enabled AndAlso main.BtnNewLoadFile.Enabled))
        Using camera As New DeviceStandIn("visca", "CeilingVIEW")
            Click(main.BtnSetLoadMode)
            Answer("Camera Ready", "OK")
            ' Set Load Mode first queries the camera, then sends the load mode command.
            Assert.True(camera.Printed("packet 89 09 08 00 FF"))
            Assert.True(camera.Printed("packet 89 01 08 00 02 FF"))
        End Using
    End Sub

End Class
