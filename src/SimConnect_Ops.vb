' Registers two SimConnect data definitions, one for instrument readouts and one for flight
' control deflections, and asks the simulator to stream both for the user aircraft, reporting
' progress and errors through the sendData event. RegisterInstrumentDefs must run before
' RequestData, because the requests name the definition IDs that registration fills. The second
' class wraps the Windows activation context calls around a single handle, m_hActCtx. The expected
' order is CreateContext, then ActivateContext, then DeactivateContext with the returned cookie,
' and finally ReleaseContext, Clear or Dispose to free the handle.
Imports System.Runtime.InteropServices

Imports LockheedMartin.Prepar3D.SimConnect


Public Class SimConnect_Instruments


    ''' <summary>
    ''' Carries human-readable status text to listeners, covering both the sent notice and any error
    ''' text.
    ''' </summary>
    Public Event sendData(ByVal value As String)

    ''' <summary>
    ''' Each AddToDataDefinition appends one field in call order, so the calls must follow Struct3's
    ''' field order. Three FLOAT32 (12 bytes), one FLOAT64 (8), one FLOAT32 (4) and four INT32 (16)
    ''' give 40 bytes. That matches Struct3 with pack 1, where each Boolean marshals as a 4-byte
    ''' value.
    ''' </summary>
    Friend Sub RegisterInstrumentDefs(ByVal p3d_simconnect As SimConnect)

        ' Define data structure - Instruments Airspeed and Altitude
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct3, "Ground Velocity", "knots", SIMCONNECT_DATATYPE.FLOAT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct3, "AIRSPEED TRUE", "Knots", SIMCONNECT_DATATYPE.FLOAT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct3, "AIRSPEED INDICATED", "Knots", SIMCONNECT_DATATYPE.FLOAT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct3, "INDICATED ALTITUDE", "feet", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct3, "VERTICAL SPEED", "feet per second", SIMCONNECT_DATATYPE.FLOAT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct3, "STALL WARNING", "bool", SIMCONNECT_DATATYPE.INT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct3, "OVERSPEED WARNING", "bool", SIMCONNECT_DATATYPE.INT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct3, "SIM ON GROUND", "bool", SIMCONNECT_DATATYPE.INT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct3, "BRAKE PARKING INDICATOR", "bool", SIMCONNECT_DATATYPE.INT32, 0.0F, SimConnect.SIMCONNECT_UNUSED)

        ' Binds the received block for this definition to Struct3 so the managed wrapper can
        ' unmarshal it. It comes after all fields are added.
        p3d_simconnect.RegisterDataDefineStruct(Of SimConnectStructs.Struct3)(SimConnectEnums.DEFINITIONS.Struct3)


        ' Four FLOAT64 values in radians map one-to-one onto Struct18's four Double fields, 32
        ' bytes in all.
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct18, "AILERON RIGHT DEFLECTION", "Radians", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct18, "AILERON LEFT DEFLECTION", "Radians", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct18, "RUDDER DEFLECTION", "Radians", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)
        p3d_simconnect.AddToDataDefinition(SimConnectEnums.DEFINITIONS.Struct18, "ELEVATOR DEFLECTION", "Radians", SIMCONNECT_DATATYPE.FLOAT64, 0.0F, SimConnect.SIMCONNECT_UNUSED)

        p3d_simconnect.RegisterDataDefineStruct(Of SimConnectStructs.Struct18)(SimConnectEnums.DEFINITIONS.Struct18)
    End Sub

    ' Request instrument and control data
    Friend Sub RequestData(ByVal p3d_simconnect As SimConnect)

        Try
            ' The trailing arguments are origin 0, interval 1 and limit 0. Interval counts the
            ' periods skipped between sends, so instruments arrive every other second, and limit 0
            ' keeps the request running.
            p3d_simconnect.RequestDataOnSimObject(SimConnectEnums.DATA_REQUESTS.REQUEST_INSTRUMENTS, SimConnectEnums.DEFINITIONS.Struct3, SimConnect.SIMCONNECT_OBJECT_ID_USER, _
                                        SIMCONNECT_PERIOD.SECOND, SIMCONNECT_DATA_REQUEST_FLAG.DEFAULT, 0, 1, _
                                        0 _
                                        )
            ' Control deflections use the per-frame period with interval 10, so they arrive far
            ' more often than the instrument data.
            p3d_simconnect.RequestDataOnSimObject(SimConnectEnums.DATA_REQUESTS.REQUEST_CONTROLS, SimConnectEnums.DEFINITIONS.Struct18, SimConnect.SIMCONNECT_OBJECT_ID_USER, _
                                        SIMCONNECT_PERIOD.SIM_FRAME, SIMCONNECT_DATA_REQUEST_FLAG.DEFAULT, 0, 10, _
                                        0 _
                                        )

            ' Raised only when both requests returned without throwing; it says the requests went
            ' out, not that any data has arrived.
            RaiseEvent sendData("SimConnect Msg: Data request sent ...")

            ' Watch for a quit message from the server 
        Catch ex As Exception
            ' Only an exception whose message holds this code is reported as the simulator
            ' closing. Any other exception is reported with its own message.
            If InStr(ex.Message, "0xC000020D", CompareMethod.Text) > 0 Then
                RaiseEvent sendData("SimConnect Msg: P3D closed while XHangar Connected!")
                If p3d_simconnect IsNot Nothing Then
                    p3d_simconnect = Nothing
                End If
            Else
                ' Any other failure is forwarded with its message behind a fixed prefix.
                RaiseEvent sendData("Sim Error: " + ex.Message)
            End If
        End Try

    End Sub

End Class

Public Class SimConnect_ActivationContextHelper
    Implements IDisposable

    ''' <summary>
    ''' Mirrors the Win32 ACTCTX layout field by field; the API relies on cbSize to recognise the
    ''' structure.
    ''' </summary>
    Public Structure ACTCTX
        Public cbSize As Integer
        Public dwFlags As UInteger
        Public lpSource As String
        Public wProcessorSArchitecture As UInt16
        Public wLangId As UInt16
        Public lpAssemblyDirectory As String
        Public lpResourceName As String
        Public lpApplicationName As String
    End Structure

    ''' <summary>
    ''' SetLastError is set so that CreateContext can read the failure code with
    ''' Marshal.GetLastWin32Error.
    ''' </summary>
    <DllImport("KERNEL32.dll", SetLastError:=True)> _
    Private Shared Function CreateActCtx(ByRef contextData As ACTCTX) As IntPtr
    End Function


    ''' <summary>
    ''' On success lpCookie receives the value that DeactivateActCtx needs later.
    ''' </summary>
    <DllImport("KERNEL32.dll")> _
    Private Shared Function ActivateActCtx(hActCtx As IntPtr, ByRef lpCookie As IntPtr) As Boolean
    End Function

    <DllImport("KERNEL32.dll")> _
    Private Shared Function DeactivateActCtx(dwFlags As UInteger, lpCookie As IntPtr) As Boolean
    End Function


    <DllImport("KERNEL32.dll")> _
    Private Shared Function ReleaseActCtx(hActCtx As IntPtr) As Boolean
    End Function


    Private m_hActCtx As IntPtr = IntPtr.Zero
    ''' <summary>
    ''' Tells CreateActCtx to use lpAssemblyDirectory as the folder for resolving the manifest's
    ''' assemblies.
    ''' </summary>
    Private Const ACTCTX_FLAG_ASSEMBLY_DIRECTORY_VALID As Integer = &H4

#Region "IDisposable Support"
    Private disposedValue As Boolean = False ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Clear runs only on the first call; later calls only set the flag again. Both the
        ' disposing and the finalizing paths release the handle.
        If Not Me.disposedValue Then
            Clear()
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' Ne changez pas ce code. Placez le code de nettoyage dans Dispose(ByVal disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' The zero check plus the reset make repeated calls harmless, so Clear, ReleaseContext and
    ''' Dispose can follow one another.
    ''' </summary>
    Public Sub Clear()
        If m_hActCtx <> IntPtr.Zero Then
            ReleaseActCtx(m_hActCtx)
            m_hActCtx = IntPtr.Zero
        End If
    End Sub
    ''' <summary>
    ''' This is an ordinary method, so it runs only when called; the field initializer already sets
    ''' Zero at construction.
    ''' </summary>
    Public Sub ActivationContextHelper()
        m_hActCtx = IntPtr.Zero
    End Sub


    Public Function CreateContext(manifestPath As String, rootfolder As String, ByRef dwError As UInteger) As Boolean
        Dim actContext As New ACTCTX()
        ' Filled with the marshalled size of ACTCTX as this class declares it.
        actContext.cbSize = Marshal.SizeOf(GetType(ACTCTX))
        actContext.lpSource = manifestPath
        actContext.lpAssemblyDirectory = rootfolder
        actContext.dwFlags = ACTCTX_FLAG_ASSEMBLY_DIRECTORY_VALID

        Try
            ' The handle is kept for ActivateContext and the release calls. An invalid handle means
            ' no context was made: dwError then holds the reason.
            m_hActCtx = CreateActCtx(actContext)
            If m_hActCtx = New IntPtr(-1) Then
                dwError = CUInt(Marshal.GetLastWin32Error())
                Return False
            End If
            Return True
        Catch ex As Exception
            ' An exception from the call, rather than a failed handle, returns False and leaves
            ' dwError as the caller passed it.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the cookie that DeactivateContext expects. If the call throws, the function falls
    ''' through and returns the default IntPtr.Zero.
    ''' </summary>
    Public Function ActivateContext(ByRef dwError As UInteger) As IntPtr
        Dim cookie As New IntPtr()
        Try
            ActivateActCtx(m_hActCtx, cookie)
            Return cookie
        Catch ex As Exception
        End Try

    End Function

    Public Function DeactivateContext(cookie As IntPtr, ByRef dwError As UInteger) As Boolean
        Try
            ' Flags 0 requests a normal deactivation of the context identified by the cookie.
            Return DeactivateActCtx(0, cookie)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function ReleaseContext(ByRef dwError As UInteger) As Boolean
        Try
            ' The handle is zeroed afterward so that a later Clear or Dispose does not release it
            ' a second time.
            ReleaseActCtx(m_hActCtx)
            m_hActCtx = IntPtr.Zero
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
