Imports LockheedMartin.Prepar3D.SimConnect
Imports Xunit

Public Class WeatherTests

    <Fact>
    Public Sub AmbientWindReachesTheHost()
        Dim host As New Host()
        ' The integer 270 is asserted as the Double 270.0, so the ambient struct converts it.
        ' Nothing is sent until Request_Ambient is followed by a receive.
        Simulator.Aircraft(0)("AMBIENT WIND VELOCITY") = 12.5
        Simulator.Aircraft(0)("AMBIENT WIND DIRECTION") = 270
        host.Sim.Request_Ambient()
        host.Sim.MaualReceive()
        Assert.Equal(12.5, host.Ambient.AmbWindSpd)
        Assert.Equal(270.0, host.Ambient.AmbWindDir)
    End Sub

    <Fact>
    Public Sub SendWeatherSetsTheObservationOrSaysWhatIsMissing()
        Dim host As New Host()
        ' The observation is stored under EGLL, the station at the start of the METAR. A Nothing
        ' METAR sends nothing and explains what is missing.
        host.Sim.SendWeather("EGLL 161220Z 24010KT 9999 12/08 Q1015", 30)
        Assert.Equal("EGLL 161220Z 24010KT 9999 12/08 Q1015", Simulator.Observations("EGLL"))
        host.Sim.SendWeather(Nothing)
        Assert.Contains("No METAR to send - Enter a METAR string to the left before sending", host.Messages)

        ' This host never connects, so SendWeather reports the missing connection instead of
        ' setting an observation.
        Dim offline As New Host(connect:=False)
        offline.Sim.SendWeather("EGLL 161220Z 24010KT 9999 12/08 Q1015")
        Assert.Contains("Unable to send METAR String to P3D because P3D is not connected", offline.Messages)
    End Sub

    <Fact>
    Public Sub StationsAreAddedAndRemoved()
        Dim host As New Host()
        ' The station is stored as latitude, longitude and altitude Singles, 40, -75 and 100, with
        ' the descriptive name not among them. Deleting it leaves the station table empty.
        host.Sim.CreateStation("KXYZ", "Test field", 40, -75, 100)
        Assert.Equal({40.0F, -75.0F, 100.0F}, Simulator.Stations("KXYZ"))
        host.Sim.DeleteStation("KXYZ")
        Assert.Empty(Simulator.Stations)
    End Sub

    <Fact>
    Public Sub ClearWxSetsCustomModeTheRateAndAClearMetarPerStation()
        Dim host As New Host()
        ' ClearWx sets custom mode, then rate 5, then custom mode again, then one clear
        ' observation per listed station in list order. In the expected calls "$AB" appears as
        ' 9ABZ, "ABC" as ABCZ, and EGLL unchanged.
        host.Sim.ClearWx({"$AB", "ABC", "EGLL"}, 5)
        Assert.Equal({"WeatherSetModeCustom", "WeatherSetDynamicUpdateRate 5", "WeatherSetModeCustom",
                      "WeatherSetObservation 0 9ABZ 000000Z 00000KT&D305NG 100KM CLR 15/7 Q1013",
                      "WeatherSetObservation 0 ABCZ 000000Z 00000KT&D305NG 100KM CLR 15/7 Q1013",
                      "WeatherSetObservation 0 EGLL 000000Z 00000KT&D305NG 100KM CLR 15/7 Q1013"}, Calls("WeatherSet"))
    End Sub

    <Fact>
    Public Sub ClearWxWithNoStationListSetsOnlyModeAndRate()
        Dim host As New Host()
        ' With a Nothing station list, only the mode and rate calls happen, and no observation is
        ' set.
        host.Sim.ClearWx(Nothing, 5)
        Assert.Equal({"WeatherSetModeCustom", "WeatherSetDynamicUpdateRate 5", "WeatherSetModeCustom"}, Calls("WeatherSet"))
    End Sub

    <Fact>
    Public Sub MetarIsRequestedByStationAndByPosition()
        Dim host As New Host()
        Simulator.Stations("EGLL") = {51.47F, -0.46F, 0}
        Simulator.Stations("LFPG") = {49.0F, 2.55F, 0}
        Simulator.Observations("EGLL") = "EGLL 161220Z 24010KT 9999 12/08 Q1015"
        Simulator.Observations("LFPG") = "LFPG 161230Z 20008KT CAVOK 10/04 Q1018"
        ' Requests by station and by position are answered in request order. The position 51.5,
        ' -0.4 yields the EGLL observation and 49.1, 2.5 the LFPG one, matching the station nearer
        ' each point.
        host.Sim.RequestWx("LFPG")
        host.Sim.RequestWx(51.5F, -0.4F)
        host.Sim.GetMETAR("EGLL")
        host.Sim.GetMETAR(49.1F, 2.5F)
        host.Sim.MaualReceive()
        Assert.Equal({Simulator.Observations("LFPG"), Simulator.Observations("EGLL"), Simulator.Observations("EGLL"), Simulator.Observations("LFPG")}, host.Metars)
    End Sub

    <Fact>
    Public Sub MetarRequestWithNoObservationEndsInTheExceptionMessage()
        Dim host As New Host()
        ' KJFK has no stored observation, so no METAR is raised and the exception message is
        ' reported instead.
        host.Sim.RequestWx("KJFK")
        host.Sim.MaualReceive()
        Assert.Empty(host.Metars)
        Assert.Contains("Sim Msg: Exception received: SIMCONNECT_EXCEPTION_WEATHER_UNABLE_TO_GET_OBSERVATION", host.Messages)
    End Sub

    <Fact>
    Public Sub CloudStateReachesTheHost()
        Dim host As New Host()
        Simulator.CloudState = {CByte(0), CByte(3), CByte(7)}
        host.Sim.RequestCloudState(46, 7, 0, 48, 9, 10000)
        host.Sim.MaualReceive()
        ' The byte array set on the simulator comes back unchanged as the Object array raised by
        ' sendCloudState.
        Assert.Equal(Simulator.CloudState, host.CloudState)
    End Sub

    <Fact>
    Public Sub WeatherModesAndRateAreSet()
        ' A custom-mode connect logs WeatherSetModeCustom first. Each setter then adds one call in
        ' order, and SetModeServer with no arguments logs 0 and 60.
        Dim host As New Host(customMode:=True)
        host.Sim.SetModeTheme("Stormy")
        host.Sim.SetModeGlobal()
        host.Sim.SetModeServer()
        host.Sim.SetDynamicRate(3)
        Assert.Equal({"WeatherSetModeCustom", "WeatherSetModeTheme Stormy", "WeatherSetModeGlobal", "WeatherSetModeServer 0 60", "WeatherSetDynamicUpdateRate 3"}, Calls("WeatherSet"))
    End Sub

End Class
