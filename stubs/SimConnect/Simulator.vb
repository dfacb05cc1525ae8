' Stand-in for the simulator behind the SimConnect client library: shared state that a test, the
' example or a person sets, and the log of every call the library received. Reset starts it over.
Public NotInheritable Class Simulator

    Public Shared Running As Boolean
    ''' <summary>Variable tables (name -> value, units ignored); index 0 is the user aircraft.</summary>
    Public Shared Aircraft As List(Of Dictionary(Of String, Object))
    ''' <summary>ICAO -> METAR.</summary>
    Public Shared Observations As Dictionary(Of String, String)
    ''' <summary>ICAO -> latitude, longitude, altitude.</summary>
    Public Shared Stations As Dictionary(Of String, Single())
    ''' <summary>Object id -> the arguments the thermal was created with.</summary>
    Public Shared Thermals As Dictionary(Of UInteger, Single())
    Public Shared CloudState As Object()
    Public Shared CallLog As List(Of String)
    Friend Shared LastObjectID As UInteger

    Shared Sub New()
        Reset()
    End Sub

    Public Shared Sub Reset()
        Running = True
        Aircraft = New List(Of Dictionary(Of String, Object))
        AddAircraft()
        Observations = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Stations = New Dictionary(Of String, Single())(StringComparer.OrdinalIgnoreCase)
        Thermals = New Dictionary(Of UInteger, Single())
        CloudState = New Object() {}
        CallLog = New List(Of String)
        LastObjectID = 0
    End Sub

    Public Shared Function AddAircraft() As Dictionary(Of String, Object)
        Dim variables As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Aircraft.Add(variables)
        Return variables
    End Function

    ''' <summary>Great-circle distance in metres.</summary>
    Friend Shared Function Distance(lat1 As Double, lon1 As Double, lat2 As Double, lon2 As Double) As Double
        Dim p1 As Double = lat1 * Math.PI / 180, p2 As Double = lat2 * Math.PI / 180
        Dim a As Double = Math.Sin((p2 - p1) / 2) ^ 2 + Math.Cos(p1) * Math.Cos(p2) * Math.Sin((lon2 - lon1) * Math.PI / 360) ^ 2
        Return 2 * 6371000 * Math.Asin(Math.Sqrt(a))
    End Function

End Class
