''' <summary>
''' Checks the per-supply log. SetUpLog arms the answer for the log setup before it ticks Log,
''' because ticking Log opens that setup window and blocks until it is answered. Each test pumps the
''' form's timers so that logging, and the clearing of Log, run as they would live. The tests then
''' read either the file or the Log box. Log files get unique temporary names and are deleted once
''' the form is closed.
''' </summary>
Public Class LoggingTests

    ''' <summary>
    ''' Ticks Log and answers the log setup with the file name, Enable Logging and ticks per log,
    ''' pressing OK, or Cancel where ticks is Nothing.
    ''' </summary>
    Private Sub SetUpLog(ByVal form As Form, ByVal ext As String, ByVal file As String, ByVal enable As Boolean, ByVal ticks As String)
        OnModal(Sub(setup)
                    Find(Of TextBox)(setup, "TxtLogfileName").Text = file
                    Find(Of CheckBox)(setup, "ChkEnableLog").Checked = enable
                    Find(Of TextBox)(setup, "TicksPerLog").Text = ticks
                    ' A Nothing ticks value leaves TicksPerLog empty and picks Cancel rather than
                    ' OK.
                    Find(Of Button)(setup, IIf(ticks Is Nothing, "btn_Cancel", "btn_OK")).PerformClick()
                End Sub)
        Find(Of CheckBox)(form, "cb_Log" & ext).Checked = True
    End Sub

    <Fact>
    Public Sub ANewLogGetsItsHeaderThenOneAveragedLineEveryNTicks()
        Dim form As Demo_360X.Demo_360X = OpenForm()
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".log")
        Try
            SwitchOn(form, "_A_0", 2000)
            SetUpLog(form, "_A_0", file, True, "3")
            Assert.True(Find(Of CheckBox)(form, "cb_Log_A_0").Checked)
            Dim ticks As Integer = 0
            ' The handler is added only after setup, so it counts just the ticks that can log. The
            ' timer is stopped before the file is read, so no line can be written after the count
            ' is taken.
            AddHandler form.TmrMonitor.Tick, Sub() ticks += 1
            Pump(1100)
            form.TmrMonitor.Stop()

            Dim lines() As String = IO.File.ReadAllLines(file)
            Assert.EndsWith("3 times averaged, 0seconds period", lines(0))
            Assert.Equal(ticks \ 3, lines.Length - 1)
            ' 2000 V into the simulated 100 MΩ load is 2000 / 100000000 = 0.00002 A, logged as 20
            ' microamps. Because the reading never changes, every averaged line is the same pair.
            Assert.All(lines.Skip(1), Sub(line) Assert.Equal(String.Format("{0,10} {1,12}", 2000, 20), line))
        Finally
            form.Close()
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub ASystemOpenedAgainDoesNotLogForTheOldGroups()
        Dim form As Demo_360X.Demo_360X = OpenForm()
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".log")
        Try
            SetUpLog(form, "_A_0", file, True, "3")
            Pump(300)
            ' OpenForm left the system open, so the first click closes it and the second opens it
            ' again.
            form.BtnOpenCloseSys.PerformClick()
            form.BtnOpenCloseSys.PerformClick()
            ' The first open's default of 200 ticks per log would write its next line by now.
            Pump(20500)
            Assert.False(Find(Of CheckBox)(form, "cb_Log_A_0").Checked)
        Finally
            form.Close()
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub CancelLoggingOffOrAnEmptyFileNameClearLog()
        Dim form As Demo_360X.Demo_360X = OpenForm()
        Try
            SetUpLog(form, "_A_0", "unused.log", True, Nothing)
            SetUpLog(form, "_B_0", "unused.log", False, "3")
            SetUpLog(form, "_F_0", "", True, "3")
            ' An empty file name is not refused in the setup window itself. Log stays ticked until
            ' the message loop has run for a while, which is why the check comes after the pump.
            Assert.True(Find(Of CheckBox)(form, "cb_Log_F_0").Checked)
            Pump(300)
            Assert.False({"_A_0", "_B_0", "_F_0"}.Any(Function(ext) Find(Of CheckBox)(form, "cb_Log" & ext).Checked))
        Finally
            form.Close()
        End Try
    End Sub

End Class
