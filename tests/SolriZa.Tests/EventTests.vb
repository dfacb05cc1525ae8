Imports LockheedMartin.Prepar3D.SimConnect
Imports SolriZa
Imports Xunit

Public Class EventTests

    <Fact>
    Public Sub SimulatorEventsReachTheHost()
        Dim host As New Host()
        Dim connection As SimConnect = host.Sim.p3d_simconnect
        ' Each of these events is posted with data 1. EVENT_SIM with 1 reads as running True, and
        ' both EVENT_MENUREQUEST and EVENT_MENUHOTKEY raise MenuRequest, so "menu request" appears
        ' twice in the expected list.
        For Each id As SimConnectEnums.EVENT_ID In {SimConnectEnums.EVENT_ID.EVENT_PAUSED, SimConnectEnums.EVENT_ID.EVENT_UNPAUSED, SimConnectEnums.EVENT_ID.EVENT_SIM,
                SimConnectEnums.EVENT_ID.EVENT_CRASHRESET, SimConnectEnums.EVENT_ID.EVENT_LOCATIONCHANGED, SimConnectEnums.EVENT_ID.EVENT_MENUREQUEST, SimConnectEnums.EVENT_ID.EVENT_MENUHOTKEY}
            connection.Post(New SIMCONNECT_RECV_EVENT With {.uEventID = id, .dwData = 1})
        Next
        connection.Post(New SIMCONNECT_RECV_EVENT With {.uEventID = SimConnectEnums.EVENT_ID.EVENT_MENUPRESS, .dwData = 2})
        ' A loaded flight raises LocationChanged without its file name, while a loaded flight plan
        ' passes its file name on. Every posted message is handled by the single receive, in
        ' posting order.
        connection.Post(New SIMCONNECT_RECV_EVENT_FILENAME With {.uEventID = SimConnectEnums.EVENT_ID.EVENT_FLIGHTLOADED, .szFileName = "a.fxml"})
        connection.Post(New SIMCONNECT_RECV_EVENT_FILENAME With {.uEventID = SimConnectEnums.EVENT_ID.EVENT_FLIGHTPLANLOADED, .szFileName = "b.pln"})
        host.Sim.MaualReceive()
        Assert.Equal({"paused True", "paused False", "running True", "crashed", "location", "menu request", "menu request", "menu press 2", "location", "flight plan b.pln"}, host.Raised)
    End Sub

    <Fact>
    Public Sub SimulatorExceptionsAreNamed()
        Dim host As New Host()
        host.Sim.p3d_simconnect.Post(New SIMCONNECT_RECV_EXCEPTION With {.dwException = SIMCONNECT_EXCEPTION.WEATHER_UNABLE_TO_GET_OBSERVATION})
        ' An exception code that the library does not name, here 999, is reported as UNKOWN ERROR.
        host.Sim.p3d_simconnect.Post(New SIMCONNECT_RECV_EXCEPTION With {.dwException = 999})
        host.Sim.MaualReceive()
        Assert.Contains("Sim Msg: Exception received: SIMCONNECT_EXCEPTION_WEATHER_UNABLE_TO_GET_OBSERVATION", host.Messages)
        Assert.Contains("Sim Msg: Exception received: UNKOWN ERROR", host.Messages)
    End Sub

End Class
