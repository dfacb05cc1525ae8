' Stand-in for the simulator's managed SimConnect client library: only the members that SolriZa
' calls, written from those calls. It keeps the data definitions, turns the simulator's variables
' into the registered structs and back, queues the simulator's replies for ReceiveMessage, and
' writes every call to Simulator.CallLog.
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Threading

Public Class SimConnect
    Implements IDisposable

    Public Const SIMCONNECT_UNUSED As UInteger = UInteger.MaxValue
    Public Const SIMCONNECT_OBJECT_ID_USER As UInteger = 0
    Public Const SIMCONNECT_GROUP_PRIORITY_HIGHEST As UInteger = 1
    Public Const SIMCONNECT_GROUP_PRIORITY_STANDARD As UInteger = 1900000000
    Public Const SIMCONNECT_CLIENTDATAOFFSET_AUTO As UInteger = UInteger.MaxValue

    Public Delegate Sub RecvOpenEventHandler(sender As SimConnect, data As SIMCONNECT_RECV_OPEN)
    Public Delegate Sub RecvQuitEventHandler(sender As SimConnect, data As SIMCONNECT_RECV)
    Public Delegate Sub RecvExceptionEventHandler(sender As SimConnect, data As SIMCONNECT_RECV_EXCEPTION)
    Public Delegate Sub RecvEventEventHandler(sender As SimConnect, data As SIMCONNECT_RECV_EVENT)
    Public Delegate Sub RecvEventFilenameEventHandler(sender As SimConnect, data As SIMCONNECT_RECV_EVENT_FILENAME)
    Public Delegate Sub RecvSimobjectDataEventHandler(sender As SimConnect, data As SIMCONNECT_RECV_SIMOBJECT_DATA)
    Public Delegate Sub RecvSimobjectDataBytypeEventHandler(sender As SimConnect, data As SIMCONNECT_RECV_SIMOBJECT_DATA_BYTYPE)
    Public Delegate Sub RecvAssignedObjectIdEventHandler(sender As SimConnect, data As SIMCONNECT_RECV_ASSIGNED_OBJECT_ID)
    Public Delegate Sub RecvWeatherObservationEventHandler(sender As SimConnect, data As SIMCONNECT_RECV_WEATHER_OBSERVATION)
    Public Delegate Sub RecvCloudStateEventHandler(sender As SimConnect, data As SIMCONNECT_RECV_CLOUD_STATE)

    Public Event OnRecvOpen As RecvOpenEventHandler
    Public Event OnRecvQuit As RecvQuitEventHandler
    Public Event OnRecvException As RecvExceptionEventHandler
    Public Event OnRecvEvent As RecvEventEventHandler
    Public Event OnRecvEventFilename As RecvEventFilenameEventHandler
    Public Event OnRecvSimobjectData As RecvSimobjectDataEventHandler
    Public Event OnRecvSimobjectDataBytype As RecvSimobjectDataBytypeEventHandler
    Public Event OnRecvAssignedObjectId As RecvAssignedObjectIdEventHandler
    Public Event OnRecvWeatherObservation As RecvWeatherObservationEventHandler
    Public Event OnRecvCloudState As RecvCloudStateEventHandler

    Private ReadOnly mQueue As New Queue(Of SIMCONNECT_RECV)
    Private ReadOnly mDatums As New Dictionary(Of UInteger, List(Of KeyValuePair(Of String, SIMCONNECT_DATATYPE)))
    Private ReadOnly mStructs As New Dictionary(Of UInteger, Type)
    ''' <summary>Request id -> definition id, object id.</summary>
    Private ReadOnly mRequests As New Dictionary(Of UInteger, UInteger())
    Private ReadOnly mEvents As New Dictionary(Of UInteger, String)

    Public Sub New(szName As String, hWnd As IntPtr, UserEventWin32 As UInteger, hEventHandle As WaitHandle, ConfigIndex As UInteger)
        Log("Open", szName)
        If Not Simulator.Running Then Throw New COMException("The simulator is not running", &H80004005)
        Post(New SIMCONNECT_RECV_OPEN)
    End Sub

    ''' <summary>Queues a message from the simulator for the next ReceiveMessage.</summary>
    Public Sub Post(data As SIMCONNECT_RECV)
        mQueue.Enqueue(data)
    End Sub

    Private Sub Refuse(exception As SIMCONNECT_EXCEPTION)
        Post(New SIMCONNECT_RECV_EXCEPTION With {.dwException = CUInt(exception)})
    End Sub

    Private Shared Sub Log(method As String, ParamArray args() As Object)
        Dim line As String = method
        For Each arg As Object In args
            line &= " " & Convert.ToString(arg, CultureInfo.InvariantCulture)
        Next
        Simulator.CallLog.Add(line)
    End Sub

    Private Shared Function Id(value As [Enum]) As UInteger
        Return Convert.ToUInt32(value)
    End Function

    ''' <summary>Raises the event of each queued message in order, then sends each active request's data.</summary>
    Public Sub ReceiveMessage()
        Log("ReceiveMessage")
        While mQueue.Count > 0
            Dispatch(mQueue.Dequeue())
        End While
        If Not Simulator.Running Then Exit Sub
        For Each request As KeyValuePair(Of UInteger, UInteger()) In New List(Of KeyValuePair(Of UInteger, UInteger()))(mRequests)
            ' Each active request answers on every call, whatever its period, interval or limit,
            ' and dwObjectID and dwDefineID stay unset, unlike SimConnect, which sends by the
            ' period and fills both.
            Dispatch(New SIMCONNECT_RECV_SIMOBJECT_DATA With {.dwRequestID = request.Key, .dwData = {ReadObject(request.Value(0), request.Value(1))}})
        Next
    End Sub

    Private Sub Dispatch(data As SIMCONNECT_RECV)
        If TypeOf data Is SIMCONNECT_RECV_OPEN Then
            RaiseEvent OnRecvOpen(Me, DirectCast(data, SIMCONNECT_RECV_OPEN))
        ElseIf TypeOf data Is SIMCONNECT_RECV_EXCEPTION Then
            RaiseEvent OnRecvException(Me, DirectCast(data, SIMCONNECT_RECV_EXCEPTION))
        ElseIf TypeOf data Is SIMCONNECT_RECV_EVENT_FILENAME Then
            RaiseEvent OnRecvEventFilename(Me, DirectCast(data, SIMCONNECT_RECV_EVENT_FILENAME))
        ElseIf TypeOf data Is SIMCONNECT_RECV_EVENT Then
            RaiseEvent OnRecvEvent(Me, DirectCast(data, SIMCONNECT_RECV_EVENT))
        ElseIf TypeOf data Is SIMCONNECT_RECV_SIMOBJECT_DATA_BYTYPE Then
            RaiseEvent OnRecvSimobjectDataBytype(Me, DirectCast(data, SIMCONNECT_RECV_SIMOBJECT_DATA_BYTYPE))
        ElseIf TypeOf data Is SIMCONNECT_RECV_SIMOBJECT_DATA Then
            RaiseEvent OnRecvSimobjectData(Me, DirectCast(data, SIMCONNECT_RECV_SIMOBJECT_DATA))
        ElseIf TypeOf data Is SIMCONNECT_RECV_ASSIGNED_OBJECT_ID Then
            RaiseEvent OnRecvAssignedObjectId(Me, DirectCast(data, SIMCONNECT_RECV_ASSIGNED_OBJECT_ID))
        ElseIf TypeOf data Is SIMCONNECT_RECV_WEATHER_OBSERVATION Then
            RaiseEvent OnRecvWeatherObservation(Me, DirectCast(data, SIMCONNECT_RECV_WEATHER_OBSERVATION))
        ElseIf TypeOf data Is SIMCONNECT_RECV_CLOUD_STATE Then
            RaiseEvent OnRecvCloudState(Me, DirectCast(data, SIMCONNECT_RECV_CLOUD_STATE))
        Else
            RaiseEvent OnRecvQuit(Me, data)
        End If
    End Sub

#Region " Data definitions "
    Public Sub AddToDataDefinition(DefineID As [Enum], DatumName As String, UnitsName As String, DatumType As SIMCONNECT_DATATYPE, fEpsilon As Single, DatumID As UInteger)
        ' Units, epsilon and datum id go only to the log, so values are not converted, unlike
        ' SimConnect, which converts them into the given units.
        Log("AddToDataDefinition", DefineID, DatumName, UnitsName, DatumType)
        If Not mDatums.ContainsKey(Id(DefineID)) Then mDatums(Id(DefineID)) = New List(Of KeyValuePair(Of String, SIMCONNECT_DATATYPE))
        mDatums(Id(DefineID)).Add(New KeyValuePair(Of String, SIMCONNECT_DATATYPE)(DatumName, DatumType))
    End Sub

    Public Sub RegisterDataDefineStruct(Of T)(dwID As [Enum])
        Log("RegisterDataDefineStruct", dwID, GetType(T).Name)
        mStructs(Id(dwID)) = GetType(T)
    End Sub

    Private Function Defined(DefineID As UInteger) As Boolean
        If mDatums.ContainsKey(DefineID) Then Return True
        Refuse(SIMCONNECT_EXCEPTION.UNRECOGNIZED_ID)
        Return False
    End Function

    Private Shared Function Size(type As SIMCONNECT_DATATYPE) As Integer
        Select Case type
            Case SIMCONNECT_DATATYPE.FLOAT64 : Return 8
            Case SIMCONNECT_DATATYPE.STRING32 : Return 32
            Case SIMCONNECT_DATATYPE.STRING256 : Return 256
            Case Else : Return 4
        End Select
    End Function

    ''' <summary>The object's variables, datum by datum, turned into the registered struct.</summary>
    Private Function ReadObject(DefineID As UInteger, ObjectID As UInteger) As Object
        Dim variables As Dictionary(Of String, Object) = Simulator.Aircraft(CInt(ObjectID))
        Dim bytes As New List(Of Byte)
        For Each datum As KeyValuePair(Of String, SIMCONNECT_DATATYPE) In mDatums(DefineID)
            Dim value As Object = Nothing
            variables.TryGetValue(datum.Key, value)
            Select Case datum.Value
                Case SIMCONNECT_DATATYPE.INT32 : bytes.AddRange(BitConverter.GetBytes(Convert.ToInt32(value)))
                Case SIMCONNECT_DATATYPE.FLOAT32 : bytes.AddRange(BitConverter.GetBytes(Convert.ToSingle(value)))
                Case SIMCONNECT_DATATYPE.FLOAT64 : bytes.AddRange(BitConverter.GetBytes(Convert.ToDouble(value)))
                Case Else
                    Dim text(Size(datum.Value) - 1) As Byte
                    Dim encoded As Byte() = Encoding.Default.GetBytes(Convert.ToString(value))
                    Array.Copy(encoded, text, Math.Min(encoded.Length, text.Length - 1))
                    bytes.AddRange(text)
            End Select
        Next
        Dim type As Type = mStructs(DefineID)
        Dim padded(Math.Max(bytes.Count, Marshal.SizeOf(type)) - 1) As Byte
        bytes.CopyTo(padded)
        Dim buffer As IntPtr = Marshal.AllocHGlobal(padded.Length)
        Try
            Marshal.Copy(padded, 0, buffer, padded.Length)
            Return Marshal.PtrToStructure(buffer, type)
        Finally
            Marshal.FreeHGlobal(buffer)
        End Try
    End Function

    Public Sub SetDataOnSimObject(DefineID As [Enum], ObjectID As UInteger, Flags As SIMCONNECT_DATA_SET_FLAG, pDataSet As Object)
        Log("SetDataOnSimObject", DefineID, ObjectID, Flags, pDataSet)
        If Not Defined(Id(DefineID)) Then Exit Sub
        Dim bytes(Marshal.SizeOf(pDataSet) - 1) As Byte
        Dim buffer As IntPtr = Marshal.AllocHGlobal(bytes.Length)
        Try
            Marshal.StructureToPtr(pDataSet, buffer, False)
            Marshal.Copy(buffer, bytes, 0, bytes.Length)
        Finally
            Marshal.FreeHGlobal(buffer)
        End Try
        Dim variables As Dictionary(Of String, Object) = Simulator.Aircraft(CInt(ObjectID))
        Dim offset As Integer = 0
        For Each datum As KeyValuePair(Of String, SIMCONNECT_DATATYPE) In mDatums(Id(DefineID))
            Select Case datum.Value
                Case SIMCONNECT_DATATYPE.INT32 : variables(datum.Key) = BitConverter.ToInt32(bytes, offset)
                Case SIMCONNECT_DATATYPE.FLOAT32 : variables(datum.Key) = BitConverter.ToSingle(bytes, offset)
                Case SIMCONNECT_DATATYPE.FLOAT64 : variables(datum.Key) = BitConverter.ToDouble(bytes, offset)
                Case Else : variables(datum.Key) = Encoding.Default.GetString(bytes, offset, Size(datum.Value)).Split(ChrW(0))(0)
            End Select
            offset += Size(datum.Value)
        Next
    End Sub

    ''' <summary>The request stays active: every ReceiveMessage sends the object's data.</summary>
    Public Sub RequestDataOnSimObject(RequestID As [Enum], DefineID As [Enum], ObjectID As UInteger, Period As SIMCONNECT_PERIOD, Flags As SIMCONNECT_DATA_REQUEST_FLAG, origin As UInteger, interval As UInteger, limit As UInteger)
        Log("RequestDataOnSimObject", RequestID, DefineID, ObjectID, Period, Flags, origin, interval, limit)
        If Defined(Id(DefineID)) Then mRequests(Id(RequestID)) = {Id(DefineID), ObjectID}
    End Sub

    ''' <summary>Sends the data of each aircraft within the radius of the user aircraft, once.</summary>
    Public Sub RequestDataOnSimObjectType(RequestID As [Enum], DefineID As [Enum], dwRadiusMeters As UInteger, type As SIMCONNECT_SIMOBJECT_TYPE)
        Log("RequestDataOnSimObjectType", RequestID, DefineID, dwRadiusMeters, type)
        If Not Defined(Id(DefineID)) Then Exit Sub
        For index As Integer = 0 To Simulator.Aircraft.Count - 1
            If Simulator.Distance(Variable(0, "PLANE LATITUDE"), Variable(0, "PLANE LONGITUDE"), Variable(index, "PLANE LATITUDE"), Variable(index, "PLANE LONGITUDE")) <= dwRadiusMeters Then
                ' The reply is queued at once, and its object id, entry number and count stay
                ' unset, unlike SimConnect, which numbers each reply and names its object.
                Post(New SIMCONNECT_RECV_SIMOBJECT_DATA_BYTYPE With {.dwRequestID = Id(RequestID), .dwData = {ReadObject(Id(DefineID), CUInt(index))}})
            End If
        Next
    End Sub

    Private Shared Function Variable(index As Integer, name As String) As Double
        Dim value As Object = Nothing
        Simulator.Aircraft(index).TryGetValue(name, value)
        Return Convert.ToDouble(value)
    End Function
#End Region

#Region " Events, menus and text "
    Public Sub MapClientEventToSimEvent(EventID As [Enum], EventName As String)
        Log("MapClientEventToSimEvent", EventID, EventName)
        mEvents(Id(EventID)) = EventName
    End Sub

    Public Sub TransmitClientEvent(ObjectID As UInteger, EventID As [Enum], dwData As UInteger, GroupID As [Enum], Flags As SIMCONNECT_EVENT_FLAG)
        If mEvents.ContainsKey(Id(EventID)) Then
            Log("TransmitClientEvent", ObjectID, mEvents(Id(EventID)), dwData, GroupID, Flags)
        Else
            Log("TransmitClientEvent", ObjectID, EventID, dwData, GroupID, Flags)
            Refuse(SIMCONNECT_EXCEPTION.UNRECOGNIZED_ID)
        End If
    End Sub

    Public Sub SubscribeToSystemEvent(EventID As [Enum], SystemEventName As String)
        ' This call is only logged, and this stub never sends a system event, unlike SimConnect,
        ' which sends a subscribed event when it occurs.
        Log("SubscribeToSystemEvent", EventID, SystemEventName)
    End Sub

    Public Sub AddClientEventToNotificationGroup(GroupID As [Enum], EventID As [Enum], bMaskable As Boolean)
        Log("AddClientEventToNotificationGroup", GroupID, EventID, bMaskable)
    End Sub

    Public Sub SetNotificationGroupPriority(GroupID As [Enum], uPriority As UInteger)
        Log("SetNotificationGroupPriority", GroupID, uPriority)
    End Sub

    Public Sub MapInputEventToClientEvent(GroupID As [Enum], szInputDefinition As String, DownEventID As [Enum], DownValue As UInteger, UpEventID As [Enum], UpValue As UInteger, bMaskable As Boolean)
        Log("MapInputEventToClientEvent", GroupID, szInputDefinition, DownEventID, DownValue, UpEventID, UpValue, bMaskable)
    End Sub

    Public Sub SetInputGroupState(GroupID As [Enum], dwState As UInteger)
        Log("SetInputGroupState", GroupID, dwState)
    End Sub

    Public Sub SetInputGroupPriority(GroupID As [Enum], uPriority As UInteger)
        Log("SetInputGroupPriority", GroupID, uPriority)
    End Sub

    Public Sub MenuAddItem(szMenuItem As String, MenuEventID As [Enum], dwData As UInteger)
        Log("MenuAddItem", szMenuItem, MenuEventID, dwData)
    End Sub

    Public Sub Text(type As SIMCONNECT_TEXT_TYPE, fTimeSeconds As Single, EventID As [Enum], pDataSet As Object)
        ' This call is only logged: nothing is shown and a menu never sends back a choice, unlike
        ' SimConnect, which answers a menu with an event.
        Log("Text", type, fTimeSeconds, EventID, pDataSet)
    End Sub

    Public Sub CameraSetRelative6DOF(fDeltaX As Single, fDeltaY As Single, fDeltaZ As Single, fPitchDeg As Single, fBankDeg As Single, fHeadingDeg As Single)
        ' This call is only logged, so the camera does not move in this stub.
        Log("CameraSetRelative6DOF", fDeltaX, fDeltaY, fDeltaZ, fPitchDeg, fBankDeg, fHeadingDeg)
    End Sub
#End Region

#Region " Client data "
    Public Sub MapClientDataNameToID(szClientDataName As String, ClientDataID As [Enum])
        Log("MapClientDataNameToID", szClientDataName, ClientDataID)
    End Sub

    Public Sub CreateClientData(ClientDataID As [Enum], dwSize As UInteger, Flags As SIMCONNECT_CREATE_CLIENT_DATA_FLAG)
        Log("CreateClientData", ClientDataID, dwSize, Flags)
    End Sub

    Public Sub AddToClientDataDefinition(DefineID As [Enum], dwOffset As UInteger, dwSizeOrType As UInteger, fEpsilon As Single, DatumID As UInteger)
        Log("AddToClientDataDefinition", DefineID, dwOffset, dwSizeOrType, fEpsilon, DatumID)
    End Sub

    Public Sub SetClientData(ClientDataID As [Enum], DefineID As [Enum], Flags As SIMCONNECT_CLIENT_DATA_SET_FLAG, dwReserved As UInteger, pDataSet As Object)
        Log("SetClientData", ClientDataID, DefineID, Flags, dwReserved, pDataSet)
    End Sub
#End Region

#Region " Weather "
    ''' <summary>Stores the METAR under its first word, the station's ICAO.</summary>
    Public Sub WeatherSetObservation(Seconds As UInteger, szMETAR As String)
        ' Seconds is only logged, and the new observation replaces any earlier one for the station
        ' at once, unlike SimConnect, which uses Seconds as the transition time.
        Log("WeatherSetObservation", Seconds, szMETAR)
        Simulator.Observations(szMETAR.Split(" "c)(0)) = szMETAR
    End Sub

    Public Sub WeatherRequestObservationAtStation(RequestID As [Enum], szICAO As String)
        Log("WeatherRequestObservationAtStation", RequestID, szICAO)
        AnswerObservation(RequestID, If(Simulator.Observations.ContainsKey(szICAO), szICAO, Nothing))
    End Sub

    Public Sub WeatherRequestObservationAtNearestStation(RequestID As [Enum], lat As Single, lon As Single)
        Log("WeatherRequestObservationAtNearestStation", RequestID, lat, lon)
        ' Only stations created through WeatherCreateStation that hold an observation are
        ' searched, and with none the request is refused, unlike SimConnect, where built-in
        ' stations also count.
        AnswerObservation(RequestID, NearestObservation(lat, lon))
    End Sub

    Public Sub WeatherRequestInterpolatedObservation(RequestID As [Enum], lat As Single, lon As Single, alt As Single)
        Log("WeatherRequestInterpolatedObservation", RequestID, lat, lon, alt)
        ' Altitude is ignored and the nearest station's METAR is returned unchanged, unlike
        ' SimConnect, which interpolates between stations.
        AnswerObservation(RequestID, NearestObservation(lat, lon))
    End Sub

    Private Shared Function NearestObservation(lat As Single, lon As Single) As String
        Dim nearest As String = Nothing
        Dim nearestDistance As Double = Double.MaxValue
        For Each station As KeyValuePair(Of String, Single()) In Simulator.Stations
            Dim stationDistance As Double = Simulator.Distance(lat, lon, station.Value(0), station.Value(1))
            If Simulator.Observations.ContainsKey(station.Key) AndAlso stationDistance < nearestDistance Then
                nearest = station.Key
                nearestDistance = stationDistance
            End If
        Next
        Return nearest
    End Function

    Private Sub AnswerObservation(RequestID As [Enum], icao As String)
        If icao Is Nothing Then
            Refuse(SIMCONNECT_EXCEPTION.WEATHER_UNABLE_TO_GET_OBSERVATION)
        Else
            Post(New SIMCONNECT_RECV_WEATHER_OBSERVATION With {.dwRequestID = Id(RequestID), .szMetar = Simulator.Observations(icao)})
        End If
    End Sub

    Public Sub WeatherCreateStation(RequestID As [Enum], szICAO As String, szName As String, lat As Single, lon As Single, alt As Single)
        Log("WeatherCreateStation", RequestID, szICAO, szName, lat, lon, alt)
        Simulator.Stations(szICAO) = {lat, lon, alt}
    End Sub

    Public Sub WeatherRemoveStation(RequestID As [Enum], szICAO As String)
        Log("WeatherRemoveStation", RequestID, szICAO)
        If Not Simulator.Stations.Remove(szICAO) Then Refuse(SIMCONNECT_EXCEPTION.WEATHER_UNABLE_TO_REMOVE_STATION)
    End Sub

    Public Sub WeatherCreateThermal(RequestID As [Enum], lat As Single, lon As Single, alt As Single, radius As Single, height As Single, coreRate As Single, coreTurbulence As Single, sinkRate As Single, sinkTurbulence As Single, coreSize As Single, coreTransitionSize As Single, sinkLayerSize As Single, sinkTransitionSize As Single)
        Log("WeatherCreateThermal", RequestID, lat, lon, alt, radius, height, coreRate, coreTurbulence, sinkRate, sinkTurbulence, coreSize, coreTransitionSize, sinkLayerSize, sinkTransitionSize)
        Simulator.LastObjectID += 1UI
        Simulator.Thermals(Simulator.LastObjectID) = {lat, lon, alt, radius, height, coreRate, coreTurbulence, sinkRate, sinkTurbulence, coreSize, coreTransitionSize, sinkLayerSize, sinkTransitionSize}
        Post(New SIMCONNECT_RECV_ASSIGNED_OBJECT_ID With {.dwRequestID = Id(RequestID), .dwObjectID = Simulator.LastObjectID})
    End Sub

    Public Sub WeatherRemoveThermal(ObjectID As UInteger)
        Log("WeatherRemoveThermal", ObjectID)
        If Not Simulator.Thermals.Remove(ObjectID) Then Refuse(SIMCONNECT_EXCEPTION.UNRECOGNIZED_ID)
    End Sub

    Public Sub WeatherRequestCloudState(RequestID As [Enum], minLat As Single, minLon As Single, minAlt As Single, maxLat As Single, maxLon As Single, maxAlt As Single, dwFlags As UInteger)
        Log("WeatherRequestCloudState", RequestID, minLat, minLon, minAlt, maxLat, maxLon, maxAlt, dwFlags)
        ' The bounds and flags are ignored and the reply always carries Simulator.CloudState,
        ' unlike SimConnect, which reports the clouds inside the given box.
        Post(New SIMCONNECT_RECV_CLOUD_STATE With {.dwRequestID = Id(RequestID), .rgbData = Simulator.CloudState})
    End Sub

    Public Sub WeatherSetModeCustom()
        ' The weather-mode calls are only logged and change nothing in this stub.
        Log("WeatherSetModeCustom")
    End Sub

    Public Sub WeatherSetModeGlobal()
        Log("WeatherSetModeGlobal")
    End Sub

    Public Sub WeatherSetModeTheme(szThemeName As String)
        Log("WeatherSetModeTheme", szThemeName)
    End Sub

    Public Sub WeatherSetModeServer(dwPort As UInteger, dwSeconds As UInteger)
        Log("WeatherSetModeServer", dwPort, dwSeconds)
    End Sub

    Public Sub WeatherSetDynamicUpdateRate(dwRate As UInteger)
        Log("WeatherSetDynamicUpdateRate", dwRate)
    End Sub
#End Region

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Dispose is only logged and nothing is closed, unlike SimConnect, whose Dispose ends the
        ' connection.
        Log("Dispose")
    End Sub

End Class
