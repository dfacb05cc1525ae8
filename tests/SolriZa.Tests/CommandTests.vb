Imports LockheedMartin.Prepar3D.SimConnect
Imports SolriZa
Imports Xunit

Public Class CommandTests

    <Fact>
    Public Sub FailureAndDoorEventsAreSentOnlyWhenMapped()
        Dim host As New Host(mapAircraftEvents:=True)
        For id As Integer = -1 To 12
            host.Sim.SendEvents(id)
        Next
        Dim names As String() = {"ENGINE1_FAILURE", "ENGINE2_FAILURE", "ENGINE3_FAILURE", "ENGINE4_FAILURE", "STATIC_PORT_BLOCKAGE", "PITOT_BLOCKAGE",
            "ELECTRICAL_FAILURE", "VACUUM_FAILURE", "HYDRAULIC_FAILURE", "TOTAL_BRAKE_FAILURE", "AIRCRAFT_EXIT", "JETWAY"}
        Assert.Equal(Array.ConvertAll(names, Function(name) "TransmitClientEvent 0 TOGGLE_" & name & " 0 GROUP0 GROUPID_IS_PRIORITY"), Calls("TransmitClientEvent"))

        Dim unmapped As New Host()
        unmapped.Sim.SendEvents(11)
        unmapped.Sim.MaualReceive()
        Assert.Contains("Sim Msg: Exception received: SIMCONNECT_EXCEPTION_UNRECOGNIZED_ID", unmapped.Messages)
    End Sub

    <Fact>
    Public Sub AttitudeCorrectionsReachTheUserAircraftWhenTheControlsAreCentred()
        Dim host As New Host()
        host.Sim.SendRotationZ(New SimConnectStructs.Struct10 With {.RotationZ = 90}, False)
        host.Sim.SendRotationX(New SimConnectStructs.Struct15 With {.RotationX = 5}, False)
        host.Sim.SendRotationY(New SimConnectStructs.Struct16 With {.RotationY = -10}, False)
        Assert.Equal(90.0, Simulator.Aircraft(0)("PLANE HEADING DEGREES TRUE"))
        Assert.Equal(5.0, Simulator.Aircraft(0)("PLANE PITCH DEGREES"))
        Assert.Equal(-10.0, Simulator.Aircraft(0)("PLANE BANK DEGREES"))
    End Sub

    <Fact>
    Public Sub ADeflectionBlocksACorrectionUnlessWakeTurbulence()
        Dim host As New Host()
        Dim user As Dictionary(Of String, Object) = Simulator.Aircraft(0)
        ' Inside the ailerons' tolerance, but any elevator deflection blocks pitch.
        user("AILERON LEFT DEFLECTION") = 0.0005
        user("ELEVATOR DEFLECTION") = 0.0005
        host.Sim.MaualReceive()
        host.Sim.SendRotationZ(New SimConnectStructs.Struct10 With {.RotationZ = 90}, False)
        host.Sim.SendRotationX(New SimConnectStructs.Struct15 With {.RotationX = 5}, False)
        Assert.Equal(90.0, user("PLANE HEADING DEGREES TRUE"))
        Assert.False(user.ContainsKey("PLANE PITCH DEGREES"))
        host.Sim.SendRotationX(New SimConnectStructs.Struct15 With {.RotationX = 5}, True)
        Assert.Equal(5.0, user("PLANE PITCH DEGREES"))
    End Sub

    <Fact>
    Public Sub SendTimeRefreshesTheScenery()
        Dim host As New Host()
        host.Sim.SendTime(0)
        Assert.Single(Calls("TransmitClientEvent 0 REFRESH_SCENERY"))
    End Sub

End Class
