''' <summary>
''' Builds byte streams in which each record is a zero byte, a type byte and a body, and reads them
''' from just after the two leading bytes, where the marker starts. A type 1 record with two doubles
''' gives GPS, and a type 2 record gives the cursor. A latitude of 91, the unknown type 9 and a
''' short type 1 record are all passed over. The cursor bytes 0 and 7 must read as 7, so the high
''' byte comes first. Reading from offset 0, where the marker is missing, gives Nothing, and
''' cExtraData is checked the same way.
''' </summary>
Public Class MetaVideoInfoTests
    Private Shared Function record(ByVal type As Byte, ByVal ParamArray body()() As Byte) As Byte()
        Return New Byte() {0, type}.Concat(body.SelectMany(Function(b) b)).ToArray
    End Function

    <Fact>
    Public Sub FromDataReadsRecordsAfterTheMarker()
        Dim marker() As Byte = BitConverter.GetBytes(&HA0A0A0B)
        Dim gps() As Byte = record(1, BitConverter.GetBytes(60.17), BitConverter.GetBytes(-24.94))
        Dim badgps() As Byte = record(1, BitConverter.GetBytes(91.0), BitConverter.GetBytes(0.0))
        Dim data() As Byte = New Byte() {9, 9}.Concat(marker).Concat(badgps).Concat(record(9)).Concat(gps).Concat(record(2, New Byte() {0, 7})).Concat(record(1, New Byte() {1, 2, 3})).ToArray

        Dim info As MetaVideoInfo = MetaVideoInfo.FromData(data, 2, data.Length - 2)
        Assert.True(info.containsgpsinfo AndAlso info.containscursorinfo)
        Assert.Equal({60.17, -24.94}, {info.gpsinfo.latitude, info.gpsinfo.longitude})
        Assert.Equal(7S, info.cursorinfo.cursor)
        Assert.Null(MetaVideoInfo.FromData(data, 0, data.Length))

        Dim extra As cExtraData = cExtraData.FromData(data.Skip(2).ToArray, data.Length - 2)
        Assert.True(extra.ContainsGPS)
        Assert.Equal({60.17, -24.94}, {extra.gpsdata.latitude, extra.gpsdata.longitude})
        Dim onlybad() As Byte = marker.Concat(badgps).ToArray
        Assert.False(cExtraData.FromData(onlybad, onlybad.Length).ContainsGPS)
        Assert.False(MetaVideoInfo.FromData(onlybad, 0, onlybad.Length).containsgpsinfo)
        Assert.Null(cExtraData.FromData(data, data.Length))
    End Sub
End Class
