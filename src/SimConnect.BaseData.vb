' Sets up the simulator link's core data: it builds SimConnect data definitions for general
' aircraft state, position and single attitude values. It binds client event IDs to the
' simulator's zulu time-setting and pause events in two notification groups. It later asks for
' Struct1 on the user aircraft at a fixed period. RegisterBaseDataDefs must run on a connection
' before requestData, because the request names a definition it creates. Neither method keeps
' state of its own, and requestData turns failures into status strings raised through sendData
' instead of rethrowing them.
Option Compare Text

Imports LockheedMartin.Prepar3D.SimConnect


''' <summary>
''' Registers the Struct1, LocationStuct, Struct10, Struct15 and Struct16 definitions, maps the time-setting and pause events,
''' and starts the periodic Struct1 request. Status text goes out through sendData.
''' </summary>
Public Class SimConnect_BaseData


    ''' <summary>
    ''' Carries status text out of requestData; callers learn of failures only by handling this
    ''' event, since the method itself reports nothing back.
    ''' </summary>
    Event sendData(ByVal value As String)

    ''' <summary>
    ''' Register ASE Base data definitions to the p3d_simconnect object.
    ''' </summary>
    ''' <param name="p3d_simconnect"></param>
    ''' <remarks></remarks>
    Friend Sub RegisterBaseDataDefs(ByVal p3d_simconnect As SimConnect)


        'Register struct base data
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct1, "TITLE", "", SIMCONNECT_DATATYPE.STRING256, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        ' SimConnect packs values back to back in call order, so the fields of
        ' SimConnectStructs.Struct1 must match these twelve calls in order and size: a STRING256
        ' title, this FLOAT32, INT32 values, the single FLOAT64 Total Weight, then a STRING32.
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct1, "G FORCE", "GForce", SIMCONNECT_DATATYPE.FLOAT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct1, "CANOPY OPEN", "Percent", SIMCONNECT_DATATYPE.INT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        ' Bool units delivered as INT32 give 0 for off and nonzero for on, so readers should test
        ' against zero.
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct1, "ELECTRICAL MASTER BATTERY", "bool", SIMCONNECT_DATATYPE.INT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct1, "AVIONICS MASTER SWITCH", "bool", SIMCONNECT_DATATYPE.INT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct1, "PAYLOAD STATION COUNT", "Number", SIMCONNECT_DATATYPE.INT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct1, "Total Weight", "pounds", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct1, "Zulu Day of Month", "number", SIMCONNECT_DATATYPE.INT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct1, "Zulu Month of Year", "number", SIMCONNECT_DATATYPE.INT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct1, "Zulu Year", "number", SIMCONNECT_DATATYPE.INT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        ' Zulu Time counts seconds since midnight, so 14:30:00 arrives as 14*3600 + 30*60 = 52200.
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct1, "Zulu Time", "seconds", SIMCONNECT_DATATYPE.INT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        ' String variables take no units here; STRING32 gives a fixed 32-byte field that the
        ' struct must declare with the same size.
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct1, "ATC ID", Nothing, SIMCONNECT_DATATYPE.STRING32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        ' Binding the struct type lets each received Struct1 block be unpacked into
        ' SimConnectStructs.Struct1.
        p3d_simconnect.RegisterDataDefineStruct(Of SimConnectStructs.Struct1)(SimConnectEnums.DEFINITIONS.Struct1)

        'Location related
        'Register struct base data
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.LocationStuct, "PLANE LATITUDE", "Degrees", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.LocationStuct, "PLANE LONGITUDE", "Degrees", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.LocationStuct, "PLANE ALTITUDE", "Feet", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.LocationStuct, "PLANE HEADING DEGREES MAGNETIC", "Degrees", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.LocationStuct, "VELOCITY BODY Z", "Knots", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.LocationStuct, "PLANE PITCH DEGREES", "Degrees", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.LocationStuct, "PLANE BANK DEGREES", "Degrees", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        ' The definition ID LocationStuct is paired with the struct type LocationStruct; its seven
        ' FLOAT64 fields map to Double fields in this order, and its heading is magnetic.
        p3d_simconnect.RegisterDataDefineStruct(Of SimConnectStructs.LocationStruct)(SimConnectEnums.DEFINITIONS.LocationStuct)

        'Attitude corrections: heading, pitch and bank, one FLOAT64 each
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct10, "PLANE HEADING DEGREES TRUE", "Degrees", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        ' Struct10 carries true heading while LocationStuct carries magnetic heading, so the two
        ' differ by the magnetic variation and are not interchangeable.
        p3d_simconnect.RegisterDataDefineStruct(Of SimConnectStructs.Struct10)(SimConnectEnums.DEFINITIONS.Struct10)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct15, "PLANE PITCH DEGREES", "Degrees", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.RegisterDataDefineStruct(Of SimConnectStructs.Struct15)(SimConnectEnums.DEFINITIONS.Struct15)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct16, "PLANE BANK DEGREES", "Degrees", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.RegisterDataDefineStruct(Of SimConnectStructs.Struct16)(SimConnectEnums.DEFINITIONS.Struct16)

        'map events for time setting
        p3d_simconnect.MapClientEventToSimEvent(SimConnectEnums.EVENT_ID.EVENT_TIME_YEAR_SET, "ZULU_YEAR_SET")
        ' Each client event ID (29 to 32 in EVENT_ID) is bound to a simulator event by name and
        ' must not be mapped again on the same connection.
        p3d_simconnect.MapClientEventToSimEvent(SimConnectEnums.EVENT_ID.EVENT_TIME_DAY_SET, "ZULU_DAY_SET")
        p3d_simconnect.MapClientEventToSimEvent(SimConnectEnums.EVENT_ID.EVENT_TIME_HOUR_SET, "ZULU_HOURS_SET")
        p3d_simconnect.MapClientEventToSimEvent(SimConnectEnums.EVENT_ID.EVENT_TIME_MINUTE_SET, "ZULU_MINUTES_SET")

        'Setup events for grouping
        p3d_simconnect.AddClientEventToNotificationGroup(SimConnectEnums.GROUP_ID.GROUP2, SimConnectEnums.EVENT_ID.EVENT_TIME_YEAR_SET, False)
        p3d_simconnect.AddClientEventToNotificationGroup(SimConnectEnums.GROUP_ID.GROUP2, SimConnectEnums.EVENT_ID.EVENT_TIME_DAY_SET, False)
        p3d_simconnect.AddClientEventToNotificationGroup(SimConnectEnums.GROUP_ID.GROUP2, SimConnectEnums.EVENT_ID.EVENT_TIME_HOUR_SET, False)
        p3d_simconnect.AddClientEventToNotificationGroup(SimConnectEnums.GROUP_ID.GROUP2, SimConnectEnums.EVENT_ID.EVENT_TIME_MINUTE_SET, False)

        ' SimConnect ranks lower priority numbers first, so STANDARD - 1 puts GROUP2 one step
        ' ahead of standard groups; it is set after the adds because the group exists only once an
        ' event has been added.
        p3d_simconnect.SetNotificationGroupPriority(SimConnectEnums.GROUP_ID.GROUP2, SimConnect.SIMCONNECT_GROUP_PRIORITY_STANDARD - 1)

        'map events for pausing
        p3d_simconnect.MapClientEventToSimEvent(SimConnectEnums.EVENT_ID.EVENT_PAUSE_ON, "PAUSE_ON")

        'Setup events for grouping
        p3d_simconnect.AddClientEventToNotificationGroup(SimConnectEnums.GROUP_ID.GROUP3, SimConnectEnums.EVENT_ID.EVENT_PAUSE_ON, False)

        ' Pause sits in its own group, GROUP3, so its priority can be changed apart from the time
        ' events.
        p3d_simconnect.SetNotificationGroupPriority(SimConnectEnums.GROUP_ID.GROUP3, SimConnect.SIMCONNECT_GROUP_PRIORITY_STANDARD - 1)

    End Sub

    ''' <summary>
    ''' Asks SimConnect to send Struct1 for the user aircraft each period; the data arrives later
    ''' through the connection's receive handling under REQUEST_GENERAL, not as a return value.
    ''' </summary>
    Friend Sub requestData(ByVal p3d_simconnect As SimConnect)

        ' An exception whose message holds 0xC000020D is reported as the simulator closing, any
        ' other with its own message. Option Compare Text makes the InStr match ignore case.
        Try

            ' The trailing 0, 1, 0 are origin, interval and limit: interval 1 skips every other
            ' SECOND period, giving data about every two seconds, and limit 0 keeps it coming
            ' until cancelled.
            p3d_simconnect.RequestDataOnSimObject(SimConnectEnums.DATA_REQUESTS.REQUEST_GENERAL, SimConnectEnums.DEFINITIONS.Struct1,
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
                ' Any other failure is passed on as its message with a "Sim Error: " prefix, and
                ' the method returns normally.
                RaiseEvent sendData("Sim Error: " + ex.Message)
            End If
        End Try
    End Sub

End Class
