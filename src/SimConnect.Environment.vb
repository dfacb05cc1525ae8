' Builds one large SimConnect data definition, Struct5, covering position, attitude, wind, time of
' day, ground data, weight, identity, ground state, engine and sim-rate values. It then requests
' that definition periodically for the user aircraft and separately asks for interpolated weather
' at a given point. RegisterEnvironmentDefs must run before RequestData on the same connection.
' Neither method returns data: results arrive through the connection's receive handling under
' REQUEST_ENVIRONMENT or REQUEST_WEATHER, and failures become status strings raised through
' sendData. Option Compare Text makes the InStr checks for the closed-simulator code ignore case.
Option Compare Text

Imports LockheedMartin.Prepar3D.SimConnect

Public Class SimConnect_Environment

    ''' <summary>
    ''' Carries both progress and error text to listeners.
    ''' </summary>
    Event sendData(ByVal value As String)

    ''' <summary>
    ''' Register SimEnvironment data definitions to the p3d_simconnect object.
    ''' </summary>
    ''' <param name="p3d_simconnect"></param>
    ''' <remarks></remarks>
    Friend Sub RegisterEnvironmentDefs(ByVal p3d_simconnect As SimConnect)

        ' The 23 calls for Struct5 fix its layout: SimConnectStructs.Struct5 must list matching
        ' fields in this exact order, with FLOAT64 as Double, FLOAT32 as Single, INT32 as Integer
        ' and STRING32 as a 32-byte string.
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct5, "PLANE LATITUDE", "degrees", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct5, "PLANE LONGITUDE", "degrees", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct5, "PLANE ALTITUDE", "feet", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct5, "PLANE ALT ABOVE GROUND", "feet", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        ' Unlike LocationStuct, heading, pitch and bank here are FLOAT32, so their struct fields
        ' must be Single.
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct5, "PLANE HEADING DEGREES MAGNETIC", "degrees", SIMCONNECT_DATATYPE.FLOAT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct5, "PLANE PITCH DEGREES", "degrees", SIMCONNECT_DATATYPE.FLOAT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct5, "PLANE BANK DEGREES", "degrees", SIMCONNECT_DATATYPE.FLOAT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct5, "AMBIENT WIND VELOCITY", "Knots", SIMCONNECT_DATATYPE.FLOAT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct5, "AMBIENT WIND DIRECTION", "Degrees", SIMCONNECT_DATATYPE.FLOAT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct5, "MAGVAR", "Degrees", SIMCONNECT_DATATYPE.FLOAT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        'PARRAY: 0: Unknown; 1: Dawn (AM only); 2: Day (twilight); 3: Dusk (PM only); 4: Night (Twilight)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct5, "TIME OF DAY", "Enum", SIMCONNECT_DATATYPE.INT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)

        ' Ground Altitude
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct5, "GROUND ALTITUDE", "meters", SIMCONNECT_DATATYPE.INT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)


        '####################################################################################################################################################################################

        'Additions for instrument logic
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct5, "Plane Heading Degrees True", "degrees", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        ' Total Weight and ATC ID also appear in Struct1; the two definitions are requested
        ' separately, so each struct carries its own value.
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct5, "Total Weight", "pounds", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct5, "ATC ID", Nothing, SIMCONNECT_DATATYPE.STRING32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct5, "ATC MODEL", Nothing, SIMCONNECT_DATATYPE.STRING32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        ' Bool and enum values come as INT32: nonzero means true for the bool fields, and enum
        ' fields hold the simulator's numeric codes.
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct5, "SIM ON GROUND", "bool", SIMCONNECT_DATATYPE.INT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct5, "Ground Velocity", "knots", SIMCONNECT_DATATYPE.FLOAT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct5, "SURFACE TYPE", "enum", SIMCONNECT_DATATYPE.INT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct5, "IS SLEW ACTIVE", "bool", SIMCONNECT_DATATYPE.INT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct5, "ENGINE TYPE", "enum", SIMCONNECT_DATATYPE.INT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct5, "NUMBER OF ENGINES", "Number", SIMCONNECT_DATATYPE.INT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct5, "SIMULATION RATE", "Number", SIMCONNECT_DATATYPE.INT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        ' Binding the struct lets each received Struct5 block be unpacked into
        ' SimConnectStructs.Struct5.
        p3d_simconnect.RegisterDataDefineStruct(Of SimConnectStructs.Struct5)(SimConnectEnums.DEFINITIONS.Struct5)

    End Sub

    ''' <summary>
    ''' Same period, interval and limit as the Struct1 request, so data arrives about every two
    ''' seconds until cancelled. A failed request is reported through sendData.
    ''' </summary>
    Friend Sub RequestData(ByVal p3d_simconnect As SimConnect)

        Try
            ' The request names Struct5, so RegisterEnvironmentDefs must already have run on this
            ' connection.
            p3d_simconnect.RequestDataOnSimObject(SimConnectEnums.DATA_REQUESTS.REQUEST_ENVIRONMENT, SimConnectEnums.DEFINITIONS.Struct5,
                                                      SimConnect.SIMCONNECT_OBJECT_ID_USER, SIMCONNECT_PERIOD.SECOND, SIMCONNECT_DATA_REQUEST_FLAG.DEFAULT, 0, 1, 0)
        Catch ex As Exception
            'Looking for error message as follows: P3D Status: Error: HRESULT=0xC000020D (FSEvents.cpp #1168) on dev/build 40481 (Prepar3D.exe 4.5.13.30481)
            If InStr(ex.Message, "0xC000020D") > 0 Then
                'P3D was closed ...
                RaiseEvent sendData("SimConnect Msg: P3D closed while ASE Connected!")
                If Not p3d_simconnect Is Nothing Then
                    p3d_simconnect = Nothing
                End If
            Else
                ' Other failures are reported with their message, and the method returns normally.
                RaiseEvent sendData("Sim Error: " + ex.Message)
            End If

        End Try
    End Sub

    ''' <summary>
    ''' A special subroutine to request the nearest weather data based on latitude, longitude and altitude.
    ''' NOTE: This can ONLY be requested when a flight is loaded.
    ''' </summary>
    ''' <param name="p3d_simconnect"></param>
    ''' <param name="latitude"></param>
    ''' <param name="longitude"></param>
    ''' <param name="altitude"></param>
    ''' <remarks></remarks>
    Friend Sub RequestNearestWeather(ByVal p3d_simconnect As SimConnect, ByVal latitude As Single, ByVal longitude As Single, ByVal altitude As Single)

        Try
            ' The request goes out only when both latitude and longitude are nonzero; for example,
            ' (51.5, 0) or (0, 0) sends nothing and raises no message.
            If latitude <> 0 And longitude <> 0 Then
                ' Only the request is sent here; the observation comes back later through the
                ' connection's receive handling, tagged REQUEST_WEATHER.
                p3d_simconnect.WeatherRequestInterpolatedObservation(SimConnectEnums.DATA_REQUESTS.REQUEST_WEATHER, latitude, longitude, altitude)
                ' This message confirms only that the call returned without an exception, not that
                ' weather data arrived.
                RaiseEvent sendData("SimConnect Msg: Request Nearest Wx sent ...")

            End If

        Catch ex As Exception
            'Looking for error message as follows: P3D Status: Error: HRESULT=0xC000020D (FSEvents.cpp #1168) on dev/build 40481 (Prepar3D.exe 4.5.13.30481)
            If InStr(ex.Message, "0xC000020D") > 0 Then
                'P3D was closed ...
                RaiseEvent sendData("SimConnect Msg: P3D closed while XHangar Connected!")
                If Not p3d_simconnect Is Nothing Then
                    p3d_simconnect = Nothing
                End If
            Else
                ' Same fallback as in RequestData: the exception message is passed on with a "Sim
                ' Error: " prefix.
                RaiseEvent sendData("Sim Error: " + ex.Message)
            End If
        End Try

    End Sub


End Class
