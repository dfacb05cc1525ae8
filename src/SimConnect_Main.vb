' Wraps one managed SimConnect session with Prepar3D. connect creates the SimConnect object, and
' initDataRequest then registers data definitions, system-event subscriptions, receive handlers
' and client data areas through the helper components. Incoming messages are dispatched only when
' Recieve calls ReceiveMessage, either from the 500 ms timer that OnRecvOpen starts or from the
' caller through MaualReceive. The handlers cast each payload by its request or event ID and raise
' it again as a typed event of this class. Outgoing calls depend on state set earlier: the event
' mappings made in OnRecvOpen, the last thermal ID and the latest control deflections.
Imports LockheedMartin.Prepar3D.SimConnect
Imports System.IO

''' <summary>
''' Holds at most one live p3d_simconnect at a time and passes it as an argument to each helper
''' component call made here.
''' </summary>
Public Class SimConnect_Main

    ''' <summary>
    ''' Opens no connection. It only records the logging path and the timer period, so connect must
    ''' be called before any data flows.
    ''' </summary>
    Public Sub New(ByVal loggingPath As String)
        ' class instance messaging to the parent
        p3d_simconnect = Nothing ' must be initialized otherwise 
        ' The path is assigned on the SimConnectStructs type, not on this instance.
        SimConnectStructs.mLoggingPath = loggingPath
        ' A 500 ms period gives two ReceiveMessage polls per second, but only after OnRecvOpen
        ' starts the timer.
        mTimer.Interval = 500
    End Sub
    'Initialize Events
    Public Event simConnected(ByVal value As Boolean)
    ''' <summary>
    ''' Raised from OnReceiveEvent when the subscribed CrashReset system event arrives.
    ''' </summary>
    Public Event simCrashed()
    ''' <summary>
    ''' Single text channel for status lines, SimConnect exception names and messages forwarded from
    ''' the helper components.
    ''' </summary>
    Public Event sendSimconnectMessage(ByVal value As String)
    ''' <summary>
    ''' The typed data events carry the structure cast from dwData(0) in the receive handler whose
    ''' request ID matches that structure.
    ''' </summary>
    Public Event sendGeneralData(ByVal value As SimConnectStructs.Struct1)
    Public Event sendLightingData(ByVal value As SimConnectStructs.Struct2)
    Public Event sendInstrumentData(ByVal value As SimConnectStructs.Struct3)
    Public Event sendEngineData(ByVal value As SimConnectStructs.Struct4)
    Public Event sendEnvironmentData(ByVal value As SimConnectStructs.Struct5)
    Public Event sendControlData(ByVal value As SimConnectStructs.Struct6)
    Public Event sendPayloadData(ByVal value As SimConnectStructs.Struct7)
    Public Event sendCofGData(ByVal value As SimConnectStructs.Struct8)
    Public Event sendCommsData(ByVal value As SimConnectStructs.Struct9)
    Public Event sendWeatherData(ByVal value As SimConnectStructs.StructWeather)
    ''' <summary>
    ''' Raised both for the PositionChanged system event and for FlightLoaded, so a handler cannot
    ''' tell which of the two caused it.
    ''' </summary>
    Public Event LocationChanged()
    Public Event MenuRequest()
    ''' <summary>
    ''' Carries the dwData of EVENT_MENUPRESS converted to Integer. That event comes back after a
    ''' menu shown by SendTextMenu.
    ''' </summary>
    Public Event MenuPress(ByVal value As Integer)
    Public Event FlightPlanLoaded(ByVal fpFileName As String)
    ''' <summary>
    ''' True only when the Sim event arrives with dwData equal to 1. Any other value gives False.
    ''' </summary>
    Public Event SimIsRunning(ByVal Value As Boolean)
    Public Event SimIsPaused(ByVal Value As Boolean)
    ''' <summary>
    ''' Passes the raw rgbData of a cloud state reply without interpreting it.
    ''' </summary>
    Public Event sendCloudState(ByVal value() As Object)
    Public Event sendLocalAC(ByVal value As SimConnectStructs.Struct11)
    Public Event sendAmbient(ByVal value As SimConnectStructs.Struct12)

    ''' <summary>
    ''' A Windows Forms timer raises Tick on the thread that runs the message loop, so every handler
    ''' dispatched from Recieve runs on that thread.
    ''' </summary>
    Private WithEvents mTimer As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Nothing means no session exists. connect, DisposeConnection and several senders branch on
    ''' this, while others call it without checking.
    ''' </summary>
    Public p3d_simconnect As LockheedMartin.Prepar3D.SimConnect.SimConnect = Nothing
    ''' <summary>
    ''' Passed to the SimConnect constructor as the user message ID. The window handle given there
    ''' is IntPtr.Zero, so this class pulls messages with ReceiveMessage instead.
    ''' </summary>
    Private Const WM_USER_SIMCONNECT As Integer = 1042

    ''' <summary>
    ''' Each helper registers its own data definitions and requests against the connection handed to
    ''' it. Their sendData text is forwarded as sendSimconnectMessage at the end of the class.
    ''' </summary>
    Private WithEvents mSimconnectBaseData As New SimConnect_BaseData
    Private WithEvents mSimconnectInstruments As New SimConnect_Instruments
    Private WithEvents mSimconnectEnvironment As New SimConnect_Environment
    ''' <summary>
    ''' The weather helper is not touched by initDataRequest. It is used only by the weather,
    ''' station and mode methods and by SetModeCustom.
    ''' </summary>
    Private WithEvents mSimconnectWx As New SimConnect_Wx_Main
    Private WithEvents mSimconnectComms As New SimConnect_Comms
    Private WithEvents mSimconnectOtherAicraft As New SimConnect_OtherAircraft

    ''' <summary>
    ''' mLat and mLong are cached as Single from each REQUEST_ENVIRONMENT frame, and mAlt from
    ''' REQUEST_INSTRUMENTS.
    ''' </summary>
    Private mLat As Single = 0
    Private mLong As Single = 0
    Private mAlt As Single = 0
    ''' <summary>
    ''' Follows the Paused and Unpaused system events received in OnReceiveEvent.
    ''' </summary>
    Private mPaused As Boolean = False
    ''' <summary>
    ''' Starts False and flips on each jetway toggle sent through SendEvents case 11. It counts only
    ''' the toggles sent from here and is never read back from the simulator.
    ''' </summary>
    Private mJetwayOpen As Boolean = False
    Private stationsRegsitered As Boolean

    ''' <summary>
    ''' Connection flag read by RequestConnectedStatus. It is set in OnRecvOpen or by a titled
    ''' REQUEST_GENERAL frame, and cleared in closeConnection.
    ''' </summary>
    Private mConnected As Boolean
    Private mSimConnectVersion As String
    ''' <summary>
    ''' Created only by getSimConnectVersion, and only when a matching side-by-side directory with a
    ''' positive third version part is found.
    ''' </summary>
    Private mSimConnectContextHelper As SimConnect_ActivationContextHelper
    Private LastThermID As Integer = 500
    ''' <summary>
    ''' These three flags are copied from the connect arguments and read later in OnRecvOpen to
    ''' decide timer start, custom weather mode and aircraft event mapping.
    ''' </summary>
    Private mCustomModeReq As Boolean = False
    Private mManualReceive As Boolean = False
    Private mMapAircraftEvents As Boolean = False
    ''' <summary>
    ''' -1 means no thermal is known. OnRecvObjectID stores the assigned ID, and SendThermaltoP3D
    ''' removes it and resets the value to -1.
    ''' </summary>
    Private LastThermalID As Integer = -1
    ''' <summary>
    ''' Latest REQUEST_CONTROLS frame. It stays all zero until the first one arrives, so the
    ''' deflection gates in the SendRotation methods pass before then.
    ''' </summary>
    Private SimpleControls As SimConnectStructs.Struct18

    ''' <summary>
    ''' Each tick pumps the SimConnect queue once. Every receive handler in this class runs inside
    ''' that call.
    ''' </summary>
    Private Sub mTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mTimer.Tick
        Recieve()
    End Sub

    ''' <summary>
    ''' Scans the side-by-side manifest directories for SimConnect builds and keeps the one whose
    ''' third version part is highest. If one is found, it creates the activation context helper.
    ''' </summary>
    Private Sub getSimConnectVersion()

        Dim xSimConnectVersion As String = Nothing
        ' Built from the windir environment variable. GetDirectories throws if the Manifests
        ' directory does not exist.
        Dim xWinsxsdir As New DirectoryInfo(Environment.GetEnvironmentVariable("windir") & "\WinSxS\Manifests")
        Dim xMakeSxSDir As System.IO.DirectoryInfo() = xWinsxsdir.GetDirectories()
        Dim xSxsDirectories As String
        Dim xSimConnectVersionInfo As String()
        Dim xMakeMajorVersionValue, xMajorVersionValue As Integer

        xMajorVersionValue = 0
        For Each xSxsDir As DirectoryInfo In xMakeSxSDir
            xSxsDirectories = xSxsDir.FullName

            ' A case-insensitive substring test on the full directory path. Every directory whose
            ' path contains SimConnect is inspected.
            If InStr(xSxsDirectories, "SimConnect", CompareMethod.Text) > 0 Then
                ' FileVersion text is cut at the first "(", and the part before it, trimmed,
                ' becomes the dotted version string.
                xSimConnectVersionInfo = FileVersionInfo.GetVersionInfo(xSxsDirectories & "\SimConnect.dll").FileVersion.Split("("c)

                mSimConnectVersion = xSimConnectVersionInfo(0).Trim

                'break down
                xSimConnectVersionInfo = mSimConnectVersion.Split("."c)
                ' The third dotted part is the comparison value, so "a.b.123.d" yields 123. CInt
                ' throws if that part is not numeric, and indexing throws if there are fewer than
                ' three parts.
                xMakeMajorVersionValue = CInt(xSimConnectVersionInfo(2))

                ' Only a strictly greater value replaces the current best, so among equal values
                ' the first directory scanned wins.
                If xMajorVersionValue < xMakeMajorVersionValue Then
                    xMajorVersionValue = xMakeMajorVersionValue
                    xSimConnectVersion = xSxsDirectories
                End If
            End If
        Next

        ' The best starts at 0, so a directory counts only if its third part is above 0. With no
        ' such directory, mSimConnectContextHelper stays Nothing.
        If xSimConnectVersion Is Nothing = False Then
            mSimConnectContextHelper = New SimConnect_ActivationContextHelper
        End If
    End Sub

    ''' <summary>
    ''' Starts a connection attempt and returns before it is confirmed. Confirmation arrives later
    ''' as OnRecvOpen, and only when something calls Recieve or MaualReceive, because the timer
    ''' starts inside OnRecvOpen.
    ''' </summary>
    Public Sub connect(ByVal CustomModeReq As Boolean, ByVal manualReceive As Boolean, ByVal mapAircraftEvents As Boolean)
        Try
            ' Reports the state of the field before any action, so the log shows whether this call
            ' will create or tear down.
            If p3d_simconnect Is Nothing Then
                RaiseEvent sendSimconnectMessage("Sim Msg: p3d_simconnect is NOTHING ...")
            Else
                RaiseEvent sendSimconnectMessage("Sim Msg: p3d_simconnect is NOT NOTHING ...")
            End If


            If p3d_simconnect Is Nothing Then
                ' the user clicked on CONNECT but did not START SIM. This will creare a managed dll exception handler so that the simconnect object never gets disposed. Apparently when p3d.exe is started the simconnect.dll detects it and commes alive - doesn't work with one time start managed debug configuration

                p3d_simconnect = New LockheedMartin.Prepar3D.SimConnect.SimConnect("AS16_P3D Managed Data Request", IntPtr.Zero, WM_USER_SIMCONNECT, Nothing, 0)
                RaiseEvent sendSimconnectMessage("Sim Msg: Connection request sent ...")
                ' The open, quit and exception handlers are attached first inside initDataRequest,
                ' before any request is sent, so no reply can arrive without a handler.
                initDataRequest()
                ' These assignments come after initDataRequest, yet still before OnRecvOpen can
                ' read them. That handler is dispatched only by a later ReceiveMessage call.
                mCustomModeReq = CustomModeReq
                mManualReceive = manualReceive
                mMapAircraftEvents = mapAircraftEvents
            Else
                ' The deliberate throw sends control to the Catch block, which closes and disposes
                ' the pending object. A second connect while waiting therefore discards it, and a
                ' third call creates a fresh one.
                Throw New Exception("Connection Instantiated but Connected event has not yet been recevied..")
            End If

        Catch ex As Exception
            ' Also reached when the SimConnect constructor itself fails, for example when the
            ' simulator is not running. Cleanup always runs in the order close, then dispose.
            RaiseEvent sendSimconnectMessage("Sim Msg: Failed to connect - Please ensure P3D is running: " + ex.Message)
            closeConnection()
            DisposeConnection()
        End Try
    End Sub
    ''' <summary>
    ''' Marks the session as ended and stops polling, but keeps the SimConnect object.
    ''' DisposeConnection must follow to release it.
    ''' </summary>
    Public Sub closeConnection()
        If p3d_simconnect Is Nothing = False Then
            RaiseEvent sendSimconnectMessage("Sim Msg: Connection closed")

            ' The False notification is raised only on a real transition, so repeated calls do not
            ' repeat it.
            If mConnected = True Then
                mConnected = False
                RaiseEvent simConnected(mConnected) 'We are disconnected
            End If
        End If

        ' Stopping the timer ends automatic ReceiveMessage polling. Manual Recieve calls still
        ' work while the object exists.
        If mTimer Is Nothing = False Then
            ' provided timely inspection is completed  - timer is never started
            mTimer.Stop()
        End If
    End Sub
    ''' <summary>
    ''' After this call p3d_simconnect is Nothing, so connect takes its create branch and the
    ''' guarded senders return at once.
    ''' </summary>
    Public Sub DisposeConnection()
        If p3d_simconnect Is Nothing = False Then
            p3d_simconnect.Dispose()
            p3d_simconnect = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Order matters here. Handlers are attached first, then definitions are registered, system
    ''' events subscribed, data requested, data handlers attached, and finally the client data areas
    ''' created.
    ''' </summary>
    Private Sub initDataRequest()
        AddHandler p3d_simconnect.OnRecvOpen, New LockheedMartin.Prepar3D.SimConnect.SimConnect.RecvOpenEventHandler(AddressOf p3d_simconnect_OnRecvOpen) 'Events must be registered first (before TaskFlow connection request is received)
        ' EVER EVENT MUST BE MAPPED THROUGH A STANDARDS CONFORMING EVENT HANDLER
        AddHandler p3d_simconnect.OnRecvQuit, New LockheedMartin.Prepar3D.SimConnect.SimConnect.RecvQuitEventHandler(AddressOf p3d_simconnect_OnRecvQuit)
        ' error handler mapping
        AddHandler p3d_simconnect.OnRecvException, New LockheedMartin.Prepar3D.SimConnect.SimConnect.RecvExceptionEventHandler(AddressOf p3d_simconnect_OnRecvException)
        ' Global data sets for what data needs to be requested (Dll.xml)
        mSimconnectBaseData.RegisterBaseDataDefs(p3d_simconnect)
        ' Each helper registers its data definitions before the RequestData calls below refer to
        ' them.
        mSimconnectInstruments.RegisterInstrumentDefs(p3d_simconnect)
        mSimconnectEnvironment.RegisterEnvironmentDefs(p3d_simconnect)
        mSimconnectComms.RegisterCommDataDefs(p3d_simconnect)
        mSimconnectOtherAicraft.RegisterOtherAircraft(p3d_simconnect)

        ' Define system wide events we subscribe to here.
        p3d_simconnect.SubscribeToSystemEvent(SimConnectEnums.EVENT_ID.EVENT_PAUSED, "Paused")
        ' The Paused and Unpaused notifications drive mPaused and the SimIsPaused event in
        ' OnReceiveEvent.
        p3d_simconnect.SubscribeToSystemEvent(SimConnectEnums.EVENT_ID.EVENT_UNPAUSED, "Unpaused")

        ' Takes actions based on changes in the Simulator State (start mSvc etc)
        p3d_simconnect.SubscribeToSystemEvent(SimConnectEnums.EVENT_ID.EVENT_SIMSTART, "SimStart") ' does not seem to work correctly
        ' Each subscription ties a SimConnect system event name to an EVENT_ID. OnReceiveEvent or
        ' OnReceiveEventFilename switches on that ID.
        p3d_simconnect.SubscribeToSystemEvent(SimConnectEnums.EVENT_ID.EVENT_LOCATIONCHANGED, "PositionChanged") 'New location
        p3d_simconnect.SubscribeToSystemEvent(SimConnectEnums.EVENT_ID.EVENT_SIM, "Sim") 'Sim is started
        p3d_simconnect.SubscribeToSystemEvent(SimConnectEnums.EVENT_ID.EVENT_CRASHRESET, "CrashReset") 'User has crashed
        p3d_simconnect.SubscribeToSystemEvent(SimConnectEnums.EVENT_ID.EVENT_SIMSTOP, "SimStop") 'Sim is exited
        ' FlightLoaded and FlightPlanActivated carry a file name, so they arrive through
        ' OnRecvEventFilename rather than OnRecvEvent.
        p3d_simconnect.SubscribeToSystemEvent(SimConnectEnums.EVENT_ID.EVENT_FLIGHTLOADED, "FlightLoaded") 'Flight file has been loaded
        p3d_simconnect.SubscribeToSystemEvent(SimConnectEnums.EVENT_ID.EVENT_FLIGHTPLANLOADED, "FlightPlanActivated")  ' New Flightplan activated

        ' Getting Base data sent to Sync Svc from Taskflow to the simulator
        mSimconnectBaseData.requestData(p3d_simconnect)
        ' These requests come after the definitions and subscriptions above. Their replies reach
        ' OnRecvSimobjectData, keyed by request ID.
        mSimconnectInstruments.RequestData(p3d_simconnect)
        mSimconnectEnvironment.RequestData(p3d_simconnect)
        mSimconnectComms.requestData(p3d_simconnect)

        'Registering to Handle Rec'd Data from  Simulator
        AddHandler p3d_simconnect.OnRecvSimobjectDataBytype, New LockheedMartin.Prepar3D.SimConnect.SimConnect.RecvSimobjectDataBytypeEventHandler(AddressOf p3d_simconnect_OnRecvSimobjectDataBytype)
        ' register the event for DataReceive
        AddHandler p3d_simconnect.OnRecvSimobjectData, New LockheedMartin.Prepar3D.SimConnect.SimConnect.RecvSimobjectDataEventHandler(AddressOf p3d_simconnect_OnRecvSimobjectData)
        ' Weather observation and cloud state replies come from requests made later by the weather
        ' helper through RequestWx, GetMETAR and RequestCloudState.
        AddHandler p3d_simconnect.OnRecvWeatherObservation, New LockheedMartin.Prepar3D.SimConnect.SimConnect.RecvWeatherObservationEventHandler(AddressOf p3d_simconnect_OnRecvWxObs)
        AddHandler p3d_simconnect.OnRecvCloudState, New LockheedMartin.Prepar3D.SimConnect.SimConnect.RecvCloudStateEventHandler(AddressOf p3d_simconnect_OnRecvWxCloudState)

        'Receiving events
        AddHandler p3d_simconnect.OnRecvEvent, New LockheedMartin.Prepar3D.SimConnect.SimConnect.RecvEventEventHandler(AddressOf p3d_simconnect_OnReceiveEvent)
        ' File name events give the handler szFileName, which FlightPlanLoaded passes on.
        AddHandler p3d_simconnect.OnRecvEventFilename, New LockheedMartin.Prepar3D.SimConnect.SimConnect.RecvEventFilenameEventHandler(AddressOf p3d_simconnect_OnReceiveEventFilename)
        ' register event for getting ID back from Sim used to link aircraft
        AddHandler p3d_simconnect.OnRecvAssignedObjectId, New LockheedMartin.Prepar3D.SimConnect.SimConnect.RecvAssignedObjectIdEventHandler(AddressOf p3d_simconnect_OnRecvObjectID)

        'Dynamic Weather
        p3d_simconnect.MapClientDataNameToID("ASADWCWindDirection", SimConnectEnums.CLIENT_DATA_IDS.DWCWINDDIR)
        ' Each named client data area is created read-only with 4 bytes, sized for the single
        ' Integer that SendExternalData writes into it.
        p3d_simconnect.CreateClientData(SimConnectEnums.CLIENT_DATA_IDS.DWCWINDDIR, 4, SIMCONNECT_CREATE_CLIENT_DATA_FLAG.READ_ONLY)
        p3d_simconnect.MapClientDataNameToID("ASADWCWindSpeed", SimConnectEnums.CLIENT_DATA_IDS.DWCWINDSPEED)
        p3d_simconnect.CreateClientData(SimConnectEnums.CLIENT_DATA_IDS.DWCWINDSPEED, 4, SIMCONNECT_CREATE_CLIENT_DATA_FLAG.READ_ONLY)
        p3d_simconnect.MapClientDataNameToID("ASAPREDICTIVEWINDSHEAR", SimConnectEnums.CLIENT_DATA_IDS.PREDICTIVEWINDSHEAR)
        p3d_simconnect.CreateClientData(SimConnectEnums.CLIENT_DATA_IDS.PREDICTIVEWINDSHEAR, 4, SIMCONNECT_CREATE_CLIENT_DATA_FLAG.READ_ONLY)
        ' Each of the three definitions holds one 4-byte item at an automatic offset.
        ' SendExternalData pairs each definition with its client data area.
        p3d_simconnect.AddToClientDataDefinition(SimConnectEnums.DEFINITIONS.Struct13, SimConnect.SIMCONNECT_CLIENTDATAOFFSET_AUTO, 4, 0, 0)
        p3d_simconnect.AddToClientDataDefinition(SimConnectEnums.DEFINITIONS.Struct14, SimConnect.SIMCONNECT_CLIENTDATAOFFSET_AUTO, 4, 0, 0)
        p3d_simconnect.AddToClientDataDefinition(SimConnectEnums.DEFINITIONS.Struct17, SimConnect.SIMCONNECT_CLIENTDATAOFFSET_AUTO, 4, 0, 0)
    End Sub

    ''' <summary>
    ''' Called on every OnRecvOpen. It maps the refresh-scenery key that SendTime transmits.
    ''' </summary>
    Private Sub MapClientEvents()

        'All client events that need a key
        If p3d_simconnect Is Nothing = False Then

            p3d_simconnect.MapClientEventToSimEvent(SimConnectEnums.GENERAL_EVENTS.KEY_REFRESH_SCENERY, "REFRESH_SCENERY")

        End If
    End Sub
    ''' <summary>
    ''' Mapped only when connect was called with mapAircraftEvents True. SendEvents transmits these
    ''' IDs without checking whether that happened.
    ''' </summary>
    Private Sub MapAircraftClientEvents()

        'All Aircraft related events that need a key
        If p3d_simconnect Is Nothing = False Then

            'Event to toggle the engine's failure status
            p3d_simconnect.MapClientEventToSimEvent(SimConnectEnums.AIRCRAFT_EVENTS.KEY_TOGGLE_ENGINE1_FAILURE, "TOGGLE_ENGINE1_FAILURE")
            p3d_simconnect.MapClientEventToSimEvent(SimConnectEnums.AIRCRAFT_EVENTS.KEY_TOGGLE_ENGINE2_FAILURE, "TOGGLE_ENGINE2_FAILURE")
            p3d_simconnect.MapClientEventToSimEvent(SimConnectEnums.AIRCRAFT_EVENTS.KEY_TOGGLE_ENGINE3_FAILURE, "TOGGLE_ENGINE3_FAILURE")
            p3d_simconnect.MapClientEventToSimEvent(SimConnectEnums.AIRCRAFT_EVENTS.KEY_TOGGLE_ENGINE4_FAILURE, "TOGGLE_ENGINE4_FAILURE")

            'This is a toggle. Each time the event is called, the system toggles its status: It triggers the static port blockage: ready to accept simultaneous failures
            p3d_simconnect.MapClientEventToSimEvent(SimConnectEnums.AIRCRAFT_EVENTS.KEY_TOGGLE_STATIC_PORT_BLOCKAGE, "TOGGLE_STATIC_PORT_BLOCKAGE")
            p3d_simconnect.MapClientEventToSimEvent(SimConnectEnums.AIRCRAFT_EVENTS.KEY_TOGGLE_PITOT_BLOCKAGE, "TOGGLE_PITOT_BLOCKAGE")

            ' This is a toggle. Each time the event is called, the system toggles its status: electrical systems failures. All electrical systems fail on the aircraft (not battery Systems)
            p3d_simconnect.MapClientEventToSimEvent(SimConnectEnums.AIRCRAFT_EVENTS.KEY_TOGGLE_ELECTRICAL_FAILURE, "TOGGLE_ELECTRICAL_FAILURE")
            'This is a toggle.each time the event is called, the system toggles its status: failure of vacuum system (rarely found on modern aircraft)
            p3d_simconnect.MapClientEventToSimEvent(SimConnectEnums.AIRCRAFT_EVENTS.KEY_TOGGLE_VACUUM_FAILURE, "TOGGLE_VACUUM_FAILURE")
            'This is a toggle.each time the event is called, the system toggles its status: failure of all Hydraulic systems found on an aircraft 
            p3d_simconnect.MapClientEventToSimEvent(SimConnectEnums.AIRCRAFT_EVENTS.KEY_TOGGLE_HYDRAULIC_FAILURE, "TOGGLE_HYDRAULIC_FAILURE")
            'This is a toggle.each time the event is called, the system toggles its status: failure of both main and parking brakes on the aircraft.
            p3d_simconnect.MapClientEventToSimEvent(SimConnectEnums.AIRCRAFT_EVENTS.KEY_TOGGLE_TOTAL_BRAKE_FAILURE, "TOGGLE_TOTAL_BRAKE_FAILURE")

            p3d_simconnect.MapClientEventToSimEvent(SimConnectEnums.AIRCRAFT_EVENTS.KEY_TOGGLE_AIRCRAFT_EXIT, "TOGGLE_AIRCRAFT_EXIT")

            p3d_simconnect.MapClientEventToSimEvent(SimConnectEnums.AIRCRAFT_EVENTS.KEY_TOGGLE_JETWAY, "TOGGLE_JETWAY")

        End If
    End Sub

    ''' <summary>
    ''' Converts an integer code into one failure or toggle client event on the user aircraft. The
    ''' result is not confirmed; a SimConnect error comes back later through OnRecvException.
    ''' </summary>
    Public Sub SendEvents(ByVal eventID As Integer)
        If p3d_simconnect Is Nothing Then
            Exit Sub
        Else
            Try
                ' Code table: 0 to 3 are engines 1 to 4, 4 is static port, 5 is pitot, 6 is
                ' electrical, 7 is vacuum, 8 is hydraulic, 9 is brakes, 10 is aircraft exit and 11
                ' is jetway.
                Select Case eventID
                    Case 0
                        p3d_simconnect.TransmitClientEvent(SimConnect.SIMCONNECT_OBJECT_ID_USER, SimConnectEnums.AIRCRAFT_EVENTS.KEY_TOGGLE_ENGINE1_FAILURE, 0, SimConnectEnums.GROUP_ID.GROUP0, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Case 1
                        p3d_simconnect.TransmitClientEvent(SimConnect.SIMCONNECT_OBJECT_ID_USER, SimConnectEnums.AIRCRAFT_EVENTS.KEY_TOGGLE_ENGINE2_FAILURE, 0, SimConnectEnums.GROUP_ID.GROUP0, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Case 2
                        p3d_simconnect.TransmitClientEvent(SimConnect.SIMCONNECT_OBJECT_ID_USER, SimConnectEnums.AIRCRAFT_EVENTS.KEY_TOGGLE_ENGINE3_FAILURE, 0, SimConnectEnums.GROUP_ID.GROUP0, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Case 3
                        p3d_simconnect.TransmitClientEvent(SimConnect.SIMCONNECT_OBJECT_ID_USER, SimConnectEnums.AIRCRAFT_EVENTS.KEY_TOGGLE_ENGINE4_FAILURE, 0, SimConnectEnums.GROUP_ID.GROUP0, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Case 6
                        p3d_simconnect.TransmitClientEvent(SimConnect.SIMCONNECT_OBJECT_ID_USER, SimConnectEnums.AIRCRAFT_EVENTS.KEY_TOGGLE_ELECTRICAL_FAILURE, 0, SimConnectEnums.GROUP_ID.GROUP0, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Case 8
                        p3d_simconnect.TransmitClientEvent(SimConnect.SIMCONNECT_OBJECT_ID_USER, SimConnectEnums.AIRCRAFT_EVENTS.KEY_TOGGLE_HYDRAULIC_FAILURE, 0, SimConnectEnums.GROUP_ID.GROUP0, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Case 9
                        p3d_simconnect.TransmitClientEvent(SimConnect.SIMCONNECT_OBJECT_ID_USER, SimConnectEnums.AIRCRAFT_EVENTS.KEY_TOGGLE_TOTAL_BRAKE_FAILURE, 0, SimConnectEnums.GROUP_ID.GROUP0, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Case 4
                        p3d_simconnect.TransmitClientEvent(SimConnect.SIMCONNECT_OBJECT_ID_USER, SimConnectEnums.AIRCRAFT_EVENTS.KEY_TOGGLE_STATIC_PORT_BLOCKAGE, 0, SimConnectEnums.GROUP_ID.GROUP0, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Case 5
                        p3d_simconnect.TransmitClientEvent(SimConnect.SIMCONNECT_OBJECT_ID_USER, SimConnectEnums.AIRCRAFT_EVENTS.KEY_TOGGLE_PITOT_BLOCKAGE, 0, SimConnectEnums.GROUP_ID.GROUP0, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Case 7
                        p3d_simconnect.TransmitClientEvent(SimConnect.SIMCONNECT_OBJECT_ID_USER, SimConnectEnums.AIRCRAFT_EVENTS.KEY_TOGGLE_VACUUM_FAILURE, 0, SimConnectEnums.GROUP_ID.GROUP0, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Case 10
                        p3d_simconnect.TransmitClientEvent(SimConnect.SIMCONNECT_OBJECT_ID_USER, SimConnectEnums.AIRCRAFT_EVENTS.KEY_TOGGLE_AIRCRAFT_EXIT, 0, SimConnectEnums.GROUP_ID.GROUP0, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
                    Case 11

                        p3d_simconnect.TransmitClientEvent(SimConnect.SIMCONNECT_OBJECT_ID_USER, SimConnectEnums.AIRCRAFT_EVENTS.KEY_TOGGLE_JETWAY, 0, SimConnectEnums.GROUP_ID.GROUP0, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)

                        ' Flipped locally after each jetway toggle is sent. Two calls with code 11
                        ' return it to its starting value.
                        If mJetwayOpen = True Then
                            mJetwayOpen = False
                        Else
                            mJetwayOpen = True
                        End If

                    ' Codes outside 0 to 11 send nothing and raise no message.
                    Case Else

                End Select

            Catch ex As Exception
                ' Failures during transmit are reported as text and not rethrown to the caller.
                RaiseEvent sendSimconnectMessage("Sim Error: " + ex.Message)

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Runs inside ReceiveMessage once the simulator accepts the connection. It completes setup
    ''' that needs a live session, then reports connected.
    ''' </summary>
    Private Sub p3d_simconnect_OnRecvOpen(ByVal sender As LockheedMartin.Prepar3D.SimConnect.SimConnect, ByVal data As LockheedMartin.Prepar3D.SimConnect.SIMCONNECT_RECV_OPEN)
        ' enumerate open event
        RaiseEvent sendSimconnectMessage("Sim Msg: Connected to P3D")
        ' With manual receive the timer never starts, so the caller must keep calling MaualReceive
        ' or Recieve.
        If Not mManualReceive Then
            mTimer.Start()
        End If
        If mCustomModeReq Then
            ' Custom weather mode is requested only when connect asked for it.
            SetModeCustom()
        End If
        If mMapAircraftEvents Then
            MapAircraftClientEvents()
        End If
        ' Client events and menu hooks are mapped on every open, whatever the flags.
        MapClientEvents()
        Register_Menu_Events()
        ' Set after all mappings are made, so listeners to simConnected see a fully prepared
        ' session.
        mConnected = True
        RaiseEvent simConnected(mConnected) 'Flag we are connected

    End Sub

    ''' <summary>
    ''' Quit only closes. The object is not disposed, so the next connect call goes to its teardown
    ''' branch first.
    ''' </summary>
    Private Sub p3d_simconnect_OnRecvQuit(ByVal sender As LockheedMartin.Prepar3D.SimConnect.SimConnect, ByVal data As LockheedMartin.Prepar3D.SimConnect.SIMCONNECT_RECV)
        closeConnection()
    End Sub
    ''' <summary>
    ''' Turns the numeric dwException into its SimConnect constant name and reports it as one
    ''' message line.
    ''' </summary>
    Private Sub p3d_simconnect_OnRecvException(ByVal sender As LockheedMartin.Prepar3D.SimConnect.SimConnect, ByVal data As LockheedMartin.Prepar3D.SimConnect.SIMCONNECT_RECV_EXCEPTION)
        Dim exceptionstring As String = "Sim Msg: Exception received: "

        Select Case data.dwException


            Case SIMCONNECT_EXCEPTION.NONE
                exceptionstring += "SIMCONNECT_EXCEPTION_NONE"
            Case SIMCONNECT_EXCEPTION.ERROR
                exceptionstring += "SIMCONNECT_EXCEPTION_ERROR"
            Case SIMCONNECT_EXCEPTION.SIZE_MISMATCH
                exceptionstring += "SIMCONNECT_EXCEPTION_SIZE_MISMATCH"
            Case SIMCONNECT_EXCEPTION.UNRECOGNIZED_ID
                exceptionstring += "SIMCONNECT_EXCEPTION_UNRECOGNIZED_ID"
            Case SIMCONNECT_EXCEPTION.UNOPENED
                exceptionstring += "SIMCONNECT_EXCEPTION_UNOPENED"
            Case SIMCONNECT_EXCEPTION.VERSION_MISMATCH
                exceptionstring += "SIMCONNECT_EXCEPTION_VERSION_MISMATCH"
            Case SIMCONNECT_EXCEPTION.TOO_MANY_GROUPS
                exceptionstring += "SIMCONNECT_EXCEPTION_TOO_MANY_GROUPS"
            Case SIMCONNECT_EXCEPTION.NAME_UNRECOGNIZED
                exceptionstring += "SIMCONNECT_EXCEPTION_NAME_UNRECOGNIZED"
            Case SIMCONNECT_EXCEPTION.TOO_MANY_EVENT_NAMES
                exceptionstring += "SIMCONNECT_EXCEPTION_TOO_MANY_EVENT_NAMES"
            Case SIMCONNECT_EXCEPTION.EVENT_ID_DUPLICATE
                exceptionstring += "SIMCONNECT_EXCEPTION_EVENT_ID_DUPLICATE"
            Case SIMCONNECT_EXCEPTION.TOO_MANY_MAPS
                exceptionstring += "SIMCONNECT_EXCEPTION_TOO_MANY_MAPS"
            Case SIMCONNECT_EXCEPTION.TOO_MANY_OBJECTS
                exceptionstring += "SIMCONNECT_EXCEPTION_TOO_MANY_OBJECTS"

            Case SIMCONNECT_EXCEPTION.TOO_MANY_REQUESTS
                exceptionstring += "SIMCONNECT_EXCEPTION_TOO_MANY_REQUESTS"
            Case SIMCONNECT_EXCEPTION.WEATHER_INVALID_PORT
                exceptionstring += "SIMCONNECT_EXCEPTION_WEATHER_INVALID_PORT"
            Case SIMCONNECT_EXCEPTION.WEATHER_INVALID_METAR
                exceptionstring += "SIMCONNECT_EXCEPTION_WEATHER_INVALID_METAR"
            Case SIMCONNECT_EXCEPTION.WEATHER_UNABLE_TO_GET_OBSERVATION
                exceptionstring += "SIMCONNECT_EXCEPTION_WEATHER_UNABLE_TO_GET_OBSERVATION"
            Case SIMCONNECT_EXCEPTION.WEATHER_UNABLE_TO_CREATE_STATION
                exceptionstring += "SIMCONNECT_EXCEPTION_WEATHER_UNABLE_TO_CREATE_STATION"
            Case SIMCONNECT_EXCEPTION.WEATHER_UNABLE_TO_REMOVE_STATION
                exceptionstring += "SIMCONNECT_EXCEPTION_WEATHER_UNABLE_TO_REMOVE_STATION"
            Case SIMCONNECT_EXCEPTION.INVALID_DATA_TYPE
                exceptionstring += "SIMCONNECT_EXCEPTION_INVALID_DATA_TYPE"
            Case SIMCONNECT_EXCEPTION.INVALID_DATA_SIZE
                exceptionstring += "SIMCONNECT_EXCEPTION_INVALID_DATA_SIZE"
            Case SIMCONNECT_EXCEPTION.DATA_ERROR
                exceptionstring += "SIMCONNECT_EXCEPTION_DATA_ERROR"
            Case SIMCONNECT_EXCEPTION.INVALID_ARRAY
                exceptionstring += "SIMCONNECT_EXCEPTION_INVALID_ARRAY"
            Case SIMCONNECT_EXCEPTION.CREATE_OBJECT_FAILED
                exceptionstring += "SIMCONNECT_EXCEPTION_CREATE_OBJECT_FAILED"
            Case SIMCONNECT_EXCEPTION.LOAD_FLIGHTPLAN_FAILED
                exceptionstring += "SIMCONNECT_EXCEPTION_LOAD_FLIGHTPLAN_FAILED"
            Case SIMCONNECT_EXCEPTION.OPERATION_INVALID_FOR_OJBECT_TYPE
                exceptionstring += "SIMCONNECT_EXCEPTION_OPERATION_INVALID_FOR_OJBECT_TYPE"
            Case SIMCONNECT_EXCEPTION.ILLEGAL_OPERATION
                exceptionstring += "SIMCONNECT_EXCEPTION_ILLEGAL_OPERATION"
            Case SIMCONNECT_EXCEPTION.ALREADY_SUBSCRIBED
                exceptionstring += "SIMCONNECT_EXCEPTION_ALREADY_SUBSCRIBED"
            Case SIMCONNECT_EXCEPTION.INVALID_ENUM
                exceptionstring += "SIMCONNECT_EXCEPTION_INVALID_ENUM"
            Case SIMCONNECT_EXCEPTION.DEFINITION_ERROR
                exceptionstring += "SIMCONNECT_EXCEPTION_DEFINITION_ERROR"
            Case SIMCONNECT_EXCEPTION.DUPLICATE_ID
                exceptionstring += "SIMCONNECT_EXCEPTION_DUPLICATE_ID"
            Case SIMCONNECT_EXCEPTION.DATUM_ID
                exceptionstring += "SIMCONNECT_EXCEPTION_DATUM_ID"
            Case SIMCONNECT_EXCEPTION.OUT_OF_BOUNDS
                exceptionstring += "SIMCONNECT_EXCEPTION_OUT_OF_BOUNDS"
            Case SIMCONNECT_EXCEPTION.ALREADY_CREATED
                exceptionstring += "SIMCONNECT_EXCEPTION_ALREADY_CREATED"
            Case SIMCONNECT_EXCEPTION.OBJECT_OUTSIDE_REALITY_BUBBLE
                exceptionstring += "SIMCONNECT_EXCEPTION_OBJECT_OUTSIDE_REALITY_BUBBLE"
            Case SIMCONNECT_EXCEPTION.OBJECT_CONTAINER
                exceptionstring += "SIMCONNECT_EXCEPTION_OBJECT_CONTAINER"
            Case SIMCONNECT_EXCEPTION.OBJECT_AI
                exceptionstring += "SIMCONNECT_EXCEPTION_OBJECT_AI"
            Case SIMCONNECT_EXCEPTION.OBJECT_ATC
                exceptionstring += "SIMCONNECT_EXCEPTION_OBJECT_ATC"
            Case SIMCONNECT_EXCEPTION.OBJECT_SCHEDULE
                exceptionstring += "SIMCONNECT_EXCEPTION_OBJECT_SCHEDULE"
            ' Any code not listed, including ones added by later library builds, is reported as
            ' UNKOWN ERROR.
            Case Else
                exceptionstring += "UNKOWN ERROR"

        End Select

        'Handles Exception and the Send calls - Update your error handling code here
        RaiseEvent sendSimconnectMessage(exceptionstring)

    End Sub
    ''' <summary>
    ''' Only IDs answered for REQUEST_SENDTHERMAL are recorded; SendThermaltoP3D removes that object
    ''' before creating the next thermal.
    ''' </summary>
    Private Sub p3d_simconnect_OnRecvObjectID(ByVal sender As LockheedMartin.Prepar3D.SimConnect.SimConnect, ByVal data As LockheedMartin.Prepar3D.SimConnect.SIMCONNECT_RECV_ASSIGNED_OBJECT_ID)

        Select Case data.dwRequestID
            Case SimConnectEnums.DATA_REQUESTS.REQUEST_SENDTHERMAL
                ' The object ID is stored as Integer. It is the only source of LastThermalID other
                ' than the reset to -1.
                LastThermalID = CInt(data.dwObjectID)
            Case Else
                Exit Select
        End Select


    End Sub
    ''' <summary>
    ''' Dispatches per-object data replies by request ID. Each branch casts dwData(0) to the
    ''' structure registered for that request.
    ''' </summary>
    Private Sub p3d_simconnect_OnRecvSimobjectData(ByVal sender As LockheedMartin.Prepar3D.SimConnect.SimConnect, ByVal data As LockheedMartin.Prepar3D.SimConnect.SIMCONNECT_RECV_SIMOBJECT_DATA)
        Select Case data.dwRequestID
            Case SimConnectEnums.DATA_REQUESTS.REQUEST_GENERAL
                'Do any general stuff
                Dim s1 As SimConnectStructs.Struct1



                ' If dwData(0) does not match Struct1, CType throws inside ReceiveMessage, and
                ' Recieve reports that as a Sim Error message.
                s1 = CType(data.dwData(0), SimConnectStructs.Struct1)
                RaiseEvent sendGeneralData(s1)
                ' Gives a second path to the connected state: the first general frame with a
                ' non-Nothing title sets the flag if OnRecvOpen has not.
                If mConnected = False Then
                    If s1.title Is Nothing = False Then
                        'ok we are connected
                        mConnected = True
                        RaiseEvent simConnected(mConnected) 'Flag we are connected
                    End If
                End If

            Case SimConnectEnums.DATA_REQUESTS.REQUEST_INSTRUMENTS
                'Do any instrument data stuff
                Dim s3 As SimConnectStructs.Struct3
                s3 = CType(data.dwData(0), SimConnectStructs.Struct3)
                RaiseEvent sendInstrumentData(s3)
                ' indicatedAltitude is narrowed to Single for the mAlt cache.
                mAlt = CSng(s3.indicatedAltitude)

            Case SimConnectEnums.DATA_REQUESTS.REQUEST_ENVIRONMENT
                'Do the initialise and location detection stuff
                Dim s5 As SimConnectStructs.Struct5
                s5 = CType(data.dwData(0), SimConnectStructs.Struct5)
                RaiseEvent sendEnvironmentData(s5)
                ' Latitude and longitude are narrowed to Single, so some precision is lost
                ' compared with the raw frame.
                mLat = CSng(s5.latitude)
                mLong = CSng(s5.longitude)

            Case SimConnectEnums.DATA_REQUESTS.REQUEST_COMMS
                'Take comm data from Sim and send an event from this instance up the stream.
                Dim s9 As SimConnectStructs.Struct9
                s9 = CType(data.dwData(0), SimConnectStructs.Struct9)
                RaiseEvent sendCommsData(s9)


            Case SimConnectEnums.DATA_REQUESTS.REQUEST_CONTROLS
                ' Stored without raising an event. Its only readers are the deflection gates in
                ' SendRotationX, SendRotationY and SendRotationZ.
                SimpleControls = CType(data.dwData(0), SimConnectStructs.Struct18)


            Case Else
                ' Any request ID not listed here produces a message showing the number.
                RaiseEvent sendSimconnectMessage("Sim Msg: Unknown request ID: " + data.dwRequestID.ToString)

        End Select 'New data received
    End Sub

    ''' <summary>
    ''' Handles by-type replies, which may arrive once per matching object. Each arrival is raised
    ''' separately.
    ''' </summary>
    Private Sub p3d_simconnect_OnRecvSimobjectDataBytype(ByVal sender As LockheedMartin.Prepar3D.SimConnect.SimConnect, ByVal data As LockheedMartin.Prepar3D.SimConnect.SIMCONNECT_RECV_SIMOBJECT_DATA_BYTYPE)
        Select Case data.dwRequestID
            Case SimConnectEnums.DATA_REQUESTS.REQUEST_AIRCRAFT
                ' this sends a value for each and every aircraft in the current simulation
                Dim otherAC As SimConnectStructs.Struct11
                otherAC = CType(data.dwData(0), SimConnectStructs.Struct11) ' simconnect conver;ted value
                ' One sendLocalAC event per aircraft reply. Listeners must gather them into a set
                ' themselves if they need one.
                RaiseEvent sendLocalAC(otherAC) ' raise to do something with it. dll is being used in several projects. The var is not always known in those projects.
            Case SimConnectEnums.DATA_REQUESTS.REQUEST_AMBIENT ' added December 2011
                Dim ambient As SimConnectStructs.Struct12
                ambient = CType(data.dwData(0), SimConnectStructs.Struct12)
                RaiseEvent sendAmbient(ambient)

            ' By-type replies with other request IDs are dropped without a message.
            Case Else

        End Select

    End Sub

    ''' <summary>
    ''' Only REQUEST_CLOUD_STATE replies are passed on. Other request IDs are ignored.
    ''' </summary>
    Private Sub p3d_simconnect_OnRecvWxCloudState(ByVal sender As LockheedMartin.Prepar3D.SimConnect.SimConnect, ByVal data As LockheedMartin.Prepar3D.SimConnect.SIMCONNECT_RECV_CLOUD_STATE)
        Select Case data.dwRequestID
            Case SimConnectEnums.DATA_REQUESTS.REQUEST_CLOUD_STATE
                Dim values() As Object
                values = data.rgbData
                RaiseEvent sendCloudState(values)


        End Select
    End Sub

    ''' <summary>
    ''' Only REQUEST_WEATHER observations are turned into a StructWeather holding just the METAR
    ''' text.
    ''' </summary>
    Private Sub p3d_simconnect_OnRecvWxObs(ByVal sender As LockheedMartin.Prepar3D.SimConnect.SimConnect, ByVal data As LockheedMartin.Prepar3D.SimConnect.SIMCONNECT_RECV_WEATHER_OBSERVATION)
        Dim weather As SimConnectStructs.StructWeather
        Select Case data.dwRequestID
            Case SimConnectEnums.DATA_REQUESTS.REQUEST_WEATHER
                weather = New SimConnectStructs.StructWeather
                weather.METAR_Str = data.szMetar
                RaiseEvent sendWeatherData(weather)

        End Select
    End Sub

    ''' <summary>
    ''' Hooks the hotkey and a simulator menu item to this client. MapInputEventToClientEvent sends
    ''' EVENT_MENUHOTKEY for both the down and up slots, with values 1 and 2, and the receiving
    ''' branch does not check dwData.
    ''' </summary>
    Private Sub Register_Menu_Events()

        'Sets a Menu Event Handler and also hooks the actual menu option and maps the hotkey to a MenuRequest Event.
        Set_HotKey()

        'Menu Events
        'Maps the Menu request Event.
        p3d_simconnect.MapClientEventToSimEvent(SimConnectEnums.EVENT_ID.EVENT_MENUHOTKEY, "My.MenuRequest")
        'Adds The menu hot key to the notification group. 
        p3d_simconnect.AddClientEventToNotificationGroup(SimConnectEnums.GROUP_ID.GROUP0, SimConnectEnums.EVENT_ID.EVENT_MENUHOTKEY, True)
        ' The notification group priority must be set for the group to receive events.
        p3d_simconnect.SetNotificationGroupPriority(SimConnectEnums.GROUP_ID.GROUP0, SimConnect.SIMCONNECT_GROUP_PRIORITY_STANDARD)
        'Maps the hotkey to the Event MenuHotKey.
        p3d_simconnect.MapInputEventToClientEvent(SimConnectEnums.INPUT_ID.INPUT0, simHotKey, SimConnectEnums.EVENT_ID.EVENT_MENUHOTKEY, 1, SimConnectEnums.EVENT_ID.EVENT_MENUHOTKEY, 2, True)
        'Turns the hot key group on
        p3d_simconnect.SetInputGroupState(SimConnectEnums.INPUT_ID.INPUT0, 1)
        'Add menu item.
        p3d_simconnect.MenuAddItem("AS16 Weather Request", SimConnectEnums.EVENT_ID.EVENT_MENUREQUEST, 1)
        'Sets the highest priority so other aircraft can't use it.
        p3d_simconnect.SetInputGroupPriority(SimConnectEnums.INPUT_ID.INPUT0, SimConnect.SIMCONNECT_GROUP_PRIORITY_HIGHEST)

    End Sub
    ''' <summary>
    ''' Default hotkey, replaced only when Set_HotKey finds a usable SimMenuHotKey line. Set_HotKey
    ''' runs before the mapping in Register_Menu_Events reads this field.
    ''' </summary>
    Private simHotKey As String = "ctrl+F11"
    ''' <summary>
    ''' Reads the hotkey from an options file under the user's ApplicationData folder. If the file
    ''' is missing or no line qualifies, the current simHotKey is kept.
    ''' </summary>
    Private Sub Set_HotKey()
        Dim cfgPath As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "DraroFen\AS16_P3D\Options\Prepar3DOptions.cfg")
        ' FreeFile picks an unused legacy file number for the FileOpen, LineInput and EOF calls
        ' below.
        Dim iFileNo As Integer = FreeFile()
        If File.Exists(cfgPath) Then
            Try
                FileOpen(iFileNo, cfgPath, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
                While Not EOF(iFileNo)
                    Dim line As String = LineInput(iFileNo)
                    ' Lines of length 0 or 1 are skipped. A line qualifies when it contains
                    ' SimMenuHotKey= anywhere in it.
                    If Not IsNothing(line) AndAlso line.Length > 1 AndAlso line.Contains("SimMenuHotKey=") Then
                        Dim items As String() = line.Split("="c)
                        ' The line must split into exactly two parts. "SimMenuHotKey=ctrl+F10"
                        ' yields "ctrl+F10", while a line with a second "=" is skipped and the
                        ' search goes on.
                        If items.Length = 2 Then
                            simHotKey = items(1)
                            Exit While
                        End If
                    End If
                End While
                ' Any exception in the loop is swallowed and leaves simHotKey at its previous
                ' value.
                FileClose(iFileNo)
            Catch ex As Exception

            End Try
        End If


    End Sub
    ''' <summary>
    ''' Dispatches plain client and system events by uEventID into this class's events and into the
    ''' mPaused flag.
    ''' </summary>
    Private Sub p3d_simconnect_OnReceiveEvent(ByVal sender As LockheedMartin.Prepar3D.SimConnect.SimConnect, ByVal data As LockheedMartin.Prepar3D.SimConnect.SIMCONNECT_RECV_EVENT)
        Select Case data.uEventID
            Case SimConnectEnums.EVENT_ID.EVENT_CRASHRESET
                'We have crashed raise event to take steps to reset the variables.
                RaiseEvent simCrashed()

            Case SimConnectEnums.EVENT_ID.EVENT_LOCATIONCHANGED
                RaiseEvent LocationChanged()

            Case SimConnectEnums.EVENT_ID.EVENT_PAUSED
                mPaused = True
                RaiseEvent SimIsPaused(True)

            Case SimConnectEnums.EVENT_ID.EVENT_UNPAUSED
                mPaused = False
                RaiseEvent SimIsPaused(False)

            ' dwData is 1 when the simulator reports running, so any other value, including 0,
            ' raises SimIsRunning(False).
            Case SimConnectEnums.EVENT_ID.EVENT_SIM
                'Raise an event that the sim is running etc
                If data.dwData = 1 Then
                    RaiseEvent SimIsRunning(True)
                Else
                    RaiseEvent SimIsRunning(False)
                End If

            ' Both the menu item and EVENT_MENUHOTKEY raise MenuRequest, so a handler cannot tell
            ' which one started it.
            Case SimConnectEnums.EVENT_ID.EVENT_MENUREQUEST
                RaiseEvent MenuRequest()
            ' dwData is the menu result that SimConnect returns for the menu shown by
            ' SendTextMenu.
            Case SimConnectEnums.EVENT_ID.EVENT_MENUPRESS
                'Menu button has been pressed
                RaiseEvent MenuPress(CInt(data.dwData))

            ' Fires for both hotkey press and release, because both are mapped to this ID with
            ' different data values.
            Case SimConnectEnums.EVENT_ID.EVENT_MENUHOTKEY
                RaiseEvent MenuRequest()

            ' Sound and engine events are matched but take no action, so they do not reach Case
            ' Else.
            Case SimConnectEnums.EVENT_ID.EVENT_SOUND
                'identifying phrase for detecting any incoming sim sound event

            Case SimConnectEnums.EVENT_ID.EVENT_ENGINE
                ' identifying phrase for engine sound event is obsolete 
            Case Else

        End Select
    End Sub
    ''' <summary>
    ''' Handles events that carry a file name.
    ''' </summary>
    Private Sub p3d_simconnect_OnReceiveEventFilename(ByVal sender As LockheedMartin.Prepar3D.SimConnect.SimConnect, ByVal data As LockheedMartin.Prepar3D.SimConnect.SIMCONNECT_RECV_EVENT_FILENAME)
        Select Case data.uEventID
            Case SimConnectEnums.EVENT_ID.EVENT_FLIGHTLOADED
                ' A loaded flight raises LocationChanged, the same event as PositionChanged, not a
                ' separate event.
                RaiseEvent LocationChanged()

            Case SimConnectEnums.EVENT_ID.EVENT_FLIGHTPLANLOADED

                ' szFileName is passed on unchanged as the activated flight plan path.
                RaiseEvent FlightPlanLoaded(data.szFileName)

            Case Else

        End Select
    End Sub

    ''' <summary>
    ''' Shows a menu with a timeout of 0. The user's choice returns as EVENT_MENUPRESS and is raised
    ''' as MenuPress.
    ''' </summary>
    Public Sub SendTextMenu(ByVal menutext As String)
        If p3d_simconnect Is Nothing Then
            Exit Sub
        Else

            p3d_simconnect.Text(SIMCONNECT_TEXT_TYPE.MENU, 0, SimConnectEnums.EVENT_ID.EVENT_MENUPRESS, menutext)

        End If
    End Sub
    Public Sub SendScrollMessage(ByVal messagestr As String)

        If p3d_simconnect Is Nothing Then
            Exit Sub
        Else

            ' Scrolling white text shown for 60 seconds, tagged with EVENT_TEXT.
            p3d_simconnect.Text(SIMCONNECT_TEXT_TYPE.SCROLL_WHITE, 60, SimConnectEnums.EVENT_ID.EVENT_TEXT, messagestr)

        End If
    End Sub

    Public Sub SendPrintMessage(ByVal messagestr As String)

        If p3d_simconnect Is Nothing Then
            Exit Sub
        Else

            ' Same as SendScrollMessage, but the message prints in place instead of scrolling.
            p3d_simconnect.Text(SIMCONNECT_TEXT_TYPE.PRINT_WHITE, 60, SimConnectEnums.EVENT_ID.EVENT_TEXT, messagestr)

        End If

    End Sub

    ''' <summary>
    ''' The caller's receive entry point when connect was called with manualReceive True. It does
    ''' the same as Recieve.
    ''' </summary>
    Public Sub MaualReceive()
        If p3d_simconnect Is Nothing Then
            Exit Sub
        Else
            Recieve()
        End If
    End Sub

    ''' <summary>
    ''' Dispatches every queued SimConnect message to the handlers attached in initDataRequest. Any
    ''' exception from ReceiveMessage or from a handler becomes a Sim Error message.
    ''' </summary>
    Public Sub Recieve()
        If p3d_simconnect Is Nothing Then
            Exit Sub
        Else
            Try
                p3d_simconnect.ReceiveMessage()
            Catch ex As Exception
                RaiseEvent sendSimconnectMessage("Sim Error: " + ex.Message)

            End Try

        End If
    End Sub
    ''' <summary>
    ''' Decodes the lightsStates bit field into ten light flags. Bit 0 is nav, rising to bit 9 for
    ''' cabin.
    ''' </summary>
    Private Sub SetLights(ByRef value As SimConnectStructs.Struct2)

        'New light information passed.
        Dim lightarry(9) As Integer
        Dim x As Integer
        resetStruct(value)
        Dim di As Long = value.lightsStates

        For x = 0 To lightarry.Length - 1

            ' Masks bit x and divides by 2^x. For lightsStates 5 (binary 101), x=0 gives 1, x=1
            ' gives 0 and x=2 gives 4/4=1, so nav and landing come out on.
            lightarry(x) = CInt((di And (CLng(Math.Pow(2, x)))) / (Math.Pow(2, x)))


        Next

        ' Each 0 or 1 from the array is converted to the field's type. Bits above 9 are ignored.
        value.navOn = lightarry(0)
        value.beaconOn = lightarry(1)
        value.landingOn = lightarry(2)
        value.taxiOn = lightarry(3)
        value.strobeOn = lightarry(4)
        value.panelOn = lightarry(5)
        value.recognitionOn = lightarry(6)
        value.wingOn = lightarry(7)
        value.logoOn = lightarry(8)
        value.cabinOn = lightarry(9)


    End Sub
    ''' <summary>
    ''' Clears all ten light flags, so a structure passed by reference carries no stale values
    ''' before decoding.
    ''' </summary>
    Private Sub resetStruct(ByRef value As SimConnectStructs.Struct2)

        value.beaconOn = False
        value.cabinOn = False
        value.landingOn = False
        value.logoOn = False
        value.navOn = False
        value.panelOn = False
        value.recognitionOn = False
        value.strobeOn = False
        value.taxiOn = False
        value.wingOn = False


    End Sub
    ''' <summary>
    ''' Writes the Struct10 attitude only when both ailerons are within 0.001 of centre, or when
    ''' wakeTurbulence is True. VB gives And priority over Or, so the test reads (left And right) Or
    ''' wake.
    ''' </summary>
    Public Sub SendRotationZ(ByVal s10 As SimConnectStructs.Struct10, ByVal wakeTurbulence As Boolean)
        ' this function prevents "drift"due to automation
        ' aileron deflection tests aileronCenterDeflection perfectly.
        ' however it can be used to detect that someone is displacing the ailerons
        ' as a simplification it is also able to detect wake turbulence excursions - so it permits them to pass 

        If Math.Abs(SimpleControls.aileronLeftDeflection) <= 0.001 And Math.Abs(SimpleControls.aileronRightDeflection) <= 0.001 Or wakeTurbulence = True Then

            ' A left deflection of 0.0005 with right at 0 passes. A deflection of 0.01 passes only
            ' with wakeTurbulence set.
            p3d_simconnect.SetDataOnSimObject(SimConnectEnums.DEFINITIONS.Struct10, SimConnect.SIMCONNECT_OBJECT_ID_USER, SIMCONNECT_DATA_SET_FLAG.DEFAULT, s10)
        End If
    End Sub
    ''' <summary>
    ''' Same gating as SendRotationZ, but on elevatorDeflection for Struct15.
    ''' </summary>
    Public Sub SendRotationX(ByVal s10 As SimConnectStructs.Struct15, ByVal wakeTurbulence As Boolean)
        ' Comparing with Double.Epsilon, the smallest positive Double, passes only an exact zero
        ' deflection, unlike the 0.001 band used for ailerons.
        If Math.Abs(SimpleControls.elevatorDeflection - 0.0) <= Double.Epsilon Or wakeTurbulence = True Then

            p3d_simconnect.SetDataOnSimObject(SimConnectEnums.DEFINITIONS.Struct15, SimConnect.SIMCONNECT_OBJECT_ID_USER, SIMCONNECT_DATA_SET_FLAG.DEFAULT, s10)
        End If
    End Sub
    Public Sub SendRotationY(ByVal s10 As SimConnectStructs.Struct16, ByVal wakeTurbulence As Boolean)
        ' Rudder version of the gate. Only an exactly zero rudderDeflection, or wakeTurbulence,
        ' lets Struct16 through.
        If Math.Abs(SimpleControls.rudderDeflection - 0.0) <= Double.Epsilon Or wakeTurbulence = True Then

            p3d_simconnect.SetDataOnSimObject(SimConnectEnums.DEFINITIONS.Struct16, SimConnect.SIMCONNECT_OBJECT_ID_USER, SIMCONNECT_DATA_SET_FLAG.DEFAULT, s10)
        End If
    End Sub
    ''' <summary>
    ''' Moves the eyepoint by the deltas and rotations in the structure, relative to its current
    ''' offset, through CameraSetRelative6DOF.
    ''' </summary>
    Public Sub SendCameraMove(ByVal s10 As SimConnectStructs.Struct17)


        'This function moves the 3d perspective (eyepoint)
        p3d_simconnect.CameraSetRelative6DOF(s10.DeltaX, s10.DeltaY, s10.DeltaZ, s10.RotationX, s10.RotationY, s10.RotationZ)


    End Sub
    ''' <summary>
    ''' Transmits the REFRESH_SCENERY client event, which MapClientEvents maps during OnRecvOpen.
    ''' </summary>
    Public Sub SendTime(ByVal seconds As Integer)

        Try
            ' do not use the pause puton or pauseoff if you have simulated an imaginary visual simulation position and have highly autonomous vehicles
            p3d_simconnect.TransmitClientEvent(SimConnect.SIMCONNECT_OBJECT_ID_USER, SimConnectEnums.GENERAL_EVENTS.KEY_REFRESH_SCENERY, 0, SimConnectEnums.GROUP_ID.GROUP0, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)

        Catch ex As Exception
            RaiseEvent sendSimconnectMessage("Sim Error: " + ex.Message)

        End Try


    End Sub

    ''' <summary>
    ''' Writes three integers into the 4-byte read-only client data areas created in
    ''' initDataRequest, each through its own one-item definition, for other SimConnect clients to
    ''' read.
    ''' </summary>
    Public Sub SendExternalData(ByVal dir As Integer, ByVal speed As Integer, ByVal pws As Integer)
        p3d_simconnect.SetClientData(SimConnectEnums.CLIENT_DATA_IDS.DWCWINDDIR, SimConnectEnums.DEFINITIONS.Struct13, SIMCONNECT_CLIENT_DATA_SET_FLAG.DEFAULT, 0, dir)
        p3d_simconnect.SetClientData(SimConnectEnums.CLIENT_DATA_IDS.DWCWINDSPEED, SimConnectEnums.DEFINITIONS.Struct14, SIMCONNECT_CLIENT_DATA_SET_FLAG.DEFAULT, 0, speed)
        p3d_simconnect.SetClientData(SimConnectEnums.CLIENT_DATA_IDS.PREDICTIVEWINDSHEAR, SimConnectEnums.DEFINITIONS.Struct17, SIMCONNECT_CLIENT_DATA_SET_FLAG.DEFAULT, 0, pws)

    End Sub



    ''' <summary>
    ''' Keeps at most one thermal from this class alive: the previous one is removed before the next
    ''' is created.
    ''' </summary>
    Public Sub SendThermaltoP3D(ByVal fpm As Integer, ByVal basealt As Integer, ByVal upperalt As Integer, ByVal range As Single, ByVal decay As Single, ByVal lat As Single, ByVal lon As Single)

        'This function adds a thermal to the simulation.
        If LastThermalID <> -1 Then
            ' The removal uses the object ID captured by OnRecvObjectID. The ID is reset to -1 at
            ' once, so a second call before the new ID arrives removes nothing.
            p3d_simconnect.WeatherRemoveThermal(LastThermalID)
            LastThermalID = -1

        End If

        ' fpm becomes metres per second: 600 fpm is 600/60 = 10 ft/s, times 0.3048 = 3.048, passed
        ' in two places. The vertical extent is upperalt minus basealt, and range is also passed
        ' scaled to 80% and 10%.
        p3d_simconnect.WeatherCreateThermal(SimConnectEnums.DATA_REQUESTS.REQUEST_SENDTHERMAL, lat, lon, basealt, range, upperalt - basealt, fpm / 60 * 0.3048F, 0.1, fpm / 60 * 0.3048F, 0.3, range * 0.8F, 0.1, range * 0.1F, 0.1)

    End Sub

    ''' <summary>
    ''' Sets optional date and hour, then places the user aircraft level (pitch and bank 0) at the
    ''' given position, heading and speed, then sends pause on.
    ''' </summary>
    Public Sub SetLocation(ByVal lat As Double, ByVal lon As Double, ByVal alt As Double, ByVal hdg As Double, ByVal spd As Double, ByVal year As Integer, ByVal day As Integer, ByVal hour As Integer)
        Dim locationinfo As SimConnectStructs.LocationStruct

        locationinfo = New SimConnectStructs.LocationStruct
        locationinfo.latitude = lat
        locationinfo.longitude = lon
        locationinfo.altitude = alt
        locationinfo.heading = hdg
        locationinfo.speed = spd
        locationinfo.pitch = 0
        locationinfo.bank = 0

        Dim minute As Integer = 0
        ' year = 1 means keep the current date and time. Any other year sends year, day, hour and
        ' a minute of 0.
        If year <> 1 Then
            p3d_simconnect.TransmitClientEvent(SimConnect.SIMCONNECT_OBJECT_ID_USER, SimConnectEnums.EVENT_ID.EVENT_TIME_YEAR_SET, CType(year, UInteger), SimConnectEnums.GROUP_ID.GROUP2, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            p3d_simconnect.TransmitClientEvent(SimConnect.SIMCONNECT_OBJECT_ID_USER, SimConnectEnums.EVENT_ID.EVENT_TIME_DAY_SET, CType(day, UInteger), SimConnectEnums.GROUP_ID.GROUP2, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            p3d_simconnect.TransmitClientEvent(SimConnect.SIMCONNECT_OBJECT_ID_USER, SimConnectEnums.EVENT_ID.EVENT_TIME_HOUR_SET, CType(hour, UInteger), SimConnectEnums.GROUP_ID.GROUP2, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
            p3d_simconnect.TransmitClientEvent(SimConnect.SIMCONNECT_OBJECT_ID_USER, SimConnectEnums.EVENT_ID.EVENT_TIME_MINUTE_SET, CType(minute, UInteger), SimConnectEnums.GROUP_ID.GROUP2, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)
        End If

        ' The position is written only after the time events, in a single SetDataOnSimObject of
        ' LocationStruct.
        p3d_simconnect.SetDataOnSimObject(SimConnectEnums.DEFINITIONS.LocationStuct, SimConnect.SIMCONNECT_OBJECT_ID_USER, SIMCONNECT_DATA_SET_FLAG.DEFAULT, locationinfo)
        ' The pause event is sent with UInteger.MaxValue as its data and comes after the position
        ' write.
        p3d_simconnect.TransmitClientEvent(SimConnect.SIMCONNECT_OBJECT_ID_USER, SimConnectEnums.EVENT_ID.EVENT_PAUSE_ON, UInteger.MaxValue, SimConnectEnums.GROUP_ID.GROUP3, SIMCONNECT_EVENT_FLAG.GROUPID_IS_PRIORITY)

    End Sub

    ''' <summary>
    ''' Requests nearby aircraft through the helper. Replies arrive per aircraft as REQUEST_AIRCRAFT
    ''' in the by-type handler and are raised as sendLocalAC.
    ''' </summary>
    Public Sub Request_LocalAC()

        'This will register and request the other aircraft in the area.
        mSimconnectOtherAicraft.requestData(p3d_simconnect)


    End Sub

    ''' <summary>
    ''' Registers the ambient definition again on every call, then requests it. The reply comes back
    ''' as REQUEST_AMBIENT and is raised as sendAmbient.
    ''' </summary>
    Public Sub Request_Ambient()
        ' This will register and request the ambient data Pressure, Day/Night, temperature, visibility , density, and winds at the exact location in the simulation.
        mSimconnectWx.RegisterAmbient(p3d_simconnect)
        mSimconnectWx.RequestAmbient(p3d_simconnect)

    End Sub
    ''' <summary>
    ''' The station, clear and METAR calls below pass p3d_simconnect to the weather helper without
    ''' checking it for Nothing here.
    ''' </summary>
    Public Sub CreateStation(ByVal icaoid As String, ByVal name As String, ByVal lat As Single, ByVal lon As Single, ByVal alt As Single)
        mSimconnectWx.CreateStation(p3d_simconnect, icaoid, name, lat, lon, alt)
    End Sub
    Public Sub DeleteStation(ByVal icaoid As String)
        mSimconnectWx.DeleteStation(p3d_simconnect, icaoid)
    End Sub
    ''' <summary>
    ''' StationList and dynrate go straight to the helper's ClearWx.
    ''' </summary>
    Public Sub ClearWx(ByVal StationList() As String, ByVal dynrate As Integer)
        mSimconnectWx.ClearWx(p3d_simconnect, StationList, dynrate)
    End Sub
    ''' <summary>
    ''' Guarded form of GetMETAR by ICAO: it does nothing without a session. The observation returns
    ''' through OnRecvWxObs as sendWeatherData.
    ''' </summary>
    Public Sub RequestWx(ByVal ICAO As String)
        If mSimconnectWx Is Nothing = False And p3d_simconnect Is Nothing = False Then
            mSimconnectWx.GetMETAR(p3d_simconnect, ICAO)
        End If
    End Sub
    ''' <summary>
    ''' Position form of RequestWx. The reply uses the same REQUEST_WEATHER path.
    ''' </summary>
    Public Sub RequestWx(ByVal lat As Single, ByVal lon As Single)
        If mSimconnectWx Is Nothing = False And p3d_simconnect Is Nothing = False Then
            mSimconnectWx.GetMETAR(p3d_simconnect, lat, lon)
        End If
    End Sub
    ''' <summary>
    ''' Asks for cloud state inside the given latitude, longitude and altitude box. The reply
    ''' arrives in OnRecvWxCloudState as raw data.
    ''' </summary>
    Public Sub RequestCloudState(ByVal minLat As Single, ByVal minLon As Single, ByVal minAlt As Single, ByVal maxLat As Single, ByVal maxLon As Single, ByVal maxAlt As Single)
        If mSimconnectWx Is Nothing = False And p3d_simconnect Is Nothing = False Then
            mSimconnectWx.GetCloudState(p3d_simconnect, minLat, minLon, minAlt, maxLat, maxLon, maxAlt)
        End If
    End Sub


    ''' <summary>
    ''' Seconds defaults to 0 and is passed on unchanged with the METAR text.
    ''' </summary>
    Public Sub SendWeather(ByVal szMETAR As String, Optional ByVal Seconds As Integer = 0)
        mSimconnectWx.SendWeather(p3d_simconnect, szMETAR, Seconds)
    End Sub

    ''' <summary>
    ''' Same request as RequestWx, but without the Nothing checks.
    ''' </summary>
    Public Sub GetMETAR(ByVal ICAO As String)
        mSimconnectWx.GetMETAR(p3d_simconnect, ICAO)
    End Sub
    Public Sub GetMETAR(latitude As Single, longitude As Single)
        mSimconnectWx.GetMETAR(p3d_simconnect, latitude, longitude)
    End Sub

    ''' <summary>
    ''' Called from OnRecvOpen when connect was given CustomModeReq True. It can also be called
    ''' directly later.
    ''' </summary>
    Public Sub SetModeCustom()
        mSimconnectWx.SetModeCustom(p3d_simconnect)
    End Sub


    Public Sub SetModeTheme(ByVal name As String)
        mSimconnectWx.SetModeTheme(p3d_simconnect, name)
    End Sub

    Public Sub SetModeGlobal()
        mSimconnectWx.SetModeGlobal(p3d_simconnect)
    End Sub

    Public Sub SetModeServer()
        mSimconnectWx.SetModeServer(p3d_simconnect)
    End Sub

    Public Sub SetDynamicRate(ByVal dynrate As Integer)
        mSimconnectWx.SetDynamicRate(p3d_simconnect, dynrate)
    End Sub
    ''' <summary>
    ''' Reports the local flag only. No query is sent to the simulator.
    ''' </summary>
    Public Function RequestConnectedStatus() As Boolean
        Return mConnected
    End Function

    ''' <summary>
    ''' The remaining handlers surface helper text through the single sendSimconnectMessage channel.
    ''' </summary>
    Private Sub mSimconnectBaseData_sendData(ByVal value As String) Handles mSimconnectBaseData.sendData

        RaiseEvent sendSimconnectMessage(value)
    End Sub

    Private Sub mSimconnectEnvironment_sendData(ByVal value As String) Handles mSimconnectEnvironment.sendData

        RaiseEvent sendSimconnectMessage(value)
    End Sub


    Private Sub mSimconnectInstruments_sendData(ByVal value As String) Handles mSimconnectInstruments.sendData

        RaiseEvent sendSimconnectMessage(value)
    End Sub

    Private Sub mSimconnectComms_sendData(ByVal value As String) Handles mSimconnectComms.sendData

        RaiseEvent sendSimconnectMessage(value)
    End Sub

    Private Sub mSimconnectWx_sendData(ByVal value As String) Handles mSimconnectWx.sendData

        RaiseEvent sendSimconnectMessage(value)
    End Sub

End Class
