''' <summary>
''' Checks the form's private rules for meter averaging, the corona score and meter text. The last
''' two are reached by reflection on a form that is never shown.
''' </summary>
Public Class RuleTests

    <Fact>
    Public Sub TheMeterAverageStartsAtTheFirstReadingAndTakesTwentyFiveTicksToFollowAStep()
        Dim form As Demo_360X.Demo_360X = OpenForm()
        Try
            Dim shown As New List(Of String)
            AddHandler form.TmrMonitor.Tick, Sub() shown.Add(Find(Of Label)(form, "LblVMeter_A_0").Text)
            SwitchOn(form, "_A_0", 2500)
            Pump(250)
            ' The first reading seeds the average, so the first tick already shows the full 2500
            ' rather than a value climbing from 0.
            Assert.Equal("2500", shown(0))

            ' Meter scan is off while the bar moves to 5000 and the setpoint is programmed, so the
            ' average still holds only 2500 when counting restarts.
            Find(Of CheckBox)(form, "chkMeterScan_A_0").Checked = False
            Find(Of HScrollBar)(form, "scrollSetpoint_A_0").Value = 5000
            Pump(150)
            Find(Of CheckBox)(form, "chkMeterScan_A_0").Checked = True
            shown.Clear()
            While shown.Count < 27
                Pump(10)
            End While
            form.TmrMonitor.Stop()
            ' The average climbs by (5000 - 2500) / 25 = 100 a tick: 2600 on the first tick, 5000
            ' on the 25th, and then it holds.
            Dim expected = Enumerable.Range(1, 27).Select(Function(k) (2500 + 100 * Math.Min(k, 25)).ToString())
            Assert.Equal(expected, shown.Take(27))
        Finally
            form.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Calls the private detcorona on a device whose last reading, last step and score are given,
    ''' and returns the new score.
    ''' </summary>
    Private Function Corona(ByVal form As Form, ByVal lasti As Double, ByVal lastdi1 As Double, ByVal det As Double, ByVal reading As Double) As Double
        Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        ' dev is held as ValueType so that every SetValue changes the same boxed structure that is
        ' passed to detcorona. A typed local would be boxed anew on each call and keep none of the
        ' fields.
        Dim dev As ValueType = Activator.CreateInstance(form.GetType().Assembly.GetType("Demo_360X.DEVLIST"))
        For Each field In {"lasti", "lastdi1", "det"}.Zip({lasti, lastdi1, det}, Function(n, v) Tuple.Create(n, v))
            dev.GetType().GetField(field.Item1).SetValue(dev, field.Item2)
        Next
        Return form.GetType().GetMethod("detcorona", flags).Invoke(form, {dev, reading})
    End Function

    <Fact>
    Public Sub TheCoronaScoreClampsEachStepAndIgnoresASteadyRamp()
        Using form As New Demo_360X.Demo_360X
            Assert.Equal(2, Corona(form, 100, 0, 0, 110), 9)
            Assert.Equal(3.7, Corona(form, 110, 10, 2, 105), 9)
            ' The step repeats the last one of 10, a steady ramp, and the score only moves from 2
            ' to 1.6.
            Assert.Equal(1.6, Corona(form, 110, 10, 2, 120), 9)
            ' A step of 100 enters the score as 20, as the expected value spells out.
            Assert.Equal(2 + (20 - 2) / 5, Corona(form, 100, 0, 2, 200), 9)
            Assert.Equal(2, Corona(form, 110, 10, 2, 110), 9)
            Assert.Equal(0, Corona(form, 110, 10, 2, 0), 9)
        End Using
    End Sub

    <Fact>
    Public Sub MeterTextOfSevenOrMoreCharactersIsCutToSeven()
        Using form As New Demo_360X.Demo_360X
            Dim limit = Function(t As String) form.GetType().GetMethod("LimitText", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, {t})
            Assert.Equal("123456", limit("123456"))
            Assert.Equal("12.3456", limit("12.3456789"))
            ' Seven characters are kept by rounding, not by truncating: 1.99999999 becomes
            ' 2.00000. Values near zero of either sign become 0.00000, with no exponent or minus
            ' sign.
            Assert.Equal("2.00000", limit("1.99999999"))
            Assert.Equal("0.00000", limit("8.13151629364128E-16"))
            Assert.Equal("0.00000", limit("-1.55431223447522E-15"))
        End Using
    End Sub

End Class
