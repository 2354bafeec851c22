''' <summary>
''' One device's readings and screen controls. Being a Structure, a copy has its own field values,
''' so changes to a copy don't reach the original.
''' </summary>
Structure DEVLIST
    Dim valid As Integer
    Dim dev As c3600.DEV_CONFIG
    Dim Grp As GroupBox
    Dim ChkValidDevConfig As CheckBox
    Dim DscrSetpoint As Label
    Dim DscrVMeter As Label
    Dim DscrTMeter As Label
    Dim DscrIMeter As Label
    Dim LblIMeterUnits As Label
    Dim sb_setpoint As HScrollBar
    Dim cb_outen As CheckBox
    Dim cb_meteren As CheckBox
    Dim LblSetpoint As Label
    Dim LblVMeter As Label
    Dim LblIMeter As Label
    Dim LblTMeter As Label
    ' Last reading values from the C3600
    Dim avgVMeter As Double
    Dim avgIMeter As Double
    Dim avgTMeter As Double
    ' Variables for teh Derivative Filter
    Dim lasti As Double
    Dim lastdi1 As Double
    Dim det As Double
    '--------------------------------------
    Dim cb_Log As CheckBox
    Dim EnableLog As Boolean
    Dim TxtLogfileName As String
    ''' <summary>
    ''' Counted in 100 ms ticks, per the setup form's label: the default of 100 logs once every 10
    ''' s.
    ''' </summary>
    Dim TicksPerLog As Integer
    Dim NewLog As Boolean
    'Current values read from the instrument to pass to the logfile. 
    Dim log_Volts As Double
    Dim log_Amps As Double
    Dim log_DegC As Double
    'Increment with each sample read. Compare to TicksPerLog to decide if we write to the log.
    Dim tickcnt As Integer
End Structure

Structure CORONALIST
    Dim is_valid As Integer
    Dim Grp As GroupBox
    Dim pb_Corona As ProgressBar
End Structure
