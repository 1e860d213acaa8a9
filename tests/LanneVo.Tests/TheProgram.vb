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

    Public Function Main() As LanneVo.frmMain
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
            If DateTime.Now > limit Then Throw New TimeoutException("condition not met in " & seconds & " s")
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

    Public Function ProductsOf(ByVal cameraSystem As String) As String()
        Return LanneVo.ModSettings.dsDataProductTable.Rows.Cast(Of DataRow).Where(Function(r) r(7).ToString = cameraSystem).Select(Function(r) r(0).ToString).ToArray()
    End Function

    Public Function ListedProducts() As String()
        Return OnUi(Function() mMain.CboProducts.Items.Cast(Of String).ToArray())
    End Function

End Module
