''' <summary>
''' Holds side data decoded from a received byte buffer, a GPS position, together with the camera
''' context and the time it belongs to. FromData parses the buffer; callers then attach the context
''' with SetContext and the time with SetTime, and IsDifferentFrom compares positions between two
''' instances.
''' </summary>
Public Class cExtraData
    Public gpsdata As sGPSData
    Dim servercontext As Short
    Dim deviceid As Short
    Dim contextkey As Integer
    Dim timeislive As Boolean
    Dim timestamp As Long

    Private containsgpsdata As Boolean

    Public Function ContainsGPS() As Boolean
        Return containsgpsdata
    End Function

    Public Function IsLive() As Boolean
        Return timeislive
    End Function


    Public Sub SetContext(ByVal servercontext As Short, ByVal deviceid As Short)
        Me.servercontext = servercontext
        Me.deviceid = deviceid
        ' Packs the one-based server number into the upper 16 bits and the device id into the
        ' lower 16 bits; for example, servercontext 0 and deviceid 5 give 65541. GetContext
        ' returns the same one-based server number.
        contextkey = ((servercontext + 1) << 16) Or deviceid
    End Sub
    Public Sub GetContext(ByRef serverid As Short, ByRef deviceid As Short)
        serverid = servercontext + 1
        deviceid = Me.deviceid
    End Sub
    Public Function GetKey() As Integer
        Return contextkey
    End Function

    Public Sub SetTime(ByVal islive As Boolean, ByVal timestamp As Long)
        Me.timeislive = islive
        Me.timestamp = timestamp
    End Sub
    Public Function GetTime() As Long
        Return Me.timestamp
    End Function

    ''' <summary>
    ''' Compares only latitude and longitude; context and time are ignored.
    ''' </summary>
    Public Function IsDifferentFrom(ByVal other As cExtraData) As Boolean
        If other Is Nothing Then Return True
        If Me.gpsdata.latitude <> other.gpsdata.latitude Then Return True
        If Me.gpsdata.longitude <> other.gpsdata.longitude Then Return True
        Return False
    End Function

    Public Shared Function FromData(ByVal data As Byte(), ByVal datasize As Integer) As cExtraData
        ' The buffer must start with the four-byte marker; a shorter buffer or a different marker
        ' gives Nothing.
        If datasize < 4 Then Return Nothing
        If BitConverter.ToInt32(data, 0) <> &HA0A0A0B Then Return Nothing

        Dim t As New cExtraData
        Dim index As Integer = 4
        Dim tagvalue As Integer
        Dim count As Integer

        Dim latitude As Double
        Dim longitude As Double

        ' Each entry starts with two bytes, and the second byte is the tag; any tag other than 1
        ' advances past just those two bytes. Example: 22 bytes holding the marker, a tag-1 header
        ' and 16 bytes of doubles finish with index at 22.
        Do While datasize - index >= 2
            tagvalue = data(index + 1)
            index += 2

            Select Case tagvalue
                Case 1
                    count = datasize - index
                    If count < 16 Then Exit Do
                    latitude = BitConverter.ToDouble(data, index)
                    longitude = BitConverter.ToDouble(data, index + 8)
                    'verify something
                    If Math.Abs(latitude) <= 90 AndAlso Math.Abs(longitude) <= 180 Then
                        t.gpsdata.latitude = latitude
                        t.gpsdata.longitude = longitude
                        t.containsgpsdata = True
                    End If
                    index += 16
                    Continue Do
            End Select

        Loop

        Return t


    End Function

End Class
