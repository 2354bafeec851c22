<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Builds the form as the program does and drives it through its controls on the test's thread.
''' The c3600 calls here only set up or read the simulated supplies.
''' </summary>
Module Harness

    Function ShowForm() As Demo_360X.Demo_360X
        Application.SetCompatibleTextRenderingDefault(True)
        Dim form As New Demo_360X.Demo_360X
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>
    ''' Shows the form and opens the system, with every supply at 0 and off.
    ''' </summary>
    Function OpenForm() As Demo_360X.Demo_360X
        Dim form As Demo_360X.Demo_360X = ShowForm()
        C3600_OpenSystem_with_callback(0, 0, -1, AddressOf NoProgress)
        C3600_SysReset(0, 0, -1)
        form.BtnOpenCloseSys.PerformClick()
        Return form
    End Function

    Sub NoProgress(ByVal phase As Integer, ByVal stepnum As Integer, ByVal steptotal As Integer)
    End Sub

    Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>
    ''' Runs the message loop, and with it the form's timers, for ms milliseconds.
    ''' </summary>
    Sub Pump(ByVal ms As Integer)
        Dim until As Date = Now.AddMilliseconds(ms)
        While Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        End While
    End Sub

    ''' <summary>
    ''' The next modal window (a message box or the log setup) is handed to answer by a timer that
    ''' runs inside its modal loop; answer fills or closes it.
    ''' </summary>
    Sub OnModal(ByVal answer As Action(Of Form))
        Dim t As New Timer With {.Interval = 20}
        AddHandler t.Tick, Sub()
                               Dim modal As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal)
                               If modal Is Nothing Then Return
                               t.Stop()
                               answer(modal)
                           End Sub
        t.Start()
    End Sub

    ''' <summary>
    ''' Answers the next message box by closing it, and returns a function that gives its text.
    ''' </summary>
    Function CloseMessage() As Func(Of String)
        Dim text As String = Nothing
        OnModal(Sub(box)
                    text = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)
                    box.Close()
                End Sub)
        Return Function() text
    End Function

    ''' <summary>
    ''' Moves the supply's scroll bar to value and ticks its Output Enable, which programs it.
    ''' </summary>
    Sub SwitchOn(ByVal form As Form, ByVal ext As String, ByVal value As Integer)
        Find(Of HScrollBar)(form, "scrollSetpoint" & ext).Value = value
        Find(Of CheckBox)(form, "chkOutputEnable" & ext).Checked = True
    End Sub

    ''' <summary>
    ''' The setpoint that the supply holds; enable gets its output state.
    ''' </summary>
    Function Held(ByVal devtype As DEVTYPE, ByVal index As Integer, Optional ByRef enable As Integer = 0) As Double
        Dim setpoint As Double
        C3600_GetOutput(0, devtype, index, setpoint, enable, -1)
        Return setpoint
    End Function

End Module
