Namespace My

    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            ' Under Mono the default text rendering measures AutoSize labels with a Fixed3D border
            ' too short, and they draw no text. It must be set before the form is created.
            Global.System.Windows.Forms.Application.SetCompatibleTextRenderingDefault(True)
            Me.MainForm = Global.Demo_360X.Demo_360X
        End Sub
    End Class
End Namespace
