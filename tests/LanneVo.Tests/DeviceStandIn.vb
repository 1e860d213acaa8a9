''' <summary>
''' Starts the device stand-in (stubs/Device) on the device side of the line and collects what it
''' prints.
''' </summary>
Public Class DeviceStandIn
    Implements IDisposable

    Private ReadOnly proc As Process
    ''' <summary>
    ''' The reader thread fills this list while the test thread reads it, so every access is done
    ''' under SyncLock.
    ''' </summary>
    Private ReadOnly lines As New List(Of String)

    Public Sub New(ByVal ParamArray args() As String)
        Dim exe = IO.Path.Combine(RepoRoot(), "stubs", "Device", "bin", "Debug", "net48", "Device.exe")
        proc = New Process()
        ' The executable path is quoted so that spaces in it survive. Output must be redirected,
        ' with UseShellExecute off, for OutputDataReceived to fire.
        proc.StartInfo = New ProcessStartInfo("mono", """" & exe & """ " & String.Join(" ", args)) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        AddHandler proc.OutputDataReceived, Sub(s, e)
                                                ' e.Data is Nothing when the output stream closes,
                                                ' so that event adds no line.
                                                If e.Data IsNot Nothing Then
                                                    SyncLock lines
                                                        lines.Add(e.Data)
                                                    End SyncLock
                                                End If
                                            End Sub
        proc.Start()
        ' Without BeginOutputReadLine, no OutputDataReceived events are raised.
        proc.BeginOutputReadLine()
        WaitUntil(Function() Printed("ready"))
    End Sub

    ''' <summary>
    ''' Walks up from the test binaries until a folder holding "stubs" is found. If none is found,
    ''' GetDirectoryName returns Nothing at the root and Path.Combine throws.
    ''' </summary>
    Public Shared Function RepoRoot() As String
        Dim dir = AppDomain.CurrentDomain.BaseDirectory
        Do Until IO.Directory.Exists(IO.Path.Combine(dir, "stubs"))
            dir = IO.Path.GetDirectoryName(dir)
        Loop
        Return dir
    End Function

    ''' <summary>
    ''' Returns a copy, so callers can enumerate it while more lines arrive.
    ''' </summary>
    Public Function Output() As String()
        SyncLock lines
            Return lines.ToArray()
        End SyncLock
    End Function

    ''' <summary>
    ''' A substring match on any line: "flash" also matches "flash sum …".
    ''' </summary>
    Public Function Printed(ByVal part As String) As Boolean
        Return Output().Any(Function(l) l.Contains(part))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Console.WriteLine(String.Join(Environment.NewLine, Output()))
        If Not proc.HasExited Then proc.Kill()
        proc.WaitForExit()
        proc.Dispose()
    End Sub

End Class
