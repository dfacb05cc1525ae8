''' <summary>
''' Holds the numeric IDs that the SimConnect code passes for notification groups, input groups,
''' client events, data definitions, data requests and client data areas, plus a bit-flag set for
''' lights. Client event enums share one number space: AIRCRAFT_EVENTS fill 0 to 15, EVENT_ID runs
''' 16 to 36 and GENERAL_EVENTS takes 37, so a new event needs an unused number.
''' </summary>
Public Class SimConnectEnums

    Enum GROUP_ID
        GROUP0
        GROUP1
        GROUP2
        GROUP3
    End Enum

    ''' <summary>
    ''' Each value is a single bit, so states combine with Or and are tested with And: Nav Or Strobe
    ''' gives 1 + 16 = 17.
    ''' </summary>
    Enum LIGHT_STATES
        None = 0
        Nav = 1
        Beacon = 2
        Landing = 4
        Taxi = 8
        Strobe = &H10
        Panel = &H20
        Recognition = &H40
        Wing = &H80
        Logo = &H100
        Cabin = &H200
    End Enum

    Enum INPUT_ID
        INPUT0
    End Enum

    Enum GENERAL_EVENTS
        ' Client event ids share one space with AIRCRAFT_EVENTS and EVENT_ID, so this one follows theirs.
        KEY_REFRESH_SCENERY = 37
    End Enum

    Enum AIRCRAFT_EVENTS
        KEY_TOGGLE_ENGINE1_FAILURE
        KEY_TOGGLE_ENGINE2_FAILURE
        KEY_TOGGLE_ENGINE3_FAILURE
        KEY_TOGGLE_ENGINE4_FAILURE
        KEY_TOGGLE_STATIC_PORT_BLOCKAGE
        KEY_TOGGLE_PITOT_BLOCKAGE
        KEY_TOGGLE_ELECTRICAL_FAILURE
        KEY_TOGGLE_VACUUM_FAILURE
        KEY_TOGGLE_HYDRAULIC_FAILURE
        KEY_TOGGLE_TOTAL_BRAKE_FAILURE
        KEY_TOGGLE_AIRCRAFT_EXIT
        KEY_TOGGLE_JETWAY
        KEY_SMOKE_ON
        KEY_SMOKE_OFF
        KEY_HEADING_BUG_INC
        KEY_HEADING_BUG_DEC
    End Enum

    Enum UPEVENT
        ANYTHING = -1
    End Enum

    ''' <summary>
    ''' Members take implicit values from 0 in declared order, so inserting one mid-list renumbers
    ''' every later member.
    ''' </summary>
    Enum DEFINITIONS
        Struct1
        Struct3
        Struct5
        Struct6
        Struct9
        Struct10
        Struct11
        Struct12
        Struct13
        Struct14
        Struct15
        Struct16
        Struct17
        Struct18
        LocationStuct
    End Enum

    ''' <summary>
    ''' Same implicit numbering: REQUEST_GENERAL is 0, REQUEST_ENVIRONMENT 2 and REQUEST_WEATHER 3.
    ''' </summary>
    Enum DATA_REQUESTS
        REQUEST_GENERAL
        REQUEST_INSTRUMENTS
        REQUEST_ENVIRONMENT
        REQUEST_WEATHER
        REQUEST_COMMS
        REQUEST_AIRCRAFT
        REQUEST_PS
        REQUEST_AMBIENT
        REQUEST_SENDTHERMAL
        REQUEST_CONTROLS
        REQUEST_CLOUD_STATE
    End Enum

    Enum EVENT_ID
        EVENT_PAUSED = 16
        EVENT_UNPAUSED = 17
        EVENT_TEXT = 18
        EVENT_SIMSTART = 19
        EVENT_LOCATIONCHANGED = 20
        EVENT_SIM = 21
        EVENT_CRASHRESET = 22
        EVENT_SIMSTOP = 23
        EVENT_FLIGHTLOADED = 24
        EVENT_FLIGHTPLANLOADED = 25
        EVENT_MENUREQUEST = 26
        EVENT_MENUPRESS = 27
        EVENT_MENUHOTKEY = 28

        EVENT_TIME_YEAR_SET = 29
        EVENT_TIME_DAY_SET = 30
        EVENT_TIME_HOUR_SET = 31
        EVENT_TIME_MINUTE_SET = 32

        EVENT_PAUSE_ON = 33

        EVENT_NULL = 34
        EVENT_SOUND = 35
        EVENT_ENGINE = 36
    End Enum


    Enum CLIENT_DATA_IDS
        DWCWINDDIR
        DWCWINDSPEED
        PREDICTIVEWINDSHEAR
    End Enum

End Class
