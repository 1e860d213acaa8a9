Namespace My

    ''' <summary>
    ''' The start: the application framework runs the default instance of frmMain.
    ''' </summary>
    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.LanneVo.frmMain
        End Sub

    End Class

End Namespace
