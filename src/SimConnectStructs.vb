Imports System.IO

Imports System.Runtime.InteropServices

Imports LockheedMartin.Prepar3D.SimConnect
Imports LockheedMartin.Prepar3D.SimConnect.SimConnect

''' <summary>
''' Each structure is the managed image of one SimConnect data definition. Sequential layout with
''' Pack 1 adds no padding, so field order and sizes must match the registered definition byte for
''' byte.
''' </summary>
Public Class SimConnectStructs

    Public Structure StructWeather
        Dim METAR_Str As String
        Dim ICAO As String
    End Structure

    Public Shared mLoggingPath As String

#Region " LOCATION "
    ''' <summary>
    ''' Seven Doubles, 56 bytes.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, pack:=1)>
    Public Structure LocationStruct
        Dim latitude As Double
        Dim longitude As Double
        Dim altitude As Double
        Dim heading As Double
        Dim speed As Double
        Dim pitch As Double
        Dim bank As Double
    End Structure
#End Region

#Region " STRUCT 1 DefineAircraft "
    ' this is how you declare a data structure over 256Bytes Aircraft title is 256!
    ' so if you need to specify a string type use a custom type
    ' otherwise use MarshalAs
    <StructLayout(LayoutKind.Sequential, pack:=1)>
    Public Structure Struct1
        ' SimConnect Struction Definition Number1
        ' Define data structure - Miscelaneous Aircraft Details
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=256)>
        Dim title As String

        ''' <summary>
        ''' The title above is an inline 256-character buffer, which is 256 bytes under the default
        ''' ANSI charset, and longer text is cut off. Struct1 totals 332 bytes: 256, Single 4,
        ''' Integer 4, two Booleans 8, Integer 4, Double 8, four Integers 16, and 32 for ATCID.
        ''' </summary>
        Dim gForce As Single
        Dim exitPctOpen As Integer

        ''' <summary>
        ''' Booleans marshal as 4-byte values here, matching INT32 fields rather than one byte.
        ''' </summary>
        Dim electronics As Boolean
        Dim avionics As Boolean
        Dim numStations As Integer
        Dim weight As Double

        Dim simdatetime_day As Integer
        Dim simdatetime_month As Integer
        Dim simdatetime_year As Integer
        Dim simdatetime_time As Integer

        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)>
        Dim ATCID As String
    End Structure
#End Region

#Region " STRUCT 5  DefineLocation "
    ' The next structure reads back the most important data that any application would be reguired to use

    <StructLayout(LayoutKind.Sequential, pack:=1)>
    Public Structure Struct5
        ' SimConnect Struction Definition Number5

        ' Define data structure - Location 

        Dim latitude As Double
        ''' <summary>
        ''' Struct5 adds up to 172 bytes: 32 for the first four Doubles, 24 for six Singles, 8 for
        ''' two Integers, 16 for two Doubles, 64 for the two strings, then 4+4+4+4+12.
        ''' </summary>
        Dim longitude As Double
        Dim altitude As Double
        Dim altitudeAboveGround As Double
        Dim heading As Single
        Dim pitch As Single
        Dim bank As Single
        Dim windSpeed As Single
        Dim windDirection As Single
        Dim magVar As Single
        Dim timeOfDay As Integer
        Dim groundaltitude As Integer
        Dim trueheading As Double
        Dim TotalWeight As Double

        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)>
        Dim ATCID As String

        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)>
        Dim ATCMODEL As String

        Dim SimOnGround As Boolean
        Dim GroundVelocity As Single
        Dim SurfaceType As Integer
        Dim SlewActive As Boolean
        Dim EngineType As Integer
        Dim EngineNumber As Integer
        Dim SimulationRate As Integer

    End Structure
#End Region

#Region " STRUCT 6 DefineControls "
    ''' <summary>
    ''' Struct6 is 52 bytes: Int64 8, two Int32 8, three Doubles 24 and three Booleans 12.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, pack:=1)>
    Public Structure Struct6
        ' SimConnect Struction Definition Number6

        ' Define data structure Controls 
        Dim brakePosition As Int64
        Dim numFlapSettings As Int32
        Dim flapsPosn As Int32
        Dim aileronDeflection As Double
        Dim rudderDeflection As Double
        Dim elevatorDeflection As Double
        Dim gearPosn As Boolean
        Dim gearRetractable As Boolean
        Dim flapsAvailable As Boolean
    End Structure
#End Region

    ' The next structure reads the payload station weights - max 60
#Region " STRUCT 7  DefineControls "
    ''' <summary>
    ''' The fields run from 00 to 60, so this is 61 Singles or 244 bytes, and the definition must
    ''' supply the same count.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, pack:=1)>
    Public Structure Struct7
        ' SimConnect Struction Definition Number7
        ' Define data structure - Payload Station Weights  air file

        Dim payloadStationweight00 As Single
        Dim payloadStationweight01 As Single
        Dim payloadStationweight02 As Single
        Dim payloadStationweight03 As Single
        Dim payloadStationweight04 As Single
        Dim payloadStationweight05 As Single
        Dim payloadStationweight06 As Single
        Dim payloadStationweight07 As Single
        Dim payloadStationweight08 As Single
        Dim payloadStationweight09 As Single
        Dim payloadStationweight10 As Single
        Dim payloadStationweight11 As Single
        Dim payloadStationweight12 As Single
        Dim payloadStationweight13 As Single
        Dim payloadStationweight14 As Single
        Dim payloadStationweight15 As Single
        Dim payloadStationweight16 As Single
        Dim payloadStationweight17 As Single
        Dim payloadStationweight18 As Single
        Dim payloadStationweight19 As Single
        Dim payloadStationweight20 As Single
        Dim payloadStationweight21 As Single
        Dim payloadStationweight22 As Single
        Dim payloadStationweight23 As Single
        Dim payloadStationweight24 As Single
        Dim payloadStationweight25 As Single
        Dim payloadStationweight26 As Single
        Dim payloadStationweight27 As Single
        Dim payloadStationweight28 As Single
        Dim payloadStationweight29 As Single
        Dim payloadStationweight30 As Single
        Dim payloadStationweight31 As Single
        Dim payloadStationweight32 As Single
        Dim payloadStationweight33 As Single
        Dim payloadStationweight34 As Single
        Dim payloadStationweight35 As Single
        Dim payloadStationweight36 As Single
        Dim payloadStationweight37 As Single
        Dim payloadStationweight38 As Single
        Dim payloadStationweight39 As Single
        Dim payloadStationweight40 As Single
        Dim payloadStationweight41 As Single
        Dim payloadStationweight42 As Single
        Dim payloadStationweight43 As Single
        Dim payloadStationweight44 As Single
        Dim payloadStationweight45 As Single
        Dim payloadStationweight46 As Single
        Dim payloadStationweight47 As Single
        Dim payloadStationweight48 As Single
        Dim payloadStationweight49 As Single
        Dim payloadStationweight50 As Single
        Dim payloadStationweight51 As Single
        Dim payloadStationweight52 As Single
        Dim payloadStationweight53 As Single
        Dim payloadStationweight54 As Single
        Dim payloadStationweight55 As Single
        Dim payloadStationweight56 As Single
        Dim payloadStationweight57 As Single
        Dim payloadStationweight58 As Single
        Dim payloadStationweight59 As Single
        Dim payloadStationweight60 As Single
    End Structure
#End Region

    ' The next structure reads the com frequencies - just 2 for now
#Region " STRUCT 9  DefineComms "
    ''' <summary>
    ''' 36 bytes: two Doubles 16, three Booleans 12 and two Integers 8.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, pack:=1)>
    Public Structure Struct9
        ' SimConnect Struction Definition Number9
        ' Define data structure - Communications 
        Dim com1frequency As Double
        Dim com2frequency As Double
        Dim comreceiveall As Boolean
        Dim com1transmit As Boolean
        Dim com2transmit As Boolean
        Dim com1status As Integer
        Dim com2status As Integer
    End Structure
#End Region

    ' read the placement of two probes which give CG as a percentage of fus length and offset as a percentage of the mid wing chord

#Region " STRUCT 8 DefineCG "
    ''' <summary>
    ''' Two Doubles, 16 bytes.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, pack:=1)>
    Public Structure Struct8
        ' SimConnect Struction Definition Number8
        ' Define data structure - CofG Location as given by GoFlight Gadgets
        Dim CofGPerc As Double
        Dim CofGPercLat As Double
    End Structure
#End Region

    ' structure 2 returns the state of the exterior lights

#Region " STRUCT 2 DefineExtLights "
    ''' <summary>
    ''' Ten 4-byte Booleans followed by an Int32, 44 bytes.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, pack:=1)>
    Public Structure Struct2
        ' SimConnect Struction Definition Number2
        Dim strobeOn As Boolean
        Dim panelOn As Boolean
        Dim landingOn As Boolean
        Dim taxiOn As Boolean
        Dim beaconOn As Boolean
        Dim navOn As Boolean
        Dim logoOn As Boolean
        Dim wingOn As Boolean
        Dim recognitionOn As Boolean
        Dim cabinOn As Boolean

        Dim lightsStates As Int32
    End Structure
#End Region

#Region " STRUCT 3 DefineGauges "
    ' This structure reads back gauge data 
    <StructLayout(LayoutKind.Sequential, pack:=1)>
    Public Structure Struct3
        ' Define data structure - Gauges

        Dim groundSpeed As Single
        ''' <summary>
        ''' The order and widths match the Struct3 definition calls in SimConnect_Instruments, and
        ''' the four Booleans receive the INT32 flags.
        ''' </summary>
        Dim airspeedTrue As Single
        Dim airspeedIndicated As Single
        Dim indicatedAltitude As Double
        Dim verticalSpeed As Single
        Dim stallWarning As Boolean
        Dim overspeedWarning As Boolean
        Dim simOnGround As Boolean
        Dim ParkingBrake As Boolean
    End Structure
#End Region

#Region " STRUCT 4 Engine Data "
    ''' <summary>
    ''' Struct4 is 56 bytes: two Integers, four Booleans and eight Int32s.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, pack:=1)>
    Public Structure Struct4
        ' Define data structure - Engine Data

        Dim numEngines As Int32
        Dim engineType As Integer

        'main enginge status
        Dim engine1Running As Boolean
        Dim engine2Running As Boolean
        Dim engine3Running As Boolean
        Dim engine4Running As Boolean

        'main hydraulic systems
        Dim hydraulic1pressure As Int32
        Dim hydraulic2pressure As Int32
        Dim hydraulic3pressure As Int32
        Dim hydraulic4pressure As Int32

        ' controls
        Dim engineThrottleLeverPosn1 As Int32
        Dim engineThrottleLeverPosn2 As Int32
        Dim engineThrottleLeverPosn3 As Int32
        Dim engineThrottleLeverPosn4 As Int32
       
    End Structure
#End Region

#Region " STRUCT 17 DefineEyepoint "
    ' Eyepoinr cannot modify any values in here
    <StructLayout(LayoutKind.Sequential, pack:=1)>
    Public Structure Struct17
        ' SimConnect Struction Definition Number17
        ' Define data structure - Eyepoint
        Dim DeltaX As Single
        ''' <summary>
        ''' Six Singles, 24 bytes.
        ''' </summary>
        Dim DeltaY As Single
        Dim DeltaZ As Single
        Dim RotationX As Single
        Dim RotationY As Single
        Dim RotationZ As Single
    End Structure

#End Region

#Region " STRUCT 11 DefineReceivePlaneData "

    ''' <summary>
    ''' 160 bytes: five Doubles 40, Boolean 4, two Doubles 16, three 32-byte strings 96 and a Single
    ''' 4.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, pack:=1)>
    Public Structure Struct11

        ' DEFINE PROPERTIES PANEL
        Dim LAC_latitude As Double
        Dim LAC_longitude As Double
        Dim LAC_trueheading As Double
        Dim LAC_groundaltitude As Double
        Dim LAC_altitude As Double
        Dim LAC_simonground As Boolean
        Dim LAC_weight As Double
        Dim LAC_wingSpan As Double

        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)>
        Public LAC_ATCID As String

        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)>
        Public LAC_ATC_TYPE As String

        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)>
        Public LAC_ATC_MODEL As String

        Dim LAC_GroundSpeed As Single

    End Structure
#End Region

#Region " STRUCT TO RECEIVE WIND DATA "

    ''' <summary>
    ''' There is no StructLayout attribute, so the default sequential layout with normal alignment
    ''' applies. Two Doubles give 16 bytes either way, wind velocity then direction as RegisterAmbient
    ''' defines them.
    ''' </summary>
    Public Structure Struct12

        ' DEFINE PROPERTIES PANEL
        Dim AmbWindSpd As Double
        Dim AmbWindDir As Double

    End Structure


#End Region

#Region " STRUCT 15 PLANE PITCH "
    ''' <summary>
    ''' A single Double, 8 bytes.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, pack:=1)>
    Public Structure Struct15
        ' SimConnect Struction Definition Number15
        ' Define variable - Plane Pitch only so we can send pitch to P3D (titlebar)
        Dim RotationX As Double
    End Structure
#End Region

#Region " STRUCT 16 PLANE BANK "
    ''' <summary>
    ''' A single Double, 8 bytes.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, pack:=1)>
    Public Structure Struct16
        ' SimConnect Struction Definition Number16
        ' Define variable - Plane Bank only so we can send Bank to P3D (titlebar)
        Dim RotationY As Double
    End Structure
#End Region

#Region "Struction 10: PLANE heading  "
    ''' <summary>
    ''' A single Double, 8 bytes.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, pack:=1)>
    Public Structure Struct10
        ' SimConnect Struction Definition Number10
        ' Define data structure - plane heading y-axis only so we can read back plane heading 
        Dim RotationZ As Double
    End Structure
#End Region

#Region " Flight Controls / Aileron Rudder Elevator"
    ''' <summary>
    ''' Matches the four FLOAT64 calls for Struct18 in RegisterInstrumentDefs, in the same order.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, pack:=1)>
    Public Structure Struct18
        ' SimConnect Struction Definition Number18
        ' Define data structure - Flight Controls
        Dim aileronRightDeflection As Double
        Dim aileronLeftDeflection As Double
        Dim rudderDeflection As Double
        Dim elevatorDeflection As Double
    End Structure
#End Region

End Class
