<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The program, started once per test run through its own entry point on a UI thread of its
''' own, with a settings folder of its own; helpers that act on its forms and answer its
''' message boxes the way a user would.
''' </summary>
Public Module TheProgram

    Public ReadOnly UserDirectory As String = IO.Path.Combine(IO.Path.GetTempPath(), "lannevo-tests-" & Guid.NewGuid().ToString("N"))
    Public Const ProgramPort As String = "/dev/ttyUSB90"
    Public StartPrompt As String = ""
    Public StartPortList As String() = {}
    Private mMain As LanneVo.frmMain

    ''' <summary>The running main form; windows a failed test left open are closed first.</summary>
    Public Function Main() As LanneVo.frmMain
        Started()
        For Each leftover In Application.OpenForms.Cast(Of Form).Where(Function(f) f IsNot mMain AndAlso f.Visible).ToArray()
            leftover.Invoke(New Action(AddressOf leftover.Close))
            WaitClosed(leftover)
        Next
        Return mMain
    End Function

    Private Function Started() As LanneVo.frmMain
        If mMain Is Nothing Then StartProgram()
        Return mMain
    End Function

    Private Sub StartProgram()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", UserDirectory)
        Dim uiThread As New Threading.Thread(Sub() GetType(LanneVo.frmMain).Assembly.EntryPoint.Invoke(Nothing, New Object() {New String() {}}))
        uiThread.SetApartmentState(Threading.ApartmentState.STA)
        uiThread.IsBackground = True
        uiThread.Start()
        mMain = DirectCast(WaitForForm(Function(f) TypeOf f Is LanneVo.frmMain), LanneVo.frmMain)
        ' No port saved yet: the default COM1 cannot be opened, so the user picks the line's port.
        StartPrompt = Answer("Select alternate port", "Yes")
        Dim dlg = DirectCast(WaitForForm(Function(f) TypeOf f Is LanneVo.frmSettings), LanneVo.frmSettings)
        StartPortList = OnUi(Function() dlg.cboComPort.Items.Cast(Of String).ToArray())
        OnUi(Sub()
                 dlg.comPort = ProgramPort
                 dlg.OK_Button.PerformClick()
             End Sub)
        WaitClosed(dlg)
    End Sub

    Public Function OnUi(Of T)(ByVal f As Func(Of T)) As T
        Return DirectCast(mMain.Invoke(f), T)
    End Function

    Public Sub OnUi(ByVal a As Action)
        mMain.Invoke(a)
    End Sub

    ''' <summary>Clicks without waiting: the handler may run a whole load or open a dialog.</summary>
    Public Sub Click(ByVal target As Object)
        mMain.BeginInvoke(New Action(Sub()
                                         If TypeOf target Is ToolStripItem Then
                                             DirectCast(target, ToolStripItem).PerformClick()
                                         Else
                                             DirectCast(target, Button).PerformClick()
                                         End If
                                     End Sub))
    End Sub

    Public Sub WaitUntil(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 30)
        Dim limit = DateTime.Now.AddSeconds(seconds)
        Do Until SafeCheck(condition)
            If DateTime.Now > limit Then Throw New TimeoutException("condition not met in " & seconds & " s; open: " & String.Join(" | ", Application.OpenForms.Cast(Of Form).Select(Function(f) f.Text & ": " & MessageText(f))) & "; status: " & Status())
            Threading.Thread.Sleep(100)
        Loop
    End Sub

    Private Function SafeCheck(ByVal condition As Func(Of Boolean)) As Boolean
        Try
            Return condition()
        Catch ex As InvalidOperationException
            Return False
        End Try
    End Function

    Public Function WaitForForm(ByVal match As Func(Of Form, Boolean), Optional ByVal seconds As Integer = 30) As Form
        Dim found As Form = Nothing
        WaitUntil(Function()
                      found = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso match(f))
                      Return found IsNot Nothing
                  End Function, seconds)
        Return found
    End Function

    ''' <summary>Waits until the form is gone and the handler that showed it has returned.</summary>
    Public Sub WaitClosed(ByVal shown As Form)
        WaitUntil(Function() Not Application.OpenForms.Cast(Of Form).Contains(shown))
        Threading.Thread.Sleep(300)
        OnUi(Sub() Application.DoEvents())
    End Sub

    Public Function MessageText(ByVal box As Form) As String
        Dim field = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Return If(field Is Nothing, box.Text, CStr(field.GetValue(box)))
    End Function

    ''' <summary>Waits for a message box whose text holds textPart, presses button, returns its text.</summary>
    Public Function Answer(ByVal textPart As String, ByVal button As String, Optional ByVal seconds As Integer = 30) As String
        Dim box = WaitForForm(Function(f) f.GetType().Name = "MessageBoxForm" AndAlso MessageText(f).Contains(textPart), seconds)
        Dim text = MessageText(box)
        box.Invoke(New Action(Sub() box.Controls.OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = button).PerformClick()))
        Return text
    End Function

    Public Function Status() As String
        Return OnUi(Function() mMain.SS_Status.Items(0).Text)
    End Function

    ''' <summary>True once Reset Products has run to its end, until the serial commands table is rebuilt.</summary>
    Public Function ProductsReset() As Boolean
        Return CBool(GetType(LanneVo.frmMain).GetField("bProductsReset", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(mMain))
    End Function

    ''' <summary>The product's row of the running program's product table.</summary>
    Public Function ProductRow(ByVal product As String) As DataRow
        Return LanneVo.ModSettings.dsDataProductTable.Rows.Cast(Of DataRow).First(Function(r) r(0).ToString = product)
    End Function

    ''' <summary>Shows the product in its category and selects it.</summary>
    Public Sub SelectProduct(ByVal product As String)
        Started()
        Dim system = ProductRow(product)(7).ToString
        Dim radio = If(system = "Y", mMain.rbtnCamera, If(system = "2", mMain.rbtnAudio, If(system = "D", mMain.rBbtnDiscontinued, mMain.rbtnControl)))
        OnUi(Sub()
                 radio.Checked = True
                 radio.PerformClick()
                 mMain.CboProducts.SelectedItem = product
             End Sub)
    End Sub

    ''' <summary>Answers the open file dialog whose title holds titlePart with the file path.</summary>
    Public Sub ChooseFile(ByVal titlePart As String, ByVal path As String)
        Dim dlg = WaitForForm(Function(f) f.Text.Contains(titlePart) AndAlso f.Controls.OfType(Of Button).Any(Function(b) b.Text = "Open"))
        dlg.Invoke(New Action(Sub()
                                  dlg.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown AndAlso c.GetType() Is GetType(ComboBox)).Text = path
                                  dlg.Controls.OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
                              End Sub))
        WaitClosed(dlg)
    End Sub

    ''' <summary>Selects the product and picks its load file through Select Load File.</summary>
    Public Sub SelectLoadFile(ByVal product As String, ByVal path As String)
        SelectProduct(product)
        Click(mMain.BtnNewLoadFile)
        ChooseFile("Load File", path)
    End Sub

    ''' <summary>Presses Start and waits until the load has ended; returns the status text.</summary>
    Public Function RunLoad(Optional ByVal seconds As Integer = 120) As String
        OnUi(Sub() mMain.SS_Status.Items(0).Text = "")
        Click(mMain.BtnStart)
        WaitUntil(Function() OnUi(Function() mMain.BtnStart.Text = "Cancel" OrElse mMain.SS_Status.Items(0).Text <> ""), seconds)
        WaitUntil(Function() OnUi(Function() mMain.BtnStart.Text = "Start" AndAlso mMain.GroupBox1.Enabled), seconds)
        Return Status()
    End Function

    ''' <summary>A load file folder of the test run.</summary>
    Public Function LoadFilePath(ByVal name As String) As String
        Dim folder = IO.Path.Combine(UserDirectory, "loads")
        IO.Directory.CreateDirectory(folder)
        Return IO.Path.Combine(folder, name)
    End Function

    ''' <summary>A Motorola S-record of the type, with its address width, count and checksum.</summary>
    Public Function SRecord(ByVal type As Integer, ByVal address As Integer, ByVal data As Byte()) As String
        Dim addressBytes = If(type = 0 OrElse type = 9 OrElse type = 1, 2, If(type = 3 OrElse type = 7, 4, 3))
        Dim bytes As New List(Of Byte) From {CByte(addressBytes + data.Length + 1)}
        bytes.AddRange(BitConverter.GetBytes(address).Take(addressBytes).Reverse())
        bytes.AddRange(data)
        bytes.Add(CByte(255 - (bytes.Sum(Function(b) CInt(b)) And 255)))
        Return "S" & type & String.Concat(bytes.Select(Function(b) b.ToString("X2")))
    End Function

    ''' <summary>An Intel-hex serial load file: header, processor line, data records, EOF record.</summary>
    Public Function WriteHexFile(ByVal name As String, ByVal processor As String, ByVal records As Integer, Optional ByVal badRecord As Integer = -1) As String
        Dim lines As New List(Of String) From {";Serial_Load", "; " & processor}
        For n = 0 To records - 1
            Dim bytes As New List(Of Byte) From {16, CByte((n * 16) >> 8 And 255), CByte(n * 16 And 255), 0}
            Dim first = n
            bytes.AddRange(Enumerable.Range(0, 16).Select(Function(i) CByte((first + i) And 255)))
            Dim sum = CByte((256 - bytes.Sum(Function(b) CInt(b)) Mod 256) Mod 256)
            If n = badRecord Then sum = CByte((sum + 1) And 255)
            bytes.Add(sum)
            lines.Add(":" & String.Concat(bytes.Select(Function(b) b.ToString("X2"))))
        Next
        lines.Add(":00000001FF")
        Dim path = LoadFilePath(name)
        IO.File.WriteAllLines(path, lines)
        Return path
    End Function

    Public Function ProductsOf(ByVal cameraSystem As String) As String()
        Return LanneVo.ModSettings.dsDataProductTable.Rows.Cast(Of DataRow).Where(Function(r) r(7).ToString = cameraSystem).Select(Function(r) r(0).ToString).ToArray()
    End Function

    Public Function ListedProducts() As String()
        Return OnUi(Function() mMain.CboProducts.Items.Cast(Of String).ToArray())
    End Function

End Module
