Imports LockheedMartin.Prepar3D.SimConnect
Imports Xunit

Public Class DataTests

    <Fact>
    Public Sub AircraftDataReachesTheHost()
        Dim host As New Host()
        ' Aircraft(0) is keyed by simulation variable names, and a ":n" suffix selects an indexed
        ' variable such as COM 1 or COM 2. Every value is set before the single receive, and each
        ' struct is replaced by that receive.
        Dim user As Dictionary(Of String, Object) = Simulator.Aircraft(0)
        user("TITLE") = "Test Plane"
        user("ATC ID") = "N123"
        user("AIRSPEED TRUE") = 120
        user("PLANE LATITUDE") = 47.5
        user("COM ACTIVE FREQUENCY:1") = 118.5
        user("COM STATUS:2") = 3
        host.Sim.MaualReceive()
        Assert.Equal("Test Plane", host.General.title)
        Assert.Equal("N123", host.General.ATCID)
        ' The integer 120 comes back as the Single 120.0F, so the struct field converts the stored
        ' value.
        Assert.Equal(120.0F, host.Instruments.airspeedTrue)
        Assert.Equal(47.5, host.Environment.latitude)
        Assert.Equal(118.5, host.Comms.com1frequency)
        Assert.Equal(3, host.Comms.com2status)
    End Sub

    <Fact>
    Public Sub EnvironmentDataKeepsItsLastFields()
        Dim host As New Host()
        Dim user As Dictionary(Of String, Object) = Simulator.Aircraft(0)
        ' These five keys cover the environment struct's last fields, so a missing or misordered
        ' field there shows up as a wrong value.
        user("SURFACE TYPE") = 4
        user("IS SLEW ACTIVE") = True
        user("ENGINE TYPE") = 1
        user("NUMBER OF ENGINES") = 2
        user("SIMULATION RATE") = 8
        host.Sim.MaualReceive()
        Assert.Equal(4, host.Environment.SurfaceType)
        Assert.True(host.Environment.SlewActive)
        Assert.Equal(1, host.Environment.EngineType)
        Assert.Equal(2, host.Environment.EngineNumber)
        Assert.Equal(8, host.Environment.SimulationRate)
    End Sub

    <Fact>
    Public Sub FirstTitledGeneralDataMarksTheConnection()
        Dim host As New Host()
        ' After closeConnection raises False, the next receive of general data with a title raises
        ' True again. The sequence is therefore True, False, True, and the status reads true.
        host.Sim.closeConnection()
        host.Sim.MaualReceive()
        Assert.Equal({True, False, True}, host.Connected)
        Assert.True(host.Sim.RequestConnectedStatus())
    End Sub

    <Fact>
    Public Sub LightFlagsAreSingleBitsInTheOrderTheLightStatesAreRead()
        ' The array order is the order in which light states are read. Each entry must be the
        ' single bit 1 << index: Nav 1, Beacon 2, Landing 4, and so on up to Cabin 512.
        Dim lights As SimConnectEnums.LIGHT_STATES() = {SimConnectEnums.LIGHT_STATES.Nav, SimConnectEnums.LIGHT_STATES.Beacon, SimConnectEnums.LIGHT_STATES.Landing,
            SimConnectEnums.LIGHT_STATES.Taxi, SimConnectEnums.LIGHT_STATES.Strobe, SimConnectEnums.LIGHT_STATES.Panel, SimConnectEnums.LIGHT_STATES.Recognition,
            SimConnectEnums.LIGHT_STATES.Wing, SimConnectEnums.LIGHT_STATES.Logo, SimConnectEnums.LIGHT_STATES.Cabin}
        For bit As Integer = 0 To lights.Length - 1
            Assert.Equal(1 << bit, CInt(lights(bit)))
        Next
    End Sub

    <Fact>
    Public Sub UnknownRequestIdIsReported()
        Dim host As New Host()
        ' Request ID 99 matches no request, and its one-element data array carries only Nothing.
        ' The reply is reported by number instead of reaching a struct.
        host.Sim.p3d_simconnect.Post(New SIMCONNECT_RECV_SIMOBJECT_DATA With {.dwRequestID = 99, .dwData = {Nothing}})
        host.Sim.MaualReceive()
        Assert.Contains("Sim Msg: Unknown request ID: 99", host.Messages)
    End Sub

    <Fact>
    Public Sub EveryAircraftIsSentToTheHost()
        Dim host As New Host()
        Simulator.Aircraft(0)("ATC ID") = "USER"
        Dim other As Dictionary(Of String, Object) = Simulator.AddAircraft()
        other("ATC ID") = "OTHER"
        other("PLANE LATITUDE") = 1
        ' Request_LocalAC yields one sendLocalAC per aircraft. Host keeps only each ATC ID, so the
        ' list shows both aircraft, the user first.
        host.Sim.Request_LocalAC()
        host.Sim.MaualReceive()
        Assert.Equal({"USER", "OTHER"}, host.LocalAircraft)
    End Sub

End Class
