Imports LockheedMartin.Prepar3D.SimConnect
Imports SolriZa
Imports Xunit

Public Class CommandTests

    <Fact>
    Public Sub FailureAndDoorEventsAreSentOnlyWhenMapped()
        Dim host As New Host(mapAircraftEvents:=True)
        ' Of the fourteen ids tried, exactly twelve produce a TransmitClientEvent, in the order of
        ' the names below, and the other two send nothing.
        For id As Integer = -1 To 12
            host.Sim.SendEvents(id)
        Next
        Dim names As String() = {"ENGINE1_FAILURE", "ENGINE2_FAILURE", "ENGINE3_FAILURE", "ENGINE4_FAILURE", "STATIC_PORT_BLOCKAGE", "PITOT_BLOCKAGE",
            "ELECTRICAL_FAILURE", "VACUUM_FAILURE", "HYDRAULIC_FAILURE", "TOTAL_BRAKE_FAILURE", "AIRCRAFT_EXIT", "JETWAY"}
        ' Each line is the stub's log: object 0, the mapped event name, data 0, group and flag,
        ' and the name appears only because the event was mapped.
        Assert.Equal(Array.ConvertAll(names, Function(name) "TransmitClientEvent 0 TOGGLE_" & name & " 0 GROUP0 GROUPID_IS_PRIORITY"), Calls("TransmitClientEvent"))

        Dim unmapped As New Host()
        ' Without mapped events the stub refuses the transmit with UNRECOGNIZED_ID, and the
        ' receive turns that queued exception into the message checked below.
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
        ' Equality with 90.0 needs the stored value to be a Double, which the stub writes only for
        ' a FLOAT64 datum.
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
        ' The receive sends each active request's data, which is how the host sees the deflections
        ' set above before the corrections are tried.
        host.Sim.MaualReceive()
        host.Sim.SendRotationZ(New SimConnectStructs.Struct10 With {.RotationZ = 90}, False)
        host.Sim.SendRotationX(New SimConnectStructs.Struct15 With {.RotationX = 5}, False)
        Assert.Equal(90.0, user("PLANE HEADING DEGREES TRUE"))
        Assert.False(user.ContainsKey("PLANE PITCH DEGREES"))
        ' With True, the same pitch correction goes through despite the elevator deflection.
        host.Sim.SendRotationX(New SimConnectStructs.Struct15 With {.RotationX = 5}, True)
        Assert.Equal(5.0, user("PLANE PITCH DEGREES"))
    End Sub

    <Fact>
    Public Sub SendTimeRefreshesTheScenery()
        Dim host As New Host()
        host.Sim.SendTime(0)
        Assert.Single(Calls("TransmitClientEvent 0 REFRESH_SCENERY"))
    End Sub

    <Fact>
    Public Sub TextGoesOutAsMenuScrollAndPrint()
        Dim host As New Host()
        ' A menu is one string: the title, prompt and items joined by null characters and passed
        ' through to Text unchanged.
        host.Sim.SendTextMenu("Weather" & vbNullChar & "Choose" & vbNullChar & "Clear")
        host.Sim.SendScrollMessage("Scrolling")
        host.Sim.SendPrintMessage("Printed")
        Assert.Equal({"Text MENU 0 EVENT_MENUPRESS Weather" & vbNullChar & "Choose" & vbNullChar & "Clear", "Text SCROLL_WHITE 60 EVENT_TEXT Scrolling",
                      "Text PRINT_WHITE 60 EVENT_TEXT Printed"}, Calls("Text "))
    End Sub

    <Fact>
    Public Sub CameraMovesByTheSixValues()
        Dim host As New Host()
        host.Sim.SendCameraMove(New SimConnectStructs.Struct17 With {.DeltaX = 1, .DeltaY = 2, .DeltaZ = 3, .RotationX = 4, .RotationY = 5, .RotationZ = 6})
        ' The six values keep their order: DeltaX to DeltaZ, then RotationX as pitch, RotationY as
        ' bank and RotationZ as heading, matching the rotation tests above.
        Assert.Equal({"CameraSetRelative6DOF 1 2 3 4 5 6"}, Calls("CameraSetRelative6DOF"))
    End Sub

    <Fact>
    Public Sub ExternalDataFillsTheThreeClientDataAreas()
        Dim host As New Host()
        host.Sim.SendExternalData(270, 15, 1)
        Assert.Equal({"SetClientData DWCWINDDIR Struct13 DEFAULT 0 270", "SetClientData DWCWINDSPEED Struct14 DEFAULT 0 15",
                      "SetClientData PREDICTIVEWINDSHEAR Struct17 DEFAULT 0 1"}, Calls("SetClientData"))
    End Sub

    <Fact>
    Public Sub ThermalIsCreatedInMetresPerSecondAndReplacesThePreviousOne()
        Dim host As New Host()
        host.Sim.SendThermaltoP3D(300, 1000, 2000, 500, 0.5, 47, 8)
        ' The receive delivers the assigned object id, and the removal checked below names that
        ' same id.
        host.Sim.MaualReceive()
        Dim first As UInteger = Assert.Single(Simulator.Thermals).Key
        host.Sim.SendThermaltoP3D(600, 2000, 5000, 1000, 0.5, 47, 8)
        ' The removal is the second-to-last call, so the old thermal goes just before the new one
        ' is created.
        Assert.Equal("WeatherRemoveThermal " & first, Simulator.CallLog(Simulator.CallLog.Count - 2))
        ' The expected values come from the second call: height 3000 is 5000 − 2000, and 3.048 is
        ' 600 × 0.3048 / 60, with the first argument taken as feet per minute.
        Dim thermal As Single() = Assert.Single(Simulator.Thermals).Value
        ' lat, lon, alt, radius, height, core rate, core turbulence, sink rate, sink turbulence, core size, core transition, sink layer, sink transition
        Assert.Equal({47.0F, 8.0F, 2000.0F, 1000.0F, 3000.0F, 3.048F, 0.1F, 3.048F, 0.3F, 800.0F, 0.1F, 100.0F, 0.1F}, thermal)
    End Sub

    <Fact>
    Public Sub SetLocationSetsTheTimeThePositionAndPauses()
        Dim host As New Host()
        host.Sim.SetLocation(47.5, 8.5, 3000, 90, 120, 2026, 350, 14)
        ' String.Join over words 2 and 3 keeps the event name and data, and 4294967295 is
        ' UInteger.MaxValue, the same as SIMCONNECT_UNUSED.
        Assert.Equal({"ZULU_YEAR_SET 2026", "ZULU_DAY_SET 350", "ZULU_HOURS_SET 14", "ZULU_MINUTES_SET 0", "PAUSE_ON 4294967295"},
                     Calls("TransmitClientEvent").ConvertAll(Function(line) String.Join(" ", line.Split(" "c), 2, 2)))
        Dim user As Dictionary(Of String, Object) = Simulator.Aircraft(0)
        Assert.Equal({47.5, 8.5, 3000.0, 90.0, 120.0, 0.0, 0.0}, {user("PLANE LATITUDE"), user("PLANE LONGITUDE"), user("PLANE ALTITUDE"),
                     user("PLANE HEADING DEGREES MAGNETIC"), user("VELOCITY BODY Z"), user("PLANE PITCH DEGREES"), user("PLANE BANK DEGREES")})
    End Sub

    <Fact>
    Public Sub SetLocationInYearOneLeavesTheClock()
        Dim host As New Host()
        host.Sim.SetLocation(47.5, 8.5, 3000, 90, 120, 1, 350, 14)
        ' In year one no ZULU event is sent, only the pause goes out, and its full line shows
        ' group GROUP3.
        Assert.Equal({"TransmitClientEvent 0 PAUSE_ON 4294967295 GROUP3 GROUPID_IS_PRIORITY"}, Calls("TransmitClientEvent"))
    End Sub

End Class
