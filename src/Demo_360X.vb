' Provides a Windows Forms front end for a multi-device supply system reached through the C3600
' API. On load it opens the API and lists the serial ports. Opening the system on the chosen port
' reads the system and device configurations, builds one control group per accelerator, bias or
' filament device (plus a corona bar per accelerator), and loads each output back into the GUI. A
' monitor timer then polls the meters of each valid device, averages them, shows and logs them,
' shuts down hot outputs and drives the corona bars. Setpoint changes from a scroll bar reach the
' device through an idle timer, and the init counter stops code-driven control changes from being
' sent to the device as if the user made them.
Imports Demo_360X.c3600

Partial Public Class Demo_360X

    ''' <summary>
    ''' Application version, shown only in the About box.
    ''' </summary>
    Const APP_VERSION_MAJOR As Integer = 2
    Const APP_VERSION_MINOR As Integer = 3
    Const APP_VERSION_BUILD As Integer = 0

    ''' <summary>
    ''' DLL version that OpenSystem requires, compared field by field against the packed ApiVersion.
    ''' </summary>
    Private Const NEED_DLL_VERSION_MAJOR As Integer = 4
    Private Const NEED_DLL_VERSION_MINOR As Integer = 2
    Private Const NEED_DLL_VERSION_BUILD As Integer = 0

    ''' <summary>
    ''' Passed as the system id to every system-level API call in this form, so the form drives a
    ''' single system.
    ''' </summary>
    Private Const sysid As Integer = 0

    Private sysinfo As New SYS_INFO
    ''' <summary>
    ''' Filled by C3600_GetSysConfig in OpenSystem; is_valid_syscfg receives that call's validity
    ''' flag, and SysConfigToGrid shows both.
    ''' </summary>
    Private syscfg As New SYS_CONFIG
    Private is_valid_syscfg As Integer
    ''' <summary>
    ''' The array is declared with upper bound DEVLIST_MAX, but every loop in the form walks indices
    ''' 0 to DEVLIST_MAX - 1, and that index is the API's device index.
    ''' </summary>
    Const DEVLIST_MAX As Integer = 32
    Dim sysdev_list(DEVLIST_MAX) As DEVLIST

    ''' <summary>
    ''' corona_list is indexed by an accelerator's type_index, not by its device index in
    ''' sysdev_list.
    ''' </summary>
    Const CORONA_MAX As Integer = 16
    Dim corona_list(CORONA_MAX) As CORONALIST
    ''' <summary>
    ''' Current setpoints are multiplied by this factor to fit the integer scroll bar, so one scroll
    ''' step on a current device is 0.0001 A.
    ''' </summary>
    Dim AMP2SCROLL_BAR_RANGE As Integer = 10000
    ''' <summary>
    ''' Length of the per-device ring of meter samples used for the displayed averages.
    ''' </summary>
    Dim METERTICKS As Integer = 25
    ''' <summary>
    ''' Shared ring position for all devices; -1 means no tick has run yet, which makes
    ''' CalcAverageMeterReadings seed the whole ring.
    ''' </summary>
    Dim metercnt As Integer = -1
    ''' <summary>
    ''' Rows are device indices and columns are ring slots; the three arrays stay in step with the
    ''' running sums kept in each DEVLIST entry.
    ''' </summary>
    Dim avg_Volts(DEVLIST_MAX, METERTICKS) As Double
    Dim avg_Amps(DEVLIST_MAX, METERTICKS) As Double
    Dim avg_DegC(DEVLIST_MAX, METERTICKS) As Double
    ''' <summary>
    ''' Last device whose scroll bar moved; the idle timer programs only this device.
    ''' </summary>
    Dim timer_devnum As Integer
    ''' <summary>
    ''' Temperature limit in °C for the shutdown check, replaced whenever TxtMaxTemp parses as a
    ''' number.
    ''' </summary>
    Dim Max_Temprature As Double = 60
    ''' <summary>
    ''' Filled by C3600_ApiOpen in the Load handler and decoded in OpenSystem and the About box.
    ''' </summary>
    Dim ApiVersion As Integer
    ''' <summary>
    ''' Counter that is above zero while the code itself changes a scroll bar or output checkbox;
    ''' the handlers then neither start the idle timer nor program the device.
    ''' </summary>
    Dim init As Integer = 0
    Const SETPOINT_BITS As Integer = 24
    Const METER_BITS As Integer = 23
    Const FINE_ADJUST_BITS As Integer = 16
    Dim SETPOINT_UNITS() As String = {"V", "A"}
    Const CAL_HI_FACTOR As Double = 0.9
    Const CAL_LO_FACTOR As Double = 0.4
    ''' <summary>
    ''' Monitor interval in milliseconds; LogToFile reloads it from TmrMonitor.Interval before
    ''' computing the period written in a log header.
    ''' </summary>
    Dim TICK As Integer = 100
    Dim CORONA_BY_VOLTAGE As Integer = 0    'If this option is V based, detcorona uses a different scale factor

    ''' <summary>
    ''' Marks a button yellow while a blocking action runs. The Static color is kept between calls,
    ''' so each True call must be followed by a False call; a second True call in a row would save
    ''' yellow as the color to restore.
    ''' </summary>
    Private Sub ActiveButton(ByVal btn As Button, ByVal active As Boolean)
        Static SavedColor As Color

        If active Then
            SavedColor = btn.BackColor
            btn.BackColor = System.Drawing.Color.Yellow
            ' Refresh repaints at once, so the highlight is visible before the caller blocks the
            ' UI thread.
            btn.Refresh()
        Else
            btn.BackColor = SavedColor
        End If
    End Sub

    Private Function LimitText(ByVal t As String) As String
        ' Text shorter than 7 characters is shown unchanged.
        If Len(t) < 7 Then
            LimitText = t
        Else
            ' Longer text is read back as a number, written in plain decimal form and cut to 7
            ' characters. Example: "12.3456789" shows as "12.3456", "8.1E-16" as "0.00000".
            LimitText = (Fix(Val(t) * 1.000001 * 100000) / 100000).ToString("0.00000").Substring(0, 7)
        End If
    End Function

    ''' <summary>
    ''' Returns the last len characters of s; Substring throws if s is shorter than len, which is
    ''' why the caller pads first.
    ''' </summary>
    Function RightString(ByVal s As String, ByVal len As Integer) As String
        RightString = s.Substring(s.Length - len, len)
    End Function

    ''' <summary>
    ''' Maps an event sender back to its device by comparing the sender's name with the names of
    ''' four controls in each valid group. This works because AddControlGroup adds a unique suffix,
    ''' for example "_A_0", to every control name. Returns -1 when no group matches.
    ''' </summary>
    Private Function FindDevice(ByRef WinCtrlName As String) As Integer
        Dim i As Integer
        For i = 0 To DEVLIST_MAX - 1
            If sysdev_list(i).valid Then
                If sysdev_list(i).sb_setpoint.Name = WinCtrlName Or sysdev_list(i).cb_meteren.Name = WinCtrlName Or sysdev_list(i).cb_outen.Name = WinCtrlName Or sysdev_list(i).cb_Log.Name = WinCtrlName Then
                    Return i
                End If
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Brings the form up in its one-column size, opens the API, fills the port list and clears
    ''' every device and corona slot before any system is opened.
    ''' </summary>
    Private Sub Demo_360X_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim i As Integer
        Dim portname As String

        Me.ClientSize = New Size(432, 480)
        Me.PnlSystem.Size = New Size(430, 390)
        ' ApiVersion must be set here before OpenSystem or the About box decodes it.
        C3600_ApiOpen(ApiVersion)

        'Fill the Com Port list
        For Each portname In My.Computer.Ports.SerialPortNames
            ComPortList.Items.Add(portname)
        Next
        If ComPortList.Items.Count > 0 Then
            ' The first port is preselected so that OpenSystem always has an item to parse when
            ' the list is not empty.
            ComPortList.SelectedIndex = 0
        End If

        'Fill device list array with zeroes
        For i = 0 To (DEVLIST_MAX - 1)
            sysdev_list(i).valid = 0
        Next
        For i = 0 To CORONA_MAX - 1
            corona_list(i).is_valid = 0
        Next
    End Sub

    Private Sub Demo_360X_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Closes the API when the form closes, pairing the C3600_ApiOpen call in the Load handler.
        C3600_ApiClose()
    End Sub

    ''' <summary>
    ''' Switches the form between its open and closed states. The port list can be changed only
    ''' while closed, the monitor timer runs only while open, and the progress group shows only
    ''' while closed. The button text set here is what OpenCloseSystem tests to choose its action.
    ''' </summary>
    Private Sub EnableGui(ByVal enable As Boolean)
        'enable progress bars
        Dim i As Integer
        PnlSystem.Enabled = enable
        BtnResetSystem.Enabled = enable
        ComPortList.Enabled = Not enable
        BtnOpenCloseSys.Text = IIf(enable, "Close", "Open")
        TmrMonitor.Enabled = enable
        GrpShutdown.Enabled = enable
        If Not enable Then
            'clear corona progress bars
            For i = 0 To CORONA_MAX - 1
                If corona_list(i).is_valid Then corona_list(i).pb_Corona.Value = 0
                corona_list(i).is_valid = 0
            Next
        End If
        GprProgress.Enabled = Not enable
        GprProgress.Visible = Not enable
        ' The three open-progress bars are reset on every switch, so a new open starts from zero.
        ProgressBar1.Value = 0
        ProgressBar2.Value = 0
        ProgressBar3.Value = 0
    End Sub

    ''' <summary>
    ''' Checks the DLL version, opens the system on the selected port, reads the system
    ''' configuration, then walks the device configurations by index until the API reports an error.
    ''' Each accelerator, bias or filament device gets a control group, and each accelerator also
    ''' gets a corona group. Its output is read back into the GUI and written to the device again.
    ''' Returns False after showing a message if the version or any open step fails.
    ''' </summary>
    Private Function OpenSystem() As Boolean

        Dim com_port_number As Integer
        Dim strnPort As String
        Dim column, slot As Integer
        Dim devcfg As New DEV_CONFIG
        Dim StrExt, group_title, descr_name As String
        Dim error_code As Integer
        Dim x As Integer
        Dim y As Integer
        Dim is_valid_devcfg As Integer
        Dim tabnum As Integer

        Dim fware_str As String = ""

        Dim Dll_Ver As String
        Dim Need_Ver As String
        Dim devaddr_str As String

        ' ApiVersion packs major in bits 24 to 31, minor in bits 16 to 23 and build in bits 0 to
        ' 15, so &H04020000 decodes as 4.2.0, the version required here.
        If Not ApiVersion >> 24 = (NEED_DLL_VERSION_MAJOR) Or Not (ApiVersion >> 16 And &HFF) = NEED_DLL_VERSION_MINOR Or Not (ApiVersion And &HFFFF) = NEED_DLL_VERSION_BUILD Then
            Dll_Ver = (ApiVersion >> 24).ToString() + "." + ((ApiVersion >> 16) And &HFF).ToString() + "." + (ApiVersion And &HFFFF).ToString()
            Need_Ver = NEED_DLL_VERSION_MAJOR.ToString() + "." + NEED_DLL_VERSION_MINOR.ToString() + "." & NEED_DLL_VERSION_BUILD.ToString()
            MsgBox("Error. Found c3600.dll Ver " & Dll_Ver & "  Need Ver " & Need_Ver, vbExclamation, "Error")
            Return False
        End If

        ' Mid from position 4 drops a three-letter prefix. For example, "COM3" gives "3", which
        ' becomes zero-based port 2. Text with no number gives Val 0 and so port -1.
        strnPort = Mid(ComPortList.SelectedItem, 4)
        com_port_number = Val(strnPort) - 1
        slot = 0
        column = 0
        ' Tab indices start at 15, and each group reserves 15 indices because a control group uses
        ' TabNum through TabNum + 14.
        tabnum = 15

        ' OpenSystem_progress is passed as the progress callback, so the three progress bars move
        ' while this call runs.
        error_code = C3600_OpenSystem_with_callback(sysid, com_port_number, -1, AddressOf OpenSystem_progress)

        ' Any nonzero API result counts as failure and jumps to the shared error message.
        If error_code Then GoTo error_handler

        error_code = C3600_GetSysConfig(sysid, syscfg, is_valid_syscfg, -1)
        If error_code Then GoTo error_handler
        SysConfigToGrid()

        Dim i As Integer = 0
        ' i is both the API device index and the sysdev_list slot, and the loop stops at the first
        ' index whose configuration cannot be read.
        While (C3600_GetDevConfig(sysid, i, devcfg, is_valid_devcfg, -1) = 0)     'device opened successfully
            ' Shows the device address as three fields: bits 3 and up, bits 1 to 2, and bit 0. For
            ' example, devaddr 13 (binary 1101) gives "1.2.1".
            devaddr_str = (devcfg.devaddr >> 3).ToString() + "." + ((devcfg.devaddr >> 1) And 3).ToString() + "." + (devcfg.devaddr And 1).ToString()
            ' The hex firmware version is left-padded with zeros and cut to its last four digits.
            ' For example, &H1A3 adds "01A3", and &H12345 adds "2345".
            fware_str = fware_str & RightString("0000000" & Hex(devcfg.fwversion), 4)
            sysdev_list(i).dev = devcfg
            StrExt = ""
            descr_name = ""
            group_title = ""

            ' Only these three device types get controls and a valid flag; other devices only add
            ' to the firmware string, and the setpoint calls below return at once for them.
            If devcfg.devtype = DEVTYPE.ACCELERATOR Or devcfg.devtype = DEVTYPE.BIAS Or devcfg.devtype = DEVTYPE.FILAMENT Then
                If devcfg.devtype = DEVTYPE.ACCELERATOR Then
                    sysdev_list(i).valid = 1
                    StrExt = "_A_" & devcfg.type_index
                    group_title = "Accelerator " & devcfg.type_index + 1
                    descr_name = "Voltage to set"
                    ' Each slot is 92 pixels high and each column 422 pixels wide. The corona
                    ' group sits 48 pixels below the accelerator's own group, and the extra slot
                    ' step keeps the next group below it.
                    x = 6 + column * 422             'compute X control position +/-
                    y = 70 + slot * 92 + 48

                    ' The corona group is stored under the accelerator's type_index, and the
                    ' monitor timer looks it up under the same index.
                    AddCoronaGroup(devcfg.type_index, StrExt, x, y, tabnum)
                    tabnum = tabnum + 15

                    slot = slot + 1
                End If
                If devcfg.devtype = DEVTYPE.BIAS Then
                    sysdev_list(i).valid = 1
                    StrExt = "_B_" & devcfg.type_index
                    group_title = "Bias " & devcfg.type_index + 1
                    descr_name = "Voltage to set"
                End If
                If devcfg.devtype = DEVTYPE.FILAMENT Then
                    sysdev_list(i).valid = 1
                    StrExt = "_F_" & devcfg.type_index
                    group_title = "Fillament " & devcfg.type_index + 1
                    descr_name = "Current to set"
                End If


                ' Example: the first accelerator at column 0, slot 0 puts its corona group at (6,
                ' 118), then its own group at slot 1, (6, 162), and leaves slot at 2.
                x = 6 + column * 422
                y = 70 + slot * 92
                ' Passing i ties the new controls to sysdev_list(i), which is the slot FindDevice
                ' and the timer use.
                AddControlGroup(i, StrExt, group_title, x, y, tabnum, descr_name, is_valid_devcfg)
                tabnum = tabnum + 15

                slot = slot + 1
                ' After every fourth slot the layout changes column. From column 0 it moves to
                ' column 1 and rewinds slot by 4 so the rows line up. From column 1 it goes
                ' back to column 0 and continues at row 4. This check runs only after the control
                ' group's own increment.
                If slot Mod 4 = 0 Then
                    If column = 0 Then
                        slot = slot - 4
                        column = 1
                    Else
                        column = 0
                    End If
                End If
            End If

            ' Separators after each device's firmware digits: a colon after an accelerator, two
            ' spaces after a NONE device of index 1, nothing after a NONE device of index 3, and a
            ' dash otherwise.
            If devcfg.devtype = DEVTYPE.ACCELERATOR Then
                fware_str = fware_str & ":"
            ElseIf devcfg.devtype = DEVTYPE.NONE And devcfg.type_index = 1 Then
                fware_str = fware_str & "  "
            ElseIf devcfg.devtype = DEVTYPE.NONE And devcfg.type_index = 3 Then
                'nothing
            Else
                fware_str = fware_str & "-"
            End If

            ' The device's current output is loaded into the scroll bar and checkbox under init,
            ' then written straight back to the device, so the GUI and the device agree from the
            ' start.
            ReadDevSetpoint(i)
            ' Stops any idle timer that is pending, since ProgramSetpoint on the next line already
            ' writes this device.
            TmrScrollIdle.Stop()
            ProgramSetpoint(i)
            i += 1
        End While

        LblFWVersion.Text = "Ver." & fware_str

        ' More than one cluster uses the two-column layout, so the form and panel are widened to
        ' fit column 1 at x 428.
        If syscfg.num_clusters > 1 Then
            Me.ClientSize = New Size(860, 480)
            Me.PnlSystem.Size = New Size(860, 390)
        Else
            Me.ClientSize = New Size(432, 480)
            Me.PnlSystem.Size = New Size(430, 390)
        End If

        EnableGui(True)
        Me.ResumeLayout(True)
        Return True
' Reached only through GoTo, because the success path returns above; the API's own error text is
' appended to the code.
error_handler:
        MsgBox("Error opening system: (" & error_code & ") " & C3600_GetErrorString(error_code), vbExclamation, "Error")
        Return False
    End Function

    ''' <summary>
    ''' Stops the GUI first, which halts the monitor timer and clears the corona flags before the
    ''' system is closed, then clears the device flags and disposes every dynamic group.
    ''' </summary>
    Private Sub CloseSystem()
        Dim i As Integer
        EnableGui(False)
        C3600_CloseSystem(sysid)
        For i = 0 To (DEVLIST_MAX - 1)
            sysdev_list(i).valid = 0
        Next
        DevEmptyGrid()
        SysEmptyGrid()
    End Sub

    ''' <summary>
    ''' The button text chooses the action. After a failed open, the text is set to "Close", so the
    ''' next click runs CloseSystem, which tidies any partial state and sets the text back to
    ''' "Open".
    ''' </summary>
    Private Sub OpenCloseSystem(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOpenCloseSys.Click
        Call ActiveButton(BtnOpenCloseSys, True)

        If BtnOpenCloseSys.Text = "Open" Then
            If Not OpenSystem() Then
                BtnOpenCloseSys.Text = "Close"
            End If
        Else
            CloseSystem()
        End If
        Call ActiveButton(BtnOpenCloseSys, False)


    End Sub

    Private Sub BtnResetSystem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnResetSystem.Click
        ' Resets the system through the API; the GUI state is left as it is.
        C3600_SysReset(sysid, 0, -1)
    End Sub

    ''' <summary>
    ''' Shows the application version and the DLL version, decoded the same way as in OpenSystem.
    ''' </summary>
    Private Sub BtnAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAbout.Click
        Dim Dll_Ver As String
        Dim App_Ver As String
        Dll_Ver = (ApiVersion >> 24).ToString() + "." + ((ApiVersion >> 16) And &HFF).ToString() + "." + (ApiVersion And &HFFFF).ToString()
        App_Ver = APP_VERSION_MAJOR.ToString() + "." + APP_VERSION_MINOR.ToString() + "." & APP_VERSION_BUILD.ToString()
        Dim msg = "RENDAREN" & vbCrLf
        msg = msg & "  Demo_360X version : " & App_Ver & vbCrLf & "  mid-3600 DLL API version : "
        msg = msg & Dll_Ver & vbCrLf
        MessageBox.Show(msg, "About", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
    End Sub

    Private Sub DevEmptyGrid()
        Dim i As Integer
        ' The groups are taken off the panel by reference, because CloseSystem and EnableGui have
        ' already cleared the valid flags.
        For i = 0 To (DEVLIST_MAX - 1)
            ' Disposing a group also removes it from the panel along with its child controls.
            ' Setting the reference to Nothing keeps a later close from disposing it twice.
            If sysdev_list(i).Grp IsNot Nothing Then sysdev_list(i).Grp.Dispose()
            sysdev_list(i).Grp = Nothing
        Next
        For i = 0 To CORONA_MAX - 1
            If corona_list(i).Grp IsNot Nothing Then corona_list(i).Grp.Dispose()
            corona_list(i).Grp = Nothing
        Next
    End Sub

    Private Sub SysEmptyGrid()
        ' Clears the system fields filled by SysConfigToGrid.
        ChkValidSysConfig.Checked = False
        txtModel.Text = ""
        txtClusters.Text = ""
        TxtSerialNumber.Text = ""
    End Sub

    Private Sub SysConfigToGrid()
        ' The integer validity flag converts to Boolean, so any nonzero value checks the box.
        ChkValidSysConfig.Checked = is_valid_syscfg
        txtModel.Text = syscfg.model
        txtClusters.Text = syscfg.num_clusters
        TxtSerialNumber.Text = syscfg.serial_num
    End Sub

    ''' <summary>
    ''' Builds one device's group of fourteen controls at the given position and names each one with
    ''' StrExt so that FindDevice can map events back to devnum. It then wires the log, scroll and
    ''' output handlers, sizes the scroll bar from the device's setpoint range and resets that
    ''' device's logging settings.
    ''' </summary>
    Private Sub AddControlGroup(ByVal devnum As Integer, ByVal StrExt As String, ByVal Grp_Text As String, ByVal GrpX As Integer, ByVal GrpY As Integer, ByVal TabNum As Integer, _
                ByVal DscrSetpoint As String, ByVal is_valid_devcfg As Integer)

        'create group
        sysdev_list(devnum).Grp = New System.Windows.Forms.GroupBox
        'create command Buttons/Checkboxes
        sysdev_list(devnum).ChkValidDevConfig = New System.Windows.Forms.CheckBox()

        sysdev_list(devnum).cb_outen = New System.Windows.Forms.CheckBox()
        sysdev_list(devnum).cb_Log = New System.Windows.Forms.CheckBox
        sysdev_list(devnum).cb_meteren = New System.Windows.Forms.CheckBox
        'Scroll bars(setpoint)
        sysdev_list(devnum).sb_setpoint = New System.Windows.Forms.HScrollBar

        'labels for each control
        sysdev_list(devnum).LblSetpoint = New System.Windows.Forms.Label
        sysdev_list(devnum).LblVMeter = New System.Windows.Forms.Label()
        sysdev_list(devnum).LblTMeter = New System.Windows.Forms.Label
        sysdev_list(devnum).LblIMeter = New System.Windows.Forms.Label
        sysdev_list(devnum).DscrSetpoint = New System.Windows.Forms.Label
        sysdev_list(devnum).DscrVMeter = New System.Windows.Forms.Label
        sysdev_list(devnum).DscrTMeter = New System.Windows.Forms.Label
        sysdev_list(devnum).DscrIMeter = New System.Windows.Forms.Label
        sysdev_list(devnum).LblIMeterUnits = New System.Windows.Forms.Label

        ' Layout is suspended on the group, panel and form while controls are added, and resumed
        ' in the same nesting after the group is placed on the panel.
        sysdev_list(devnum).Grp.SuspendLayout()
        PnlSystem.SuspendLayout()
        Me.SuspendLayout()

        'group box
        ' 
        sysdev_list(devnum).Grp.Controls.Add(sysdev_list(devnum).ChkValidDevConfig)
        sysdev_list(devnum).Grp.Controls.Add(sysdev_list(devnum).cb_outen)
        sysdev_list(devnum).Grp.Controls.Add(sysdev_list(devnum).cb_Log)
        sysdev_list(devnum).Grp.Controls.Add(sysdev_list(devnum).cb_meteren)
        sysdev_list(devnum).Grp.Controls.Add(sysdev_list(devnum).sb_setpoint)
        sysdev_list(devnum).Grp.Controls.Add(sysdev_list(devnum).LblSetpoint)
        sysdev_list(devnum).Grp.Controls.Add(sysdev_list(devnum).LblVMeter)
        sysdev_list(devnum).Grp.Controls.Add(sysdev_list(devnum).LblTMeter)
        sysdev_list(devnum).Grp.Controls.Add(sysdev_list(devnum).LblIMeter)
        sysdev_list(devnum).Grp.Controls.Add(sysdev_list(devnum).DscrSetpoint)
        sysdev_list(devnum).Grp.Controls.Add(sysdev_list(devnum).DscrVMeter)
        sysdev_list(devnum).Grp.Controls.Add(sysdev_list(devnum).DscrTMeter)
        sysdev_list(devnum).Grp.Controls.Add(sysdev_list(devnum).DscrIMeter)
        sysdev_list(devnum).Grp.Controls.Add(sysdev_list(devnum).LblIMeterUnits)

        sysdev_list(devnum).Grp.Location = New System.Drawing.Point(GrpX, GrpY)
        sysdev_list(devnum).Grp.Name = "Grp" & StrExt
        sysdev_list(devnum).Grp.Size = New System.Drawing.Size(419, 87)
        sysdev_list(devnum).Grp.TabIndex = TabNum
        sysdev_list(devnum).Grp.TabStop = False
        sysdev_list(devnum).Grp.Text = Grp_Text

        '
        'chkOutputEnable
        '
        sysdev_list(devnum).cb_outen.AutoSize = True
        sysdev_list(devnum).cb_outen.Location = New System.Drawing.Point(10, 23)
        sysdev_list(devnum).cb_outen.Name = "chkOutputEnable" & StrExt
        sysdev_list(devnum).cb_outen.Size = New System.Drawing.Size(94, 17)
        sysdev_list(devnum).cb_outen.TabIndex = TabNum + 1
        sysdev_list(devnum).cb_outen.Text = "Output Enable"
        sysdev_list(devnum).cb_outen.UseVisualStyleBackColor = True
        '
        'ChkValid
        '
        sysdev_list(devnum).ChkValidDevConfig.AutoSize = True
        ' Disabled because it only displays the validity flag reported for the device
        ' configuration.
        sysdev_list(devnum).ChkValidDevConfig.Enabled = False
        sysdev_list(devnum).ChkValidDevConfig.Location = New System.Drawing.Point(107, 23)
        sysdev_list(devnum).ChkValidDevConfig.Name = "ChkValidDevConfig" & StrExt
        sysdev_list(devnum).ChkValidDevConfig.Size = New System.Drawing.Size(49, 17)
        sysdev_list(devnum).ChkValidDevConfig.TabIndex = TabNum + 2
        sysdev_list(devnum).ChkValidDevConfig.Text = "Valid"
        sysdev_list(devnum).ChkValidDevConfig.UseVisualStyleBackColor = True
        '
        ' show a description of setpoint
        '
        sysdev_list(devnum).DscrSetpoint.AutoSize = True
        sysdev_list(devnum).DscrSetpoint.Location = New System.Drawing.Point(184, 9)
        sysdev_list(devnum).DscrSetpoint.Name = "DscrSetpoint" & StrExt
        sysdev_list(devnum).DscrSetpoint.Size = New System.Drawing.Size(72, 13)
        sysdev_list(devnum).DscrSetpoint.TabIndex = TabNum + 3
        sysdev_list(devnum).DscrSetpoint.Text = DscrSetpoint
        '
        'show current setpoint
        '
        sysdev_list(devnum).LblSetpoint.AutoSize = True
        sysdev_list(devnum).LblSetpoint.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        sysdev_list(devnum).LblSetpoint.Location = New System.Drawing.Point(184, 25)
        sysdev_list(devnum).LblSetpoint.MinimumSize = New System.Drawing.Size(76, 0)
        sysdev_list(devnum).LblSetpoint.Name = "LblSetpoint" & StrExt
        sysdev_list(devnum).LblSetpoint.Size = New System.Drawing.Size(76, 15)
        sysdev_list(devnum).LblSetpoint.TabIndex = TabNum + 4
        sysdev_list(devnum).LblSetpoint.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkLogEnable
        '
        sysdev_list(devnum).cb_Log.AutoSize = True
        sysdev_list(devnum).cb_Log.Location = New System.Drawing.Point(329, 9)
        sysdev_list(devnum).cb_Log.Name = "cb_Log" & StrExt
        sysdev_list(devnum).cb_Log.Size = New System.Drawing.Size(44, 17)
        sysdev_list(devnum).cb_Log.TabIndex = TabNum + 5
        sysdev_list(devnum).cb_Log.Text = "Log"
        sysdev_list(devnum).cb_Log.UseVisualStyleBackColor = True
        '
        '
        ' chkMeter eneable
        '
        sysdev_list(devnum).cb_meteren.AutoSize = True
        ' Meters start enabled, so the monitor timer reads this device from its first tick.
        sysdev_list(devnum).cb_meteren.Checked = True
        sysdev_list(devnum).cb_meteren.CheckState = System.Windows.Forms.CheckState.Checked
        sysdev_list(devnum).cb_meteren.Location = New System.Drawing.Point(329, 27)
        sysdev_list(devnum).cb_meteren.Name = "chkMeterScan" & StrExt
        sysdev_list(devnum).cb_meteren.Size = New System.Drawing.Size(89, 17)
        sysdev_list(devnum).cb_meteren.TabIndex = TabNum + 6
        sysdev_list(devnum).cb_meteren.Text = "Meter Enable"
        sysdev_list(devnum).cb_meteren.UseVisualStyleBackColor = True
        '
        ' setpoint scroll bars
        '
        sysdev_list(devnum).sb_setpoint.LargeChange = 500
        sysdev_list(devnum).sb_setpoint.Location = New System.Drawing.Point(5, 45)
        sysdev_list(devnum).sb_setpoint.Maximum = 5000
        sysdev_list(devnum).sb_setpoint.Name = "scrollSetpoint" & StrExt
        sysdev_list(devnum).sb_setpoint.Size = New System.Drawing.Size(409, 19)
        sysdev_list(devnum).sb_setpoint.TabIndex = TabNum + 7
        '
        ' voltage meter label
        '
        sysdev_list(devnum).DscrVMeter.AutoSize = True
        sysdev_list(devnum).DscrVMeter.Location = New System.Drawing.Point(7, 69)
        sysdev_list(devnum).DscrVMeter.Name = "DscrVMeter" & StrExt
        sysdev_list(devnum).DscrVMeter.Size = New System.Drawing.Size(72, 13)
        sysdev_list(devnum).DscrVMeter.TabIndex = TabNum + 8
        sysdev_list(devnum).DscrVMeter.Text = "Voltage meter"
        '
        ' voltage meter value
        '
        sysdev_list(devnum).LblVMeter.AutoSize = True
        sysdev_list(devnum).LblVMeter.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        sysdev_list(devnum).LblVMeter.Location = New System.Drawing.Point(79, 69)
        sysdev_list(devnum).LblVMeter.MinimumSize = New System.Drawing.Size(76, 0)
        sysdev_list(devnum).LblVMeter.Name = "LblVMeter" & StrExt
        sysdev_list(devnum).LblVMeter.Size = New System.Drawing.Size(76, 15)
        sysdev_list(devnum).LblVMeter.TabIndex = TabNum + 9
        '
        ' degrees celsius indicator
        ' 
        sysdev_list(devnum).DscrTMeter.AutoSize = True
        sysdev_list(devnum).DscrTMeter.Location = New System.Drawing.Point(169, 69)
        sysdev_list(devnum).DscrTMeter.Name = "DscrTMeter" & StrExt
        sysdev_list(devnum).DscrTMeter.Size = New System.Drawing.Size(18, 13)
        sysdev_list(devnum).DscrTMeter.TabIndex = TabNum + 10
        sysdev_list(devnum).DscrTMeter.Text = "°C"
        '
        ' temperature meter value
        '
        sysdev_list(devnum).LblTMeter.AutoSize = True
        sysdev_list(devnum).LblTMeter.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        sysdev_list(devnum).LblTMeter.Location = New System.Drawing.Point(189, 69)
        sysdev_list(devnum).LblTMeter.MinimumSize = New System.Drawing.Size(76, 0)
        sysdev_list(devnum).LblTMeter.Name = "LblTMeter" & StrExt
        sysdev_list(devnum).LblTMeter.Size = New System.Drawing.Size(76, 15)
        sysdev_list(devnum).LblTMeter.TabIndex = TabNum + 11
        '
        ' current meter label
        '
        sysdev_list(devnum).DscrIMeter.AutoSize = True
        sysdev_list(devnum).DscrIMeter.Location = New System.Drawing.Point(274, 69)
        sysdev_list(devnum).DscrIMeter.Name = "DscrIMeter" & StrExt
        sysdev_list(devnum).DscrIMeter.Size = New System.Drawing.Size(41, 13)
        sysdev_list(devnum).DscrIMeter.TabIndex = TabNum + 12
        sysdev_list(devnum).DscrIMeter.Text = "Current"
        '
        ' current meter value
        '
        sysdev_list(devnum).LblIMeter.AutoSize = True
        sysdev_list(devnum).LblIMeter.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        sysdev_list(devnum).LblIMeter.Location = New System.Drawing.Point(319, 69)
        sysdev_list(devnum).LblIMeter.MinimumSize = New System.Drawing.Size(76, 0)
        sysdev_list(devnum).LblIMeter.Name = "LblIMeter" & StrExt
        sysdev_list(devnum).LblIMeter.Size = New System.Drawing.Size(76, 15)
        sysdev_list(devnum).LblIMeter.TabIndex = TabNum + 13
        '
        ' current units 
        '
        sysdev_list(devnum).LblIMeterUnits.AutoSize = True
        sysdev_list(devnum).LblIMeterUnits.Location = New System.Drawing.Point(398, 69)
        sysdev_list(devnum).LblIMeterUnits.Name = "LblIMeterUnits" & StrExt
        sysdev_list(devnum).LblIMeterUnits.Size = New System.Drawing.Size(14, 13)
        sysdev_list(devnum).LblIMeterUnits.TabIndex = TabNum + 14
        sysdev_list(devnum).LblIMeterUnits.Text = "A"

        'add the group to the Panel (whew!)
        PnlSystem.Controls.Add(sysdev_list(devnum).Grp)
        sysdev_list(devnum).Grp.ResumeLayout(False)
        sysdev_list(devnum).Grp.PerformLayout()
        PnlSystem.ResumeLayout(False)
        Me.ResumeLayout(False)

        'set up callback functions
        AddHandler sysdev_list(devnum).cb_Log.CheckedChanged, AddressOf cb_Log_CheckedChanged
        AddHandler sysdev_list(devnum).sb_setpoint.ValueChanged, AddressOf SetpointScrollChanged
        AddHandler sysdev_list(devnum).cb_outen.CheckedChanged, AddressOf chkOutputEnableChanged

        sysdev_list(devnum).ChkValidDevConfig.Checked = is_valid_devcfg

        ' calculate the scroll bar range (hi res or low res) for V or A
        Dim LargeChange As Integer
        Dim Maximum As Integer
        ' On a voltage device the scroll value is in volts and the current label reads in micro
        ' units, matching the factor of 1000000 applied in the monitor timer. On a current device
        ' the scroll value is amps times AMP2SCROLL_BAR_RANGE.
        If sysdev_list(devnum).dev.setpoint_type = SIGTYPE.VOLTS Then
            sysdev_list(devnum).LblIMeterUnits.Text = "uA" 'not very sensible but ...
            ' A WinForms scroll bar can only reach Maximum - LargeChange + 1, so Maximum is raised
            ' by LargeChange - 1. Example: a range max of 30000 V gives LargeChange 300 and
            ' Maximum 30299, and the top reachable value is 30000.
            LargeChange = sysdev_list(devnum).dev.range(sysdev_list(devnum).dev.setpoint_type).max / 100 'segment scroll bar into 100 pieces
            Maximum = sysdev_list(devnum).dev.range(sysdev_list(devnum).dev.setpoint_type).max + LargeChange - 1
        Else
            sysdev_list(devnum).LblIMeterUnits.Text = "A"
            ' Example: a current range max of 5 A gives LargeChange 500 and Maximum 50499, so the
            ' top reachable value 50000 stands for 5 A. Fractional results are rounded when they
            ' are stored as Integer.
            LargeChange = sysdev_list(devnum).dev.range(sysdev_list(devnum).dev.setpoint_type).max * AMP2SCROLL_BAR_RANGE / 100 '//segment scroll bar into 100 pieces
            Maximum = sysdev_list(devnum).dev.range(sysdev_list(devnum).dev.setpoint_type).max * AMP2SCROLL_BAR_RANGE + LargeChange - 1
        End If
        sysdev_list(devnum).sb_setpoint.Maximum = Maximum
        sysdev_list(devnum).sb_setpoint.LargeChange = LargeChange
        sysdev_list(devnum).sb_setpoint.SmallChange = 1
        ' A log line averages 200 monitor ticks by default, until the log dialog changes it.
        sysdev_list(devnum).TicksPerLog = 200
        sysdev_list(devnum).TxtLogfileName = ""
        ' A new group starts with Log clear, so logging from an earlier open does not go on.
        sysdev_list(devnum).EnableLog = False

        sysdev_list(devnum).Grp.Enabled = True
    End Sub

    ''' <summary>
    ''' Builds the corona group for one accelerator, with a single progress bar ranging from 0 to
    ''' 1000, and marks the corona slot valid so that EnableGui can later zero its bar.
    ''' </summary>
    Private Sub AddCoronaGroup(ByVal coronanum As Integer, _
                              ByVal StrExt As String, _
                              ByVal GrpX As Integer, _
                              ByVal GrpY As Integer, _
                              ByVal TabNum As Integer)

        'create group
        corona_list(coronanum).Grp = New System.Windows.Forms.GroupBox
        'create a progress bar
        corona_list(coronanum).pb_Corona = New System.Windows.Forms.ProgressBar
        corona_list(coronanum).is_valid = 1

        corona_list(coronanum).Grp.SuspendLayout()

        PnlSystem.SuspendLayout()
        Me.SuspendLayout()

        '
        ' group box
        ' 
        corona_list(coronanum).Grp.Controls.Add(corona_list(coronanum).pb_Corona)
        corona_list(coronanum).Grp.Location = New System.Drawing.Point(GrpX, GrpY)
        corona_list(coronanum).Grp.Name = "Grp_Corona" & StrExt
        corona_list(coronanum).Grp.Size = New System.Drawing.Size(419, 39)
        corona_list(coronanum).Grp.TabIndex = TabNum + 0
        corona_list(coronanum).Grp.TabStop = False
        corona_list(coronanum).Grp.Text = "Corona detector"
        corona_list(coronanum).Grp.Visible = True

        '
        ' corona meter is a progress bar
        '
        corona_list(coronanum).pb_Corona.Location = New System.Drawing.Point(14, 18)
        ' 1000 matches the upper clamp the monitor timer applies before it sets the bar's value.
        corona_list(coronanum).pb_Corona.Maximum = 1000
        corona_list(coronanum).pb_Corona.Name = "pb_Corona" & StrExt
        corona_list(coronanum).pb_Corona.Size = New System.Drawing.Size(390, 10)
        corona_list(coronanum).pb_Corona.TabIndex = TabNum + 1
        'add the group to the Panel (whew!)
        PnlSystem.Controls.Add(corona_list(coronanum).Grp)

        corona_list(coronanum).Grp.ResumeLayout(False)
        corona_list(coronanum).Grp.PerformLayout()
        PnlSystem.ResumeLayout(False)
        Me.ResumeLayout(False)
        corona_list(coronanum).Grp.Visible = True
        corona_list(coronanum).Grp.Enabled = True
    End Sub

    ''' <summary>
    ''' Runs when a Log box changes. When the box is checked, it shows the setup dialog filled with
    ''' the device's current settings. OK stores the settings, and when logging is enabled it also
    ''' sets NewLog and zeroes the counter, so the next meter tick starts a fresh average. Any other
    ''' result unchecks the box, which reenters this handler with the box clear and turns logging
    ''' off.
    ''' </summary>
    Private Sub cb_Log_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim setup_form As New setup_log
        Dim msgbox_ret As MsgBoxResult
        Dim devnum As Integer

        devnum = FindDevice(sender.name)

        If sysdev_list(devnum).cb_Log.Checked Then
            setup_form.ChkEnableLog.Checked = sysdev_list(devnum).EnableLog
            setup_form.TxtLogfileName.Text = sysdev_list(devnum).TxtLogfileName
            setup_form.TicksPerLog.Text = sysdev_list(devnum).TicksPerLog
            ' ShowDialog returns a DialogResult, and comparing it to MsgBoxResult.Ok works because
            ' both enums give OK the value 1.
            msgbox_ret = setup_form.ShowDialog()
            If msgbox_ret = MsgBoxResult.Ok Then
                sysdev_list(devnum).EnableLog = setup_form.ChkEnableLog.Checked
                sysdev_list(devnum).TxtLogfileName = setup_form.TxtLogfileName.Text
                ' The dialog text is converted implicitly to an Integer, so a non-numeric entry
                ' fails that conversion.
                sysdev_list(devnum).TicksPerLog = setup_form.TicksPerLog.Text
                If setup_form.ChkEnableLog.Checked Then
                    sysdev_list(devnum).NewLog = True
                    sysdev_list(devnum).tickcnt = 0
                Else
                    sysdev_list(devnum).cb_Log.Checked = False
                End If
            Else ' do not allow user to click on cancel if checkbox unchecked
                sysdev_list(devnum).cb_Log.Checked = False
            End If
        Else
            sysdev_list(devnum).EnableLog = False
        End If
        ' The dialog is created on every change, so it is disposed on every path out of the
        ' handler.
        setup_form.Dispose()
    End Sub

    ''' <summary>
    ''' Opens the file in append mode for each line, which creates the file if it is missing, then
    ''' closes it, so no handle stays open between log lines.
    ''' </summary>
    Private Sub LogLine(ByRef txt As String, ByRef FileName As String)
        Dim objWriter As IO.StreamWriter
        objWriter = IO.File.AppendText(FileName)
        objWriter.WriteLine(txt)
        objWriter.Flush()
        objWriter.Close()
    End Sub

    ''' <summary>
    ''' Called once per monitor tick while logging is on. It adds the tick's readings to running
    ''' sums and writes one averaged line every TicksPerLog ticks. The first call after NewLog
    ''' writes a header only when the file does not exist yet, so an existing file just receives
    ''' more lines.
    ''' </summary>
    Private Sub LogToFile(ByVal devnum As Integer, ByVal Volts As Double, ByVal Amps As Double, ByVal DegC As Integer)

        'log file creation/header
        If sysdev_list(devnum).NewLog Then
            Dim ObjWriter As IO.StreamWriter
            Dim txt_header As String
            Dim log_timer As Integer
            Dim TimeTag As System.DateTime = TimeOfDay

            ' An empty file name unchecks Log, which through cb_Log_CheckedChanged clears
            ' EnableLog, so later ticks stop calling this method.
            If sysdev_list(devnum).TxtLogfileName.Length = 0 Then
                sysdev_list(devnum).cb_Log.Checked = False
                Exit Sub
            End If

            If IO.File.Exists(sysdev_list(devnum).TxtLogfileName) = False Then
                ObjWriter = IO.File.CreateText(sysdev_list(devnum).TxtLogfileName)
                txt_header = TimeTag
                txt_header = txt_header.PadRight(25, " ")
                TICK = Me.TmrMonitor.Interval
                ' Example: 200 ticks at a 100 ms interval gives a logged period of 20 seconds.
                log_timer = sysdev_list(devnum).TicksPerLog * TICK / 1000
                txt_header = txt_header & sysdev_list(devnum).TicksPerLog & " times averaged, " & log_timer & "seconds period"
                ObjWriter.WriteLine(txt_header)
                ObjWriter.Flush()
                ObjWriter.Close()
            End If
            sysdev_list(devnum).NewLog = False
            sysdev_list(devnum).log_Volts = 0
            sysdev_list(devnum).log_Amps = 0
            sysdev_list(devnum).log_DegC = 0
        End If

        sysdev_list(devnum).log_Volts = sysdev_list(devnum).log_Volts + Volts
        sysdev_list(devnum).log_Amps = sysdev_list(devnum).log_Amps + Amps
        sysdev_list(devnum).log_DegC = sysdev_list(devnum).log_DegC + DegC
        ' tickcnt runs from 0 to TicksPerLog - 1, so with TicksPerLog 200 the 200th summed sample
        ' triggers the average and resets the sums.
        If sysdev_list(devnum).tickcnt < sysdev_list(devnum).TicksPerLog - 1 Then
            sysdev_list(devnum).tickcnt = sysdev_list(devnum).tickcnt + 1
        Else
            Dim AverageVolts As Double
            Dim AverageAmps As Double
            Dim AverageDegC As Double
            Dim MessageText As String

            AverageVolts = sysdev_list(devnum).log_Volts / sysdev_list(devnum).TicksPerLog
            AverageAmps = sysdev_list(devnum).log_Amps / sysdev_list(devnum).TicksPerLog
            AverageDegC = sysdev_list(devnum).log_DegC / sysdev_list(devnum).TicksPerLog
            ' Writes the average voltage (width 10, up to 2 decimals) and current (width 12, up to
            ' 9 decimals). The current is whatever the caller passed, which is in micro units for
            ' voltage devices.
            MessageText = String.Format("{0,10:#.##} {1,12:#.#########}", AverageVolts, AverageAmps)
            LogLine(MessageText, sysdev_list(devnum).TxtLogfileName)
            sysdev_list(devnum).tickcnt = 0
            sysdev_list(devnum).log_Volts = 0
            sysdev_list(devnum).log_Amps = 0
            sysdev_list(devnum).log_DegC = 0
        End If
    End Sub

    ''' <summary>
    ''' Keeps a moving average of the last METERTICKS readings per device as a running sum. On the
    ''' very first tick, each slot and the sum are seeded with the current reading, so the first
    ''' average equals it. Later ticks subtract the sample in the shared metercnt slot and store the
    ''' new one. Example: with 25 slots at 10 V, a 35 V reading moves the sum from 250 to 275, so
    ''' the average becomes 11. sysdev is ByRef, so the sums persist in sysdev_list.
    ''' </summary>
    Private Sub CalcAverageMeterReadings(ByVal devnum As Integer, ByRef sysdev As DEVLIST, ByVal Volts As Double, ByVal Amps As Double, ByVal DegC As Double, ByRef out_Volts As Double, ByRef out_Amps As Double, ByRef out_DegC As Double)

        If (metercnt = -1) Then
            For i As Integer = 0 To METERTICKS - 1
                avg_Volts(devnum, i) = Volts
                avg_Amps(devnum, i) = Amps
                avg_DegC(devnum, i) = DegC
            Next
            sysdev.avgVMeter = Volts * METERTICKS
            sysdev.avgIMeter = Amps * METERTICKS
            sysdev.avgTMeter = DegC * METERTICKS
        Else
            sysdev.avgVMeter = sysdev.avgVMeter + Volts - avg_Volts(devnum, metercnt)
            sysdev.avgIMeter = sysdev.avgIMeter + Amps - avg_Amps(devnum, metercnt)
            sysdev.avgTMeter = sysdev.avgTMeter + DegC - avg_DegC(devnum, metercnt)
            avg_Volts(devnum, metercnt) = Volts
            avg_Amps(devnum, metercnt) = Amps
            avg_DegC(devnum, metercnt) = DegC
        End If

        out_Volts = sysdev.avgVMeter / METERTICKS
        out_Amps = sysdev.avgIMeter / METERTICKS
        out_DegC = sysdev.avgTMeter / METERTICKS

    End Sub

    ''' <summary>
    ''' Estimates corona activity from the second difference of successive readings. Each difference
    ''' is clamped to plus or minus 10% of the reading, and the absolute value is then low-passed
    ''' into sysdev.det with weight 1/fcn. A zero reading resets det, and a repeat of the last
    ''' reading leaves it unchanged. Example: with det 0, lasti 10 and lastdi1 0, a reading of 10.5
    ''' gives di 0.5, di1 0.5 and det 0.1.
    ''' </summary>
    Private Function detcorona(ByRef sysdev As DEVLIST, ByVal i_or_v As Double) As Double
        Static fcn As Double = 5

        If i_or_v = 0 Then
            sysdev.det = 0
            Return sysdev.det
        End If

        If i_or_v = sysdev.lasti Then Return sysdev.det

        Dim di As Double
        Dim Limit As Double = i_or_v * 0.1
        Dim LimitNeg As Double = -Limit
        Dim di1 As Double

        'limit di and di1 to +- LIMIT to reduce effect of jump of I on corona detection
        di = i_or_v - sysdev.lasti
        ' When the step continues in the same direction as the last one, di1 is 0 and det decays
        ' by one fifth; in that case di is stored unclamped.
        If ((di > 0 And sysdev.lastdi1 > 0) Or (di < 0 And sysdev.lastdi1 < 0)) Then
            di1 = 0
        Else
            If (di > Limit) Then
                di = Limit
            ElseIf (di < LimitNeg) Then
                di = LimitNeg
            End If

            di1 = di - sysdev.lastdi1

            If (di1 > Limit) Then
                di1 = Limit
            ElseIf (di1 < LimitNeg) Then
                di1 = LimitNeg
            End If
        End If

        Dim d2i As Double = Math.Abs(di1) - sysdev.det

        sysdev.det = sysdev.det + d2i / fcn
        sysdev.lasti = i_or_v
        ' lastdi1 receives the first difference di, which the next call compares against.
        sysdev.lastdi1 = di

        detcorona = sysdev.det
    End Function

    ''' <summary>
    ''' For each valid device with meters enabled, it reads voltage, current and temperature and
    ''' shows their moving averages. It logs the averages when logging is on and switches off an
    ''' enabled output when the averaged temperature reaches the limit. For accelerators with meter
    ''' and output enabled, it then feeds the raw reading to the corona detector. The shared ring
    ''' position advances once after all devices, so each device uses the same slot on a given tick.
    ''' </summary>
    Private Sub TmrMonitor_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TmrMonitor.Tick
        Dim devnum As Integer
        Dim tempdblI As Double
        Dim tempdblV As Double

        Dim devcfg As New DEV_CONFIG
        Dim CoronaLvl As Integer

        For devnum = 0 To (DEVLIST_MAX - 1)
            If sysdev_list(devnum).valid Then
                'read and display meters for ACCEL/FILAMENT/GRIDS
                If sysdev_list(devnum).cb_meteren.Checked Then
                    Dim dblT As Double
                    Dim intV As Integer
                    Dim intI As Integer
                    Dim Volts As Double
                    Dim Amps As Double
                    Dim DegC As Double
                    Dim ShownCurrent As Double
                    devcfg = sysdev_list(devnum).dev
                    ' Meter indices 0 to 2 are read into separate variables. The raw voltage and
                    ' current stay in tempdblV and tempdblI for the corona detector, while the
                    ' averages go to the labels and the log.
                    C3600_GetMeter(sysid, devcfg.devtype, devcfg.type_index, 0, tempdblV, intV, -1)
                    C3600_GetMeter(sysid, devcfg.devtype, devcfg.type_index, 1, tempdblI, intI, -1)
                    C3600_GetMeter(sysid, devcfg.devtype, devcfg.type_index, 2, dblT, Nothing, -1)  ' degrees C for device
                    Call CalcAverageMeterReadings(devnum, sysdev_list(devnum), tempdblV, tempdblI, dblT, Volts, Amps, DegC)
                    If sysdev_list(devnum).dev.setpoint_type = SIGTYPE.VOLTS Then
                        ' Voltage-setpoint devices show current times 1000000, matching the "uA"
                        ' unit label set in AddControlGroup.
                        ShownCurrent = Amps * 1000000
                    Else
                        ShownCurrent = Amps
                    End If
                    sysdev_list(devnum).LblVMeter.Text = LimitText(Volts.ToString)
                    sysdev_list(devnum).LblIMeter.Text = LimitText(ShownCurrent.ToString)
                    sysdev_list(devnum).LblTMeter.Text = LimitText(DegC.ToString)

                    If sysdev_list(devnum).EnableLog Then
                        LogToFile(devnum, Volts, ShownCurrent, DegC)
                    Else
                        ' While logging is off, NewLog stays set and the counter stays 0, so
                        ' turning logging on starts a fresh header check and average.
                        sysdev_list(devnum).NewLog = True
                        sysdev_list(devnum).tickcnt = 0
                    End If

                    Dim devstatus As Integer
                    If cb_ShutdownEn.Checked Then
                        If sysdev_list(devnum).cb_outen.Checked Then
                            ' The check uses the 25-sample average, so a short temperature spike
                            ' must raise the average past the limit before the output is switched
                            ' off.
                            If DegC >= Max_Temprature Then
                                devstatus = C3600_SetOutput(sysid, sysdev_list(devnum).dev.devtype, sysdev_list(devnum).dev.type_index, 0, 0, -1)
                                'only if C3600_SetOutput is not returning an error message will the changes take effect 
                                'else leave checkbox and scroll bar until we actually shutdown the device.
                                If devstatus = 0 Then 'C3600_SetOutput=C3600_SUCCESS then C3600_SUCCESS=0
                                    ' These changes fire the scroll and output-enable handlers
                                    ' with init at 0, which write the same zero, disabled state to
                                    ' the device again; the scroll handler fires only if the value
                                    ' was not already 0.
                                    sysdev_list(devnum).sb_setpoint.Value = 0
                                    sysdev_list(devnum).cb_outen.Checked = False
                                    sysdev_list(devnum).LblSetpoint.Text = 0
                                End If
                            End If
                        End If
                    End If
                End If

                ' devcfg and the readings are this device's only once its meters were read above.
                If sysdev_list(devnum).cb_meteren.Checked And devcfg.devtype = DEVTYPE.ACCELERATOR And sysdev_list(devnum).cb_outen.Checked Then
                    If CORONA_BY_VOLTAGE Then 'if up option is V based, the detcorona function uses a different scele factor 
                        'this hopefully will help as when higher corona levels conduce more voltage than current
                        CoronaLvl = detcorona(sysdev_list(devnum), tempdblV) * 100
                    Else
                        CoronaLvl = detcorona(sysdev_list(devnum), tempdblI) * 1000000000
                    End If
                    ' ensure within the progress bar range
                    CoronaLvl = Math.Max(0, CoronaLvl)
                    CoronaLvl = Math.Min(1000, CoronaLvl)
                    ' The bar is looked up by the accelerator's type_index, the same index
                    ' AddCoronaGroup used.
                    corona_list(devcfg.type_index).pb_Corona.Value = CoronaLvl
                End If
            End If
        Next

        'circular array storing METERTICKS readings used for a running sum
        If metercnt = -1 Then metercnt = 0
        metercnt = metercnt + 1
        If metercnt >= METERTICKS Then metercnt = 0
    End Sub

    ''' <summary>
    ''' Default indexed property over a device's scroll value, used as Me(devnum). Setting it clamps
    ''' negative values to 0 and raises init around the assignment, so the ValueChanged handler
    ''' updates the label without starting the idle timer. A value above the bar's Maximum is not
    ''' clamped, and the scroll bar raises ArgumentOutOfRangeException.
    ''' </summary>
    Default Public Property SetpointScrollValue(ByVal devnum As Integer) As Integer
        Get
            Return sysdev_list(devnum).sb_setpoint.Value
        End Get
        Set(ByVal Value As Integer)
            init = init + 1
            If Value < 0 Then Value = 0
            sysdev_list(devnum).sb_setpoint.Value = Value
            init = init - 1
            ' The label shows amps as the value divided by AMP2SCROLL_BAR_RANGE; for example,
            ' 12345 shows 1.2345.
            sysdev_list(devnum).LblSetpoint.Text = IIf(sysdev_list(devnum).dev.setpoint_type = SIGTYPE.AMPS, Value / AMP2SCROLL_BAR_RANGE, Value).ToString()
        End Set
    End Property

    ''' <summary>
    ''' Handles scroll bar movement: it updates the setpoint label at once and leaves the device
    ''' write to the idle timer. Only the last moved device is remembered, so if two bars move
    ''' before the timer ticks, only the second is programmed.
    ''' </summary>
    Private Sub SetpointScrollChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim devnum As Integer
        Dim tempdbl As Double

        devnum = FindDevice(sender.name)
        If devnum >= 0 And devnum < DEVLIST_MAX Then
            timer_devnum = devnum
            tempdbl = sysdev_list(devnum).sb_setpoint.Value
            ' devide by forc conversion factor
            If sysdev_list(devnum).dev.setpoint_type = SIGTYPE.AMPS Then tempdbl = tempdbl / AMP2SCROLL_BAR_RANGE
            sysdev_list(devnum).LblSetpoint.Text = tempdbl.ToString()

            ' Start does nothing more if the timer is already running, so moving the bar again
            ' does not push the write later.
            If init = 0 Then
                TmrScrollIdle.Start()
            End If
        Else
            ' Reached when the sender is not part of any valid group.
            MsgBox("Error Finding control: (" & sender.name & ") ", vbExclamation, "Error")
        End If
    End Sub

    ''' <summary>
    ''' Writes a device's setpoint from its scroll bar and its output state from its checkbox in one
    ''' API call. Current values are divided back to amps, so a scroll value of 12345 sends 1.2345
    ''' A. Devices without a valid flag are skipped.
    ''' </summary>
    Private Sub ProgramSetpoint(ByVal devnum As Integer)
        Dim setpoint As Double
        Dim outputEN As Integer

        If sysdev_list(devnum).valid = 0 Then Exit Sub

        Dim devtype As DEVTYPE = sysdev_list(devnum).dev.devtype
        Dim regnum As Integer = sysdev_list(devnum).dev.type_index
        setpoint = sysdev_list(devnum).sb_setpoint.Value
        ' A checked box converts to -1, not 1, under VB's Boolean-to-Integer rule, and an
        ' unchecked box converts to 0.
        outputEN = sysdev_list(devnum).cb_outen.Checked
        If sysdev_list(devnum).dev.setpoint_type = SIGTYPE.AMPS Then setpoint = setpoint / AMP2SCROLL_BAR_RANGE
        Dim status As Integer = C3600_SetOutput(sysid, devtype, regnum, setpoint, outputEN, -1)

    End Sub

    ''' <summary>
    ''' Reads a device's setpoint and output state from the API and loads them into the GUI. Amps
    ''' are scaled to scroll units, and the Double is rounded when it passes through the Integer
    ''' default property.
    ''' </summary>
    Private Sub ReadDevSetpoint(ByVal devnum As Integer)
        Dim setpoint As Double
        Dim outputEN As Integer

        If sysdev_list(devnum).valid = 0 Then Exit Sub

        Dim devtype As DEVTYPE = sysdev_list(devnum).dev.devtype
        Dim regnum As Integer = sysdev_list(devnum).dev.type_index
        Dim status As Integer = C3600_GetOutput(sysid, devtype, regnum, setpoint, outputEN, -1)
        ' Example: 2.5 A on a current device loads scroll value 25000. init keeps the checkbox
        ' change from programming the device.
        If sysdev_list(devnum).dev.setpoint_type = SIGTYPE.AMPS Then setpoint = setpoint * AMP2SCROLL_BAR_RANGE
        Me(devnum) = setpoint
        init = init + 1
        ' Any nonzero outputEN checks the box.
        sysdev_list(devnum).cb_outen.Checked = outputEN
        init = init - 1
    End Sub

    ''' <summary>
    ''' Stopping first makes the timer fire once per start and program only the device in
    ''' timer_devnum.
    ''' </summary>
    Private Sub TmrScrollIdle_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TmrScrollIdle.Tick
        TmrScrollIdle.Stop()
        ProgramSetpoint(timer_devnum)
    End Sub

    ''' <summary>
    ''' Programs a device when the user toggles its output. Changes made by the code under init are
    ''' ignored, because ReadDevSetpoint and similar callers handle the device themselves.
    ''' </summary>
    Private Sub chkOutputEnableChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim devnum As Integer
        devnum = FindDevice(sender.name)
        If init Then Exit Sub
        ProgramSetpoint(devnum)
    End Sub

    ''' <summary>
    ''' Progress callback for C3600_OpenSystem_with_callback. Phases 0, 1 and 2 drive bars 1, 2 and
    ''' 3. Phase 1 also fills bar 1 and clears bar 3, so each phase-1 step restarts the phase-2 bar.
    ''' Each call sleeps 100 ms, which slows the open by that much per step.
    ''' </summary>
    Public Sub OpenSystem_progress(ByVal phase As Integer, _
    ByVal stepnum As Integer, _
    ByVal steptotal As Integer)

        If phase = 0 Then 'initial
            ProgressBar1.Maximum = steptotal
            ProgressBar1.Value = stepnum
        End If
        If phase = 1 Then
            ProgressBar2.Maximum = steptotal
            ProgressBar2.Value = stepnum
            ProgressBar1.Value = ProgressBar1.Maximum
            ProgressBar3.Value = 0
        End If
        If phase = 2 Then
            ProgressBar3.Maximum = steptotal
            ProgressBar3.Value = stepnum
        End If

        System.Threading.Thread.Sleep(100)
    End Sub

    Private Sub TxtMaxTemp_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtMaxTemp.TextChanged
        Dim mT As Double
        ' A text that does not parse keeps the previous limit and shows a message. This includes
        ' an empty box while the user retypes the value.
        If Double.TryParse(TxtMaxTemp.Text, mT) Then
            Max_Temprature = mT
        Else
            MsgBox("Error parsing the decimal number: (" & TxtMaxTemp.Text & ") ", vbExclamation, "Error")
        End If
    End Sub

    Private Sub cb_ShutdownEn_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cb_ShutdownEn.CheckedChanged
        ' Only a warning; the monitor timer reads the checkbox on every tick to decide on
        ' shutdown.
        If cb_ShutdownEn.Checked Then
            MsgBox("Warning: Only instuments with meters enabled will be shutdown when their measured temperature exceeds The Max Temperature. ", vbInformation, "Information")
        End If
    End Sub

End Class
