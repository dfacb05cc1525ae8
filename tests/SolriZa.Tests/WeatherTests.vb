Imports LockheedMartin.Prepar3D.SimConnect
Imports Xunit

Public Class WeatherTests

    <Fact>
    Public Sub AmbientWindReachesTheHost()
        Dim host As New Host()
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
        host.Sim.SendWeather("EGLL 161220Z 24010KT 9999 12/08 Q1015", 30)
        Assert.Equal("EGLL 161220Z 24010KT 9999 12/08 Q1015", Simulator.Observations("EGLL"))
        host.Sim.SendWeather(Nothing)
        Assert.Contains("No METAR to send - Enter a METAR string to the left before sending", host.Messages)

        Dim offline As New Host(connect:=False)
        offline.Sim.SendWeather("EGLL 161220Z 24010KT 9999 12/08 Q1015")
        Assert.Contains("Unable to send METAR String to P3D because P3D is not connected", offline.Messages)
    End Sub

End Class
