' Stand-in for the c3600 DLL and the high-voltage supply system that it drives over a serial
' port. Neither the Windows DLL nor the supplies can be had here, so this module simulates both in
' memory, holding only what the program calls. It is not the real API.
Public Module c3600

    Public Enum DEVTYPE
        NONE
        ACCELERATOR
        BIAS
        FILAMENT
    End Enum

    Public Enum SIGTYPE
        VOLTS = 0
        AMPS = 1
    End Enum

    Public Structure SIGRANGE
        Dim max As Double
    End Structure

    Public Structure DEV_CONFIG
        Dim devaddr As Integer
        Dim fwversion As Integer
        Dim devtype As DEVTYPE
        Dim type_index As Integer
        Dim setpoint_type As SIGTYPE
        ' Full scale of each signal, indexed by SIGTYPE.
        Dim range() As SIGRANGE
    End Structure

    Public Structure SYS_CONFIG
        Dim model As String
        Dim num_clusters As Integer
        Dim serial_num As String
    End Structure

    ' The program declares one and reads nothing from it.
    Public Class SYS_INFO
    End Class

    Public Delegate Sub OPEN_PROGRESS_CALLBACK(ByVal phase As Integer, ByVal stepnum As Integer, ByVal steptotal As Integer)

    ' 4.2.0: major in the top 8 bits, minor in the next 8, build in the low 16.
    Private Const API_VERSION As Integer = &H4020000
    Private Const ERR_API_CLOSED As Integer = 1
    Private Const ERR_NOT_OPEN As Integer = 2
    Private Const ERR_NO_DEVICE As Integer = 3

    ' Every cluster lists its devices in this order, so a supply's place in its cluster is its
    ' DEVTYPE.
    Private ReadOnly CLUSTER_DEVICES() As DEVTYPE = {DEVTYPE.NONE, DEVTYPE.ACCELERATOR, DEVTYPE.BIAS, DEVTYPE.FILAMENT, DEVTYPE.NONE}
    Private Const MAX_CLUSTERS As Integer = 2
    Private Const FW_VERSION As Integer = &H2300
    Private Const SERIAL_NUM As String = "SIM00001"
    ' Indexed by DEVTYPE: full scale volts and amps, and the load on a volts supply or the
    ' filament's own resistance, in ohms.
    Private ReadOnly FULL_VOLTS() As Double = {0, 30000, 3000, 10}
    Private ReadOnly FULL_AMPS() As Double = {0, 0.0005, 0.0005, 5}
    Private ReadOnly LOAD_OHMS() As Double = {0, 100000000.0, 10000000.0, 2}
    Private Const AMBIENT_DEGC As Double = 25
    Private Const DEGC_PER_WATT As Double = 0.8
    Private Const FULL_DEGC As Double = 100
    Private Const METER_FULL_COUNT As Integer = &H7FFFFF

    Private api_open As Boolean
    Private open_sysid As Integer = -1
    Private num_clusters As Integer
    ' What each supply holds, by its number in the system, for as long as the program runs.
    Private setpoints(MAX_CLUSTERS * CLUSTER_DEVICES.Length - 1) As Double
    Private enables(MAX_CLUSTERS * CLUSTER_DEVICES.Length - 1) As Integer

    Public Function C3600_ApiOpen(ByRef version As Integer) As Integer
        api_open = True
        version = API_VERSION
        Return 0
    End Function

    Public Function C3600_ApiClose() As Integer
        api_open = False
        open_sysid = -1
        Return 0
    End Function

    ''' <summary>
    ''' Any port opens. Phase 0 finds the clusters, phase 1 reads their devices and phase 2 starts
    ''' them, one step a cluster. C3600_CLUSTERS=1 in the environment leaves one cluster.
    ''' </summary>
    Public Function C3600_OpenSystem_with_callback(ByVal sysid As Integer, ByVal port As Integer, ByVal timeout As Integer, ByVal callback As OPEN_PROGRESS_CALLBACK) As Integer
        If Not api_open Then Return ERR_API_CLOSED
        num_clusters = IIf(Environment.GetEnvironmentVariable("C3600_CLUSTERS") = "1", 1, MAX_CLUSTERS)
        For phase As Integer = 0 To 2
            For stepnum As Integer = 1 To num_clusters
                callback(phase, stepnum, num_clusters)
            Next
        Next
        open_sysid = sysid
        Return 0
    End Function

    Public Function C3600_CloseSystem(ByVal sysid As Integer) As Integer
        If sysid <> open_sysid Then Return ERR_NOT_OPEN
        open_sysid = -1
        Return 0
    End Function

    ''' <summary>
    ''' Sets every setpoint to 0 and every output off.
    ''' </summary>
    Public Function C3600_SysReset(ByVal sysid As Integer, ByVal mode As Integer, ByVal timeout As Integer) As Integer
        If sysid <> open_sysid Then Return ERR_NOT_OPEN
        Array.Clear(setpoints, 0, setpoints.Length)
        Array.Clear(enables, 0, enables.Length)
        Return 0
    End Function

    Public Function C3600_GetSysConfig(ByVal sysid As Integer, ByRef cfg As SYS_CONFIG, ByRef valid As Integer, ByVal timeout As Integer) As Integer
        If sysid <> open_sysid Then Return ERR_NOT_OPEN
        cfg.model = "3600"
        cfg.num_clusters = num_clusters
        cfg.serial_num = SERIAL_NUM
        valid = 1
        Return 0
    End Function

    ''' <summary>
    ''' index counts every device of every cluster; past the last one it returns ERR_NO_DEVICE.
    ''' </summary>
    Public Function C3600_GetDevConfig(ByVal sysid As Integer, ByVal index As Integer, ByRef cfg As DEV_CONFIG, ByRef valid As Integer, ByVal timeout As Integer) As Integer
        If sysid <> open_sysid Then Return ERR_NOT_OPEN
        If index < 0 Or index >= num_clusters * CLUSTER_DEVICES.Length Then Return ERR_NO_DEVICE
        Dim cluster As Integer = index \ CLUSTER_DEVICES.Length
        Dim place As Integer = index Mod CLUSTER_DEVICES.Length
        Dim range(1) As SIGRANGE

        cfg.devtype = CLUSTER_DEVICES(place)
        ' A supply is numbered by its cluster; the two NONE devices of cluster n are 2n and 2n + 1.
        cfg.type_index = IIf(cfg.devtype = DEVTYPE.NONE, cluster * 2 + IIf(place = 0, 0, 1), cluster)
        ' Cluster above bit 2, the place below it.
        cfg.devaddr = (cluster << 3) Or place
        cfg.fwversion = FW_VERSION + cfg.devtype
        cfg.setpoint_type = IIf(cfg.devtype = DEVTYPE.FILAMENT, SIGTYPE.AMPS, SIGTYPE.VOLTS)
        range(SIGTYPE.VOLTS).max = FULL_VOLTS(cfg.devtype)
        range(SIGTYPE.AMPS).max = FULL_AMPS(cfg.devtype)
        cfg.range = range
        valid = 1
        Return 0
    End Function

    Public Function C3600_SetOutput(ByVal sysid As Integer, ByVal devtype As DEVTYPE, ByVal index As Integer, ByVal setpoint As Double, ByVal enable As Integer, ByVal timeout As Integer) As Integer
        Dim dev As Integer
        Dim status As Integer = FindSupply(sysid, devtype, index, dev)
        If status Then Return status
        setpoints(dev) = setpoint
        enables(dev) = enable
        Return 0
    End Function

    ''' <summary>
    ''' Returns what C3600_SetOutput last stored.
    ''' </summary>
    Public Function C3600_GetOutput(ByVal sysid As Integer, ByVal devtype As DEVTYPE, ByVal index As Integer, ByRef setpoint As Double, ByRef enable As Integer, ByVal timeout As Integer) As Integer
        Dim dev As Integer
        Dim status As Integer = FindSupply(sysid, devtype, index, dev)
        If status Then Return status
        setpoint = setpoints(dev)
        enable = enables(dev)
        Return 0
    End Function

    ''' <summary>
    ''' Channel 0 is volts, 1 amps and 2 degrees C; raw is the reading in 23-bit counts of full
    ''' scale. A volts supply drives its setpoint into a fixed load, the filament its setpoint
    ''' current through its own resistance, and the temperature rises with the output power.
    ''' </summary>
    Public Function C3600_GetMeter(ByVal sysid As Integer, ByVal devtype As DEVTYPE, ByVal index As Integer, ByVal channel As Integer, ByRef value As Double, ByRef raw As Integer, ByVal timeout As Integer) As Integer
        Dim dev As Integer
        Dim status As Integer = FindSupply(sysid, devtype, index, dev)
        If status Then Return status
        Dim volts As Double = 0
        Dim amps As Double = 0
        If enables(dev) Then
            If devtype = DEVTYPE.FILAMENT Then
                amps = setpoints(dev)
                volts = amps * LOAD_OHMS(devtype)
            Else
                volts = setpoints(dev)
                amps = volts / LOAD_OHMS(devtype)
            End If
        End If
        Dim readings() As Double = {volts, amps, AMBIENT_DEGC + DEGC_PER_WATT * volts * amps}
        Dim fullscale() As Double = {FULL_VOLTS(devtype), FULL_AMPS(devtype), FULL_DEGC}
        value = readings(channel)
        raw = value / fullscale(channel) * METER_FULL_COUNT
        Return 0
    End Function

    Public Function C3600_GetErrorString(ByVal code As Integer) As String
        Select Case code
            Case 0
                Return "Success"
            Case ERR_API_CLOSED
                Return "API not open"
            Case ERR_NOT_OPEN
                Return "System not open"
            Case ERR_NO_DEVICE
                Return "No such device"
            Case Else
                Return "Unknown error"
        End Select
    End Function

    ''' <summary>
    ''' Returns 0 and the supply's number in dev, or the error for a closed system or a device that
    ''' the system lacks.
    ''' </summary>
    Private Function FindSupply(ByVal sysid As Integer, ByVal devtype As DEVTYPE, ByVal index As Integer, ByRef dev As Integer) As Integer
        If sysid <> open_sysid Then Return ERR_NOT_OPEN
        If devtype = DEVTYPE.NONE Or index < 0 Or index >= num_clusters Then Return ERR_NO_DEVICE
        dev = index * CLUSTER_DEVICES.Length + devtype
        Return 0
    End Function

End Module
