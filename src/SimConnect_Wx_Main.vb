' Drives weather in a Prepar3D session over SimConnect: it reads ambient wind for aircraft,
' requests METARs and cloud state, pushes observations, switches weather modes and adds or removes
' stations. Each method takes the connection as a parameter, and the class keeps no connection of
' its own. Results come back through the connection under the DATA_REQUESTS ids used here, not as
' return values, while errors and user messages go out as text through sendData. RegisterAmbient
' must run on a connection before RequestAmbient, because the request names the definition it
' builds.
Imports LockheedMartin.Prepar3D.SimConnect

Public Class SimConnect_Wx_Main

    Public Event sendData(ByVal value As String)

    Friend Sub RegisterAmbient(ByVal p3d_simconnect As SimConnect)
        ' The fields are added velocity first, then direction, both as FLOAT64, so Struct12 must
        ' declare two doubles in that order to match the layout registered below.
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct12, "AMBIENT WIND VELOCITY", "knots", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct12, "AMBIENT WIND DIRECTION", "degrees", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.RegisterDataDefineStruct(Of SimConnectStructs.Struct12)(SimConnectEnums.DEFINITIONS.Struct12)
    End Sub

    Friend Sub RequestAmbient(ByVal p3d_simconnect As SimConnect)

        Try
            ' The 5000 is the SimConnect search radius in metres, so aircraft within that range of
            ' the user report Struct12 under REQUEST_AMBIENT.
            p3d_simconnect.RequestDataOnSimObjectType(SimConnectEnums.DATA_REQUESTS.REQUEST_AMBIENT, SimConnectEnums.DEFINITIONS.Struct12, 5000, SIMCONNECT_SIMOBJECT_TYPE.AIRCRAFT)
        Catch ex As Exception
            ' The exception whose message contains this code is reported as the simulator
            ' closing, and the match ignores case. Any other is reported with its own message.
            If InStr(ex.Message, "0xC000020D", CompareMethod.Text) > 0 Then
                RaiseEvent sendData("SimConnect Msg: P3D closed while this application was Connected!")
                ' The parameter is ByVal, so this clears only the local reference and the caller's
                ' connection stays set.
                If Not p3d_simconnect Is Nothing Then : p3d_simconnect = Nothing : End If
            Else
                RaiseEvent sendData("Sim Error: " + ex.Message)
            End If
        End Try

    End Sub

    Public Sub ClearWx(ByVal p3d_simconnect As SimConnect, ByVal StationList() As String, ByVal dynrate As Integer)

        ' Custom mode is set both before and after the rate change, so the observations written
        ' below follow a custom-mode call.
        SetModeCustom(p3d_simconnect)

        ' Unlike SetModeCustom, this call has no Nothing check, so the connection must already be
        ' set.
        Call p3d_simconnect.WeatherSetDynamicUpdateRate(dynrate)

        SetModeCustom(p3d_simconnect)

        If StationList Is Nothing = False Then

            Dim szICAO As String
            Dim szMETAR As String

            'Now need to reset all the other stations
            For loop1 As Long = 0 To UBound(StationList)

                'Check if station name starts with $, ie a beacon or NDB.  These have to be have 9 replace the $
                If StationList(loop1).StartsWith("$") Then
                    ' Identifiers beginning with $ have it swapped for 9, for example "$AB"
                    ' becomes "9AB".
                    szICAO = "9" & StationList(loop1).Substring(1)
                Else
                    szICAO = StationList(loop1)
                End If
                'If the string is only 3 (3 letter identifier), then add Z to make 4.
                If szICAO.Length = 3 Then
                    ' Only 3-character identifiers are padded, so "9AB" becomes "9ABZ", while
                    ' "EGLL" is left as it is.
                    szICAO = szICAO & "Z"
                End If
                'Send it!
                szMETAR = szICAO & " 000000Z 00000KT&D305NG 100KM CLR 15/7 Q1013"
                ' The seconds argument is 0, the same default that SendWeather uses.
                p3d_simconnect.WeatherSetObservation(0, szMETAR)
            Next

        End If

    End Sub

    Public Sub GetMETAR(ByVal p3d_simconnect As SimConnect, ByVal ICAO As String)

        ' If either value is Nothing, nothing is requested and nothing is reported.
        If ICAO Is Nothing = False And p3d_simconnect Is Nothing = False Then
            p3d_simconnect.WeatherRequestObservationAtStation(SimConnectEnums.DATA_REQUESTS.REQUEST_WEATHER, ICAO)
        End If

    End Sub

    Public Sub GetMETAR(ByVal p3d_simconnect As SimConnect, ByVal latitude As Single, ByVal longitude As Single)

        If p3d_simconnect Is Nothing = False Then
            ' This overload picks the station nearest the given position instead of naming one.
            p3d_simconnect.WeatherRequestObservationAtNearestStation(SimConnectEnums.DATA_REQUESTS.REQUEST_WEATHER, latitude, longitude)
        End If

    End Sub

    Public Sub GetCloudState(ByVal p3d_simconnect As SimConnect, ByVal minLat As Single, ByVal minLon As Single, ByVal minAlt As Single, ByVal maxLat As Single, ByVal maxLon As Single, ByVal maxAlt As Single)

        If p3d_simconnect Is Nothing = False Then
            ' The two corners bound the area searched, and the final 0 is the flags argument.
            p3d_simconnect.WeatherRequestCloudState(SimConnectEnums.DATA_REQUESTS.REQUEST_CLOUD_STATE, minLat, minLon, minAlt, maxLat, maxLon, maxAlt, 0)
        End If

    End Sub

    Public Sub SendWeather(ByVal p3d_simconnect As SimConnect, ByVal szMETAR As String, Optional ByVal Seconds As Integer = 0)

        If szMETAR Is Nothing = False And p3d_simconnect Is Nothing = False Then
            p3d_simconnect.WeatherSetObservation(Seconds, szMETAR)
        Else
            ' A missing connection takes precedence, so when both values are Nothing only the
            ' connection message is raised.
            If p3d_simconnect Is Nothing = True Then
                RaiseEvent sendData("Unable to send METAR String to P3D because P3D is not connected")
            Else
                RaiseEvent sendData("No METAR to send - Enter a METAR string to the left before sending")
            End If
        End If

    End Sub

    Public Sub SetModeCustom(ByVal p3d_simconnect As SimConnect)

        If p3d_simconnect Is Nothing = False Then
            Call p3d_simconnect.WeatherSetModeCustom()
        End If

    End Sub

    Public Sub SetModeTheme(ByVal p3d_simconnect As SimConnect, ByVal name As String)

        If p3d_simconnect Is Nothing = False Then
            Call p3d_simconnect.WeatherSetModeTheme(name)
        End If

    End Sub

    Public Sub SetModeGlobal(ByVal p3d_simconnect As SimConnect)

        If p3d_simconnect Is Nothing = False Then
            Call p3d_simconnect.WeatherSetModeGlobal()
        End If

    End Sub

    Public Sub SetModeServer(ByVal p3d_simconnect As SimConnect)

        If p3d_simconnect Is Nothing = False Then
            ' Server mode is requested with the arguments 0 and 60.
            Call p3d_simconnect.WeatherSetModeServer(0, 60)
        End If

    End Sub

    Public Sub SetDynamicRate(ByVal p3d_simconnect As SimConnect, ByVal dynrate As Integer)

        ' There is no Nothing check here, so a caller must pass a live connection.
        Call p3d_simconnect.WeatherSetDynamicUpdateRate(dynrate)

    End Sub

    Public Sub CreateStation(ByVal p3d_simconnect As SimConnect, ByVal icaoid As String, ByVal name As String, ByVal lat As Single, _
                             ByVal lon As Single, ByVal alt As Single)

        ' Creating and removing a station share the REQUEST_PS id, so their replies can't be told
        ' apart by request id.
        Call p3d_simconnect.WeatherCreateStation(SimConnectEnums.DATA_REQUESTS.REQUEST_PS, icaoid, name, lat, lon, alt)

    End Sub

    Public Sub DeleteStation(ByVal p3d_simconnect As SimConnect, ByVal icaoid As String)

        ' The station is named only by its identifier, and like CreateStation the connection is
        ' not checked for Nothing.
        Call p3d_simconnect.WeatherRemoveStation(SimConnectEnums.DATA_REQUESTS.REQUEST_PS, icaoid)

    End Sub


End Class
