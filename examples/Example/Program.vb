Imports LockheedMartin.Prepar3D.SimConnect
Imports SolriZa

''' <summary>
''' Plays the simulator's side on the stand-in (a title and a position for the user aircraft) and
''' uses SimConnect_Main as a host program does.
''' </summary>
Module Program
    ''' <summary>
    ''' The temporary folder's path is the only argument the connection object is built with.
    ''' </summary>
    Private WithEvents Sim As New SimConnect_Main(IO.Path.GetTempPath())

    Sub Main()
        ' The user aircraft's variables are set on the simulated side first, so data the
        ' connection reads for object 0 carries this title and position.
        Simulator.Aircraft(0)("TITLE") = "Example Plane"
        Simulator.Aircraft(0)("PLANE LATITUDE") = 51.4775
        Simulator.Aircraft(0)("PLANE LONGITUDE") = -0.4614

        Sim.connect(False, True, False)
        ' Queued replies, such as the open message, reach the handlers below only on a receive, so
        ' one follows the connect and one follows the weather calls.
        Sim.MaualReceive()
        ' The METAR's first word, EGLL, is the key it is stored under, which lets the next line's
        ' request find it.
        Sim.SendWeather("EGLL 161220Z 24010KT 9999 FEW030 12/08 Q1015")
        Sim.RequestWx("EGLL")
        Sim.MaualReceive()
        Sim.closeConnection()
        Sim.DisposeConnection()
    End Sub

    Private Sub OnMessage(value As String) Handles Sim.sendSimconnectMessage
        Console.WriteLine(value)
    End Sub

    Private Sub OnConnected(value As Boolean) Handles Sim.simConnected
        Console.WriteLine("Connected: " & value)
    End Sub

    Private Sub OnGeneral(value As SimConnectStructs.Struct1) Handles Sim.sendGeneralData
        Console.WriteLine("General data: " & value.title)
    End Sub

    Private Sub OnEnvironment(value As SimConnectStructs.Struct5) Handles Sim.sendEnvironmentData
        Console.WriteLine("Environment data: latitude " & value.latitude & ", longitude " & value.longitude)
    End Sub

    Private Sub OnWeather(value As SimConnectStructs.StructWeather) Handles Sim.sendWeatherData
        Console.WriteLine("METAR: " & value.METAR_Str)
    End Sub
End Module
