Option Compare Text

Imports LockheedMartin.Prepar3D.SimConnect

''' <summary>
''' Registers the Struct9 communications definition and starts its periodic request. Status text
''' goes out through sendData.
''' </summary>
Public Class SimConnect_Comms

    Event sendData(ByVal value As String)

    ''' <summary>
    ''' Register the radio data definitions to the p3d_simconnect object.
    ''' </summary>
    ''' <param name="p3d_simconnect"></param>
    ''' <remarks></remarks>
    Friend Sub RegisterCommDataDefs(ByVal p3d_simconnect As SimConnect)

        ' Field order, count and data types must match SimConnectStructs.Struct9.
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct9, "COM ACTIVE FREQUENCY:1", "MHz", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct9, "COM ACTIVE FREQUENCY:2", "MHz", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct9, "COM RECIEVE ALL", "bool", SIMCONNECT_DATATYPE.INT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct9, "COM TRANSMIT:1", "bool", SIMCONNECT_DATATYPE.INT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct9, "COM TRANSMIT:2", "bool", SIMCONNECT_DATATYPE.INT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct9, "COM STATUS:1", "enum", SIMCONNECT_DATATYPE.INT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct9, "COM STATUS:2", "enum", SIMCONNECT_DATATYPE.INT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.RegisterDataDefineStruct(Of SimConnectStructs.Struct9)(SimConnectEnums.DEFINITIONS.Struct9)

    End Sub

    ''' <summary>
    ''' Same period, interval and limit as the Struct1 request.
    ''' </summary>
    Friend Sub requestData(ByVal p3d_simconnect As SimConnect)

        Try

            p3d_simconnect.RequestDataOnSimObject(SimConnectEnums.DATA_REQUESTS.REQUEST_COMMS, SimConnectEnums.DEFINITIONS.Struct9,
                                                  SimConnect.SIMCONNECT_OBJECT_ID_USER, SIMCONNECT_PERIOD.SECOND, SIMCONNECT_DATA_REQUEST_FLAG.DEFAULT, 0, 1, 0)

        Catch ex As Exception
            If InStr(ex.Message, "0xC000020D") > 0 Then
                'P3D was closed ...
                RaiseEvent sendData("SimConnect Msg: P3D closed while ASE Connected!")
            Else
                RaiseEvent sendData("Sim Error: " + ex.Message)
            End If
        End Try
    End Sub

End Class
