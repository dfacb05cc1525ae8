Imports LockheedMartin.Prepar3D.SimConnect

''' <summary>
''' Registers the Struct11 definition and requests it for every aircraft in the simulation.
''' </summary>
Public Class SimConnect_OtherAircraft

    ''' <summary>
    ''' Field order, count and data types must match SimConnectStructs.Struct11.
    ''' </summary>
    Friend Sub RegisterOtherAircraft(ByVal p3d_simconnect As SimConnect)

        ' Each FLOAT64 datum fills an 8-byte Double in Struct11, and the first five datums are all
        ' FLOAT64 in degrees or feet.
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct11, "PLANE LATITUDE", "degrees", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct11, "PLANE LONGITUDE", "degrees", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct11, "PLANE HEADING DEGREES TRUE", "degrees", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        ' Both altitudes are in feet, so height above ground is PLANE ALTITUDE minus GROUND
        ' ALTITUDE, for example 3500 − 500 = 3000.
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct11, "GROUND ALTITUDE", "feet", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct11, "PLANE ALTITUDE", "feet", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        ' A bool datum sent as INT32 arrives as a 4-byte integer, 0 or 1, not as a Boolean.
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct11, "SIM ON GROUND", "bool", SIMCONNECT_DATATYPE.INT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct11, "TOTAL WEIGHT", "pounds", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct11, "WING SPAN", "feet", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        ' Text datums take no units, hence Nothing, and STRING32 makes each one a fixed 32-byte
        ' field.
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct11, "ATC ID", Nothing, SIMCONNECT_DATATYPE.STRING32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct11, "ATC TYPE", Nothing, SIMCONNECT_DATATYPE.STRING32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct11, "ATC MODEL", Nothing, SIMCONNECT_DATATYPE.STRING32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        ' This is the only FLOAT32 datum, so its Struct11 field is a 4-byte Single rather than a
        ' Double.
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct11, "GROUND VELOCITY", "knots", SIMCONNECT_DATATYPE.FLOAT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        ' From here on, data for this definition is handed back as a Struct11 object in dwData.
        p3d_simconnect.RegisterDataDefineStruct(Of SimConnectStructs.Struct11)(SimConnectEnums.DEFINITIONS.Struct11)

    End Sub

    ''' <summary>
    ''' 200000 m is the simulator's largest radius, so every aircraft in the simulation is sent.
    ''' </summary>
    Friend Sub requestData(ByVal p3d_simconnect As SimConnect)

        ' Unlike the Struct9 request, this one has no period: each call gives one reply per
        ' aircraft in range through OnRecvSimobjectDataBytype, so fresh positions need another
        ' call.
        p3d_simconnect.RequestDataOnSimObjectType(SimConnectEnums.DATA_REQUESTS.REQUEST_AIRCRAFT, SimConnectEnums.DEFINITIONS.Struct11, 200000, SIMCONNECT_SIMOBJECT_TYPE.AIRCRAFT)

    End Sub

End Class
