''' <summary>
''' Drives the supplies through the form's controls, then checks what the simulated system holds or
''' reports, read back through Held and C3600_GetMeter. Output Enable and Reset take effect at once.
''' A moved setpoint bar and the meters need the message loop pumped before the form programs or
''' shows them.
''' </summary>
Public Class SupplyTests

    <Fact>
    Public Sub ResetLeavesEverySupplyAtZeroAndOff()
        Dim form As Demo_360X.Demo_360X = OpenForm()
        Try
            SwitchOn(form, "_B_1", 500)
            Dim enable As Integer
            ' SwitchOn programs both the setpoint and the enable with no pumping, because ticking
            ' Output Enable sends the output at once.
            Assert.Equal(500, Held(DEVTYPE.BIAS, 1, enable))
            Assert.NotEqual(0, enable)

            form.BtnResetSystem.PerformClick()
            Assert.Equal(0, Held(DEVTYPE.BIAS, 1, enable))
            Assert.Equal(0, enable)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ASetpointShowsInVoltsOrAmpsAndIsProgrammedOnceTheBarIsIdle()
        Dim form As Demo_360X.Demo_360X = OpenForm()
        Try
            Find(Of HScrollBar)(form, "scrollSetpoint_A_0").Value = 1000
            Assert.Equal("1000", Find(Of Label)(form, "LblSetpoint_A_0").Text)
            ' The label follows the bar at once, but the supply still holds 0 until the bar is
            ' idle and the message loop has run.
            Assert.Equal(0, Held(DEVTYPE.ACCELERATOR, 0))
            Pump(150)
            Assert.Equal(1000, Held(DEVTYPE.ACCELERATOR, 0))

            Find(Of HScrollBar)(form, "scrollSetpoint_F_1").Value = 12345
            ' A filament bar counts in ten-thousandths of an amp: 12345 is shown and programmed as
            ' 1.2345 A.
            Assert.Equal("1.2345", Find(Of Label)(form, "LblSetpoint_F_1").Text)
            Pump(150)
            Assert.Equal(1.2345, Held(DEVTYPE.FILAMENT, 1))
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub OutputEnableSwitchesTheOutput()
        Dim form As Demo_360X.Demo_360X = OpenForm()
        Try
            Dim enable As Integer
            Find(Of CheckBox)(form, "chkOutputEnable_A_1").Checked = True
            Held(DEVTYPE.ACCELERATOR, 1, enable)
            Assert.NotEqual(0, enable)
            Find(Of CheckBox)(form, "chkOutputEnable_A_1").Checked = False
            Held(DEVTYPE.ACCELERATOR, 1, enable)
            Assert.Equal(0, enable)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub MetersShowTheReadingsUntilMeterEnableIsCleared()
        Dim form As Demo_360X.Demo_360X = OpenForm()
        Try
            SwitchOn(form, "_A_0", 2500)
            SwitchOn(form, "_F_0", 25000)
            Pump(300)

            Dim volts, amps, degc As Double
            C3600_GetMeter(0, DEVTYPE.ACCELERATOR, 0, 0, volts, 0, -1)
            C3600_GetMeter(0, DEVTYPE.ACCELERATOR, 0, 1, amps, 0, -1)
            C3600_GetMeter(0, DEVTYPE.ACCELERATOR, 0, 2, degc, 0, -1)
            ' At 2500 V the accelerator's 100 MΩ load draws 0.000025 A, shown as 25 uA. Its
            ' temperature is 25 + 0.8 × 2500 × 0.000025 = 25.05 °C. A steady reading averages to
            ' itself, so the labels match the system's own values.
            Assert.Equal({volts.ToString(), (amps * 1000000).ToString(), "uA", degc.ToString()},
                         {"LblVMeter_A_0", "LblIMeter_A_0", "LblIMeterUnits_A_0", "LblTMeter_A_0"}.Select(Function(n) Find(Of Label)(form, n).Text))
            C3600_GetMeter(0, DEVTYPE.FILAMENT, 0, 1, amps, 0, -1)
            ' The filament's 25000 is 2.5 A, and its current is shown in A rather than uA.
            Assert.Equal({amps.ToString(), "A"}, {"LblIMeter_F_0", "LblIMeterUnits_F_0"}.Select(Function(n) Find(Of Label)(form, n).Text))

            Find(Of CheckBox)(form, "chkMeterScan_A_0").Checked = False
            Find(Of HScrollBar)(form, "scrollSetpoint_A_0").Value = 3000
            Pump(300)
            Assert.Equal(3000, Held(DEVTYPE.ACCELERATOR, 0))
            ' With meter scan off, the new setpoint is still programmed, but the volts label keeps
            ' the 2500 read before.
            Assert.Equal(volts.ToString(), Find(Of Label)(form, "LblVMeter_A_0").Text)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AnAcceleratorWithOutputOnShowsItsCurrentsChangeOnTheCoronaBar()
        Dim form As Demo_360X.Demo_360X = OpenForm()
        Try
            SwitchOn(form, "_A_0", 100)
            ' A_1 gets the same setpoint with its output left off, so its bar stays at 0 while
            ' A_0's moves. For A_0, 100 V into 100 MΩ is a current change of 0.000001 A.
            Find(Of HScrollBar)(form, "scrollSetpoint_A_1").Value = 100
            Pump(300)
            Assert.InRange(Find(Of ProgressBar)(form, "pb_Corona_A_0").Value, 1, 1000)
            Assert.Equal(0, Find(Of ProgressBar)(form, "pb_Corona_A_1").Value)

            ' A supply switched on with its meters off leaves the accelerator's bar as it was.
            Find(Of HScrollBar)(form, "scrollSetpoint_A_0").Value = 200
            Pump(300)
            Dim shown As Integer = Find(Of ProgressBar)(form, "pb_Corona_A_0").Value
            Find(Of CheckBox)(form, "chkMeterScan_B_0").Checked = False
            Find(Of CheckBox)(form, "chkOutputEnable_B_0").Checked = True
            Pump(300)
            Assert.Equal(shown, Find(Of ProgressBar)(form, "pb_Corona_A_0").Value)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub OverTemperatureSwitchesTheHotSupplyOffAndBadTextKeepsTheLimit()
        Dim form As Demo_360X.Demo_360X = OpenForm()
        Try
            Dim enable As Integer
            SwitchOn(form, "_F_0", 25000)
            SwitchOn(form, "_A_0", 1000)
            ' Ticking shutdown opens a message box, so its answer is armed first. The assignment
            ' returns only once the box has been closed.
            Dim warning As Func(Of String) = CloseMessage()
            form.cb_ShutdownEn.Checked = True
            Assert.StartsWith("Warning: Only instuments with meters enabled", warning())
            form.TxtMaxTemp.Text = "30"
            ' The filament's 2.5 A through 2 Ω is 5 V and 12.5 W, so it reads 25 + 0.8 × 12.5 = 35
            ' °C. That is above 30, so it is switched off and its bar, label and checkbox are
            ' reset. The accelerator's 0.01 W gives 25.008 °C, so it stays on.
            Pump(300)
            Assert.Equal(0, Held(DEVTYPE.FILAMENT, 0, enable))
            Assert.Equal(0, enable)
            Assert.Equal(0, Find(Of HScrollBar)(form, "scrollSetpoint_F_0").Value)
            Assert.Equal("0", Find(Of Label)(form, "LblSetpoint_F_0").Text)
            Assert.False(Find(Of CheckBox)(form, "chkOutputEnable_F_0").Checked)

            Dim errorText As Func(Of String) = CloseMessage()
            form.TxtMaxTemp.Text = "3o"
            Assert.Equal("Error parsing the decimal number: (3o) ", errorText())
            ' The filament, switched on again, goes off once more, which shows the rejected text
            ' left the 30 °C limit in place.
            SwitchOn(form, "_F_0", 25000)
            Pump(300)
            Assert.False(Find(Of CheckBox)(form, "chkOutputEnable_F_0").Checked)
            Assert.Equal(1000, Held(DEVTYPE.ACCELERATOR, 0, enable))
            Assert.NotEqual(0, enable)
        Finally
            form.Close()
        End Try
    End Sub

End Class
