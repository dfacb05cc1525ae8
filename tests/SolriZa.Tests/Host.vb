Imports LockheedMartin.Prepar3D.SimConnect
Imports SolriZa
Imports Xunit

' The tests share the simulator stand-in's state, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A host as a program uses the library: it creates SimConnect_Main on a fresh simulator, connects
''' with manual receive and records what the library raises.
''' </summary>
Public Class Host
    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind to Sim. The field is created with the temp
    ''' folder path before the constructor body runs.
    ''' </summary>
    Public WithEvents Sim As New SimConnect_Main(IO.Path.GetTempPath())
    ''' <summary>
    ''' The three lists record values in the order the events arrive. Tests compare whole sequences,
    ''' such as {True, False} for connect then close.
    ''' </summary>
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Connected As New List(Of Boolean)
    Public ReadOnly Raised As New List(Of String)
    ''' <summary>
    ''' Each of these fields keeps only the latest value raised, so a test sees what the last
    ''' receive delivered.
    ''' </summary>
    Public General As SimConnectStructs.Struct1
    Public Instruments As SimConnectStructs.Struct3
    Public Environment As SimConnectStructs.Struct5
    Public Comms As SimConnectStructs.Struct9
    Public Ambient As SimConnectStructs.Struct12
    Public ReadOnly LocalAircraft As New List(Of String)
    Public ReadOnly Metars As New List(Of String)
    Public CloudState As Object()

    ''' <summary>
    ''' Reset clears the shared simulator state, including the call log that Calls searches.
    ''' Connecting passes True as the second argument for manual receive, and the single
    ''' MaualReceive takes the open reply, so a connected Host has already recorded simConnected
    ''' True.
    ''' </summary>
    Public Sub New(Optional connect As Boolean = True, Optional customMode As Boolean = False, Optional mapAircraftEvents As Boolean = False)
        Simulator.Reset()
        If connect Then
            Sim.connect(customMode, True, mapAircraftEvents)
            Sim.MaualReceive()
        End If
    End Sub

    Private Sub OnMessage(value As String) Handles Sim.sendSimconnectMessage
        Messages.Add(value)
    End Sub
    Private Sub OnConnected(value As Boolean) Handles Sim.simConnected
        Connected.Add(value)
    End Sub
    Private Sub OnGeneral(value As SimConnectStructs.Struct1) Handles Sim.sendGeneralData
        General = value
    End Sub
    Private Sub OnInstruments(value As SimConnectStructs.Struct3) Handles Sim.sendInstrumentData
        Instruments = value
    End Sub
    Private Sub OnEnvironment(value As SimConnectStructs.Struct5) Handles Sim.sendEnvironmentData
        Environment = value
    End Sub
    Private Sub OnComms(value As SimConnectStructs.Struct9) Handles Sim.sendCommsData
        Comms = value
    End Sub
    Private Sub OnAmbient(value As SimConnectStructs.Struct12) Handles Sim.sendAmbient
        Ambient = value
    End Sub
    Private Sub OnLocalAircraft(value As SimConnectStructs.Struct11) Handles Sim.sendLocalAC
        ' Only the ATC ID is kept per aircraft, enough to check which aircraft were sent and in
        ' what order.
        LocalAircraft.Add(value.LAC_ATCID)
    End Sub
    Private Sub OnWeather(value As SimConnectStructs.StructWeather) Handles Sim.sendWeatherData
        Metars.Add(value.METAR_Str)
    End Sub
    Private Sub OnCloudState(value As Object()) Handles Sim.sendCloudState
        CloudState = value
    End Sub
    Private Sub OnPaused(value As Boolean) Handles Sim.SimIsPaused
        ' Concatenating the Boolean gives text such as "paused True", the form EventTests compares
        ' against.
        Raised.Add("paused " & value)
    End Sub
    Private Sub OnRunning(value As Boolean) Handles Sim.SimIsRunning
        Raised.Add("running " & value)
    End Sub
    Private Sub OnCrashed() Handles Sim.simCrashed
        Raised.Add("crashed")
    End Sub
    Private Sub OnLocation() Handles Sim.LocationChanged
        Raised.Add("location")
    End Sub
    Private Sub OnFlightPlan(value As String) Handles Sim.FlightPlanLoaded
        Raised.Add("flight plan " & value)
    End Sub
    Private Sub OnMenuRequest() Handles Sim.MenuRequest
        Raised.Add("menu request")
    End Sub
    Private Sub OnMenuPress(value As Integer) Handles Sim.MenuPress
        Raised.Add("menu press " & value)
    End Sub
End Class

Public Module SimulatorLog
    ''' <summary>Lines of the simulator's call log that start with the text.</summary>
    Public Function Calls(start As String) As List(Of String)
        ' FindAll returns matching log lines in call order. Tests use it with Assert.Single to
        ' check a call happened exactly once, or with Assert.Equal to check a sequence.
        Return Simulator.CallLog.FindAll(Function(line) line.StartsWith(start))
    End Function
End Module
