Imports System.IO
Imports LockheedMartin.Prepar3D.SimConnect
Imports Xunit

Public Class ConnectionTests

    <Fact>
    Public Sub ConnectRegistersTheMenuAndTheDefaultHotKey()
        Dim host As New Host()
        Assert.Equal({True}, host.Connected)
        Assert.Contains("Sim Msg: Connected to P3D", host.Messages)
        Assert.True(host.Sim.RequestConnectedStatus())
        Assert.Single(Calls("MenuAddItem AS16 Weather Request EVENT_MENUREQUEST"))
        Assert.Single(Calls("MapInputEventToClientEvent INPUT0 ctrl+F11 EVENT_MENUHOTKEY"))
    End Sub

    <Fact>
    Public Sub AutomaticReceivePumpsMessagesAfterTheOpenReply()
        Dim host As New Host(connect:=False)
        ' The second argument is False here, where Host passes True, so the library receives on
        ' its own. The one Recieve call takes the open reply, and the loop then pumps Windows
        ' Forms messages every 20 ms for up to five seconds until the new title arrives.
        host.Sim.connect(False, False, False)
        host.Sim.Recieve()
        Simulator.Aircraft(0)("TITLE") = "Pumped"
        Dim deadline As Date = Date.Now.AddSeconds(5)
        While host.General.title <> "Pumped" AndAlso Date.Now < deadline
            Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        ' Closing before the assert means a timed-out wait still closes the connection.
        host.Sim.closeConnection()
        Assert.Equal("Pumped", host.General.title)
    End Sub

    <Fact>
    Public Sub ConnectFailsWhileTheSimulatorIsNotRunning()
        Dim host As New Host(connect:=False)
        Simulator.Running = False
        host.Sim.connect(False, True, False)
        ' Only the prefix is compared because the message goes on after the colon. No connection
        ' object is kept, and simConnected is never raised.
        Assert.Contains(host.Messages, Function(m) m.StartsWith("Sim Msg: Failed to connect - Please ensure P3D is running: "))
        Assert.Null(host.Sim.p3d_simconnect)
        Assert.Empty(host.Connected)
    End Sub

    <Fact>
    Public Sub HotKeyIsReadFromTheOptionsFileSkippingALineWithASecondEquals()
        Dim configHome As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim options As String = Path.Combine(configHome, "DraroFen", "AS16_P3D", "Options")
        Directory.CreateDirectory(options)
        ' The first line has a second equals sign and is skipped, so the mapping asserted below
        ' uses shift+F5 from the second line.
        File.WriteAllLines(Path.Combine(options, "Prepar3DOptions.cfg"), {"SimMenuHotKey=ctrl=F2", "SimMenuHotKey=shift+F5"})
        Dim previous As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", configHome)
        Try
            Dim host As New Host()
            Assert.Single(Calls("MapInputEventToClientEvent INPUT0 shift+F5 EVENT_MENUHOTKEY"))
        Finally
            ' Restoring the earlier value, which may be Nothing, and deleting the folder
            ' recursively keep later tests from reading this options file.
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", previous)
            Directory.Delete(configHome, True)
        End Try
    End Sub

    <Fact>
    Public Sub DisconnectClosesAndReleasesTheConnection()
        Dim host As New Host()
        host.Sim.closeConnection()
        host.Sim.DisposeConnection()
        Assert.Equal({True, False}, host.Connected)
        Assert.Contains("Sim Msg: Connection closed", host.Messages)
        Assert.Null(host.Sim.p3d_simconnect)
        ' Closing raises simConnected False, and disposing clears p3d_simconnect. The call log
        ' shows Dispose exactly once.
        Assert.Single(Calls("Dispose"))
    End Sub

    <Fact>
    Public Sub SimulatorQuitClosesTheConnection()
        Dim host As New Host()
        Simulator.Running = False
        ' With the simulator marked as not running, the next manual receive of a bare message ends
        ' the connection. That appends False after the True from connecting, and the status then
        ' reads false.
        host.Sim.p3d_simconnect.Post(New SIMCONNECT_RECV)
        host.Sim.MaualReceive()
        Assert.Equal({True, False}, host.Connected)
        Assert.False(host.Sim.RequestConnectedStatus())
    End Sub

End Class
