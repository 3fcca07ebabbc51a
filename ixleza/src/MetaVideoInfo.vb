''' <summary>
''' Holds metadata attached to video: optional GPS coordinates and a cursor value, plus a
''' server/device context and a live flag with timestamp. FromData parses a tagged byte block into a
''' new instance and sets a contains flag for each record it accepts. SetContext stores the pair and
''' packs it into the key that GetKey returns. GetContext hands back the server part plus one, as in
''' the key. IsDifferentFrom compares one payload kind, chosen by INFOGPS or INFOCURSOR.
''' </summary>
Public Class MetaVideoInfo

    Public Const INFOGPS = 1
    Public Const INFOCURSOR = 2

    Public gpsinfo As MetaGPSInfo
    Public cursorinfo As MetaCursorInfo
    Public containsgpsinfo As Boolean
    Public containscursorinfo As Boolean

    Dim infoservercontext As Short
    Dim infodeviceid As Short
    Dim infocontextkey As Integer

    Dim infoislive As Boolean
    Dim infotimestamp As Int64

    Public Function IsLive() As Boolean


        Return infoislive

    End Function

    Public Sub SetContext(ByVal servercontext As Short, ByVal deviceid As Short)

        infoservercontext = servercontext
        infodeviceid = deviceid

        ' Server context plus one goes in the upper 16 bits and the device id in the lower; e.g.
        ' context 0 and device 5 give 65541.
        infocontextkey = ((servercontext + 1) << 16) Or deviceid

    End Sub

    Public Sub GetContext(ByRef serverid As Short, ByRef deviceid As Short)

        serverid = infoservercontext + 1
        deviceid = infodeviceid

    End Sub

    Public Function GetKey() As Integer

        Return infocontextkey

    End Function

    Public Sub SetTime(ByVal islive As Boolean, ByVal timestamp As Int64)

        infoislive = islive
        infotimestamp = timestamp

    End Sub

    Public Function GetTime() As Int64

        Return infotimestamp

    End Function

    Public Function IsDifferentFrom(ByVal other As MetaVideoInfo, ByVal type As Integer) As Boolean

        ' A missing other counts as different, while a type matching neither constant falls
        ' through to False.
        If other Is Nothing Then Return True

        Select Case type
            Case INFOGPS

                If gpsinfo.latitude <> other.gpsinfo.latitude Then Return True
                If gpsinfo.longitude <> other.gpsinfo.longitude Then Return True

            Case INFOCURSOR

                If cursorinfo.cursor <> other.cursorinfo.cursor Then Return True

        End Select

        Return False

    End Function

    Public Shared Function FromData(ByVal data As Byte(), ByVal dataoffset As Integer, ByVal datasize As Integer) As MetaVideoInfo

        If datasize < 4 Then Return Nothing

        ' From here on datasize is the end position in data, not a length.
        datasize = datasize + dataoffset

        Dim tag As Integer = BitConverter.ToInt32(data, dataoffset)

        If tag <> &HA0A0A0B Then Return Nothing

        Dim info As New MetaVideoInfo

        Dim readpos As Integer = dataoffset + 4

        Do
            Dim bytesleft As Integer = datasize - readpos
            If bytesleft < 2 Then Exit Do

            ' Each record starts with a two-byte header whose second byte is the type; an unknown
            ' type skips only that header.
            Dim type As Integer = data(readpos + 1)
            readpos = readpos + 2

            Select Case type

                Case INFOGPS
                    If datasize - readpos < 16 Then
                        Exit Do
                    End If
                    Dim lat As Double = BitConverter.ToDouble(data, readpos)
                    Dim lon As Double = BitConverter.ToDouble(data, readpos + 8)
                    ' Out-of-range coordinates are still consumed but leave containsgpsinfo unset.
                    If Math.Abs(lat) <= 90 AndAlso Math.Abs(lon) <= 180 Then

                        info.gpsinfo.latitude = lat
                        info.gpsinfo.longitude = lon

                        info.containsgpsinfo = True

                    End If
                    readpos = readpos + 16

                Case INFOCURSOR
                    ' A truncated record ends parsing, and fields already read stay in info.
                    If datasize - readpos < 2 Then
                        Exit Do
                    End If

                    info.cursorinfo.cursor = data(readpos + 1)
                    info.containscursorinfo = True
                    readpos = readpos + 2

            End Select

        Loop

        Return info

    End Function


End Class
