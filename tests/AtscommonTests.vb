Imports atscommon

''' <summary>
''' Checks shared helpers: event source id packing, version ordering, password hash and strength,
''' and typed dataset XML round trips.
''' </summary>
Public Class AtscommonTests
    <Fact>
    Public Sub EventSourcesRoundTripInSeparateRanges()
        Dim device, unit As Short
        Dim source As DEVICESOURCE
        ' Each sample is device, unit and source, from high values down to the minimum {1, 0, 0};
        ' each must give a positive id classed only as a device source and parse back unchanged.
        For Each sample As Short() In {New Short() {2, 3, 201}, New Short() {2047, 1023, 511}, New Short() {1, 0, 0}}
            Dim id As Integer = CommonShared.GetDeviceEventSource(sample(0), sample(1), CType(sample(2), DEVICESOURCE))
            Assert.True(id > 0)
            Assert.True(CommonShared.IsEventSourceDevice(id))
            Assert.False(CommonShared.IsEventSourceExternal(id))
            CommonShared.ParseDeviceEventSource(id, device, unit, source)
            Assert.Equal(sample, {device, unit, CShort(source)})
        Next
        Dim objectid, elementid As Integer
        ' Even {0, 0} must be classed as external, so its packed id differs from 0, which lies in
        ' neither range.
        For Each sample As Integer() In {New Integer() {5, 7}, New Integer() {32767, 16383}, New Integer() {0, 0}}
            Dim id As Integer = CommonShared.GetExternalEventSource(sample(0), sample(1))
            Assert.True(CommonShared.IsEventSourceExternal(id))
            Assert.False(CommonShared.IsEventSourceDevice(id))
            CommonShared.ParseExternalEventSource(id, objectid, elementid)
            Assert.Equal(sample, {objectid, elementid})
        Next
        For Each other As Integer In {-1, 0, 503}
            Assert.False(CommonShared.IsEventSourceDevice(other) OrElse CommonShared.IsEventSourceExternal(other))
        Next
    End Sub

    <Fact>
    Public Sub PlatformVersionsOrderByNumberParts()
        ' Parts compare as numbers, so 5.0.2 comes before 5.0.10 although "2" sorts after "10" as
        ' text.
        Assert.True(New PlatformVersion(5, 1, 3).CompareTo(New PlatformVersion(5, 0, 9)) > 0)
        Assert.True(New PlatformVersion(4, 8, 0).CompareTo(New PlatformVersion(5, 0, 0)) < 0)
        Assert.True(New PlatformVersion(5, 0, 2).CompareTo(New PlatformVersion(5, 0, 10)) < 0)
        Assert.Equal(0, New PlatformVersion(5, 0, 2).CompareTo(New PlatformVersion(5, 0, 2)))
    End Sub

    <Fact>
    Public Sub PasswordHashAndStrength()
        ' MD5Hash gives the lowercase hex digest.
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", HashHelper.MD5Hash("abc"))
        Assert.True(cCommon.IsStrongPassword("Abcdef1!"))
        ' Each weak sample lacks exactly one of the uppercase letter, lowercase letter, digit or
        ' symbol found in the strong one; empty text also fails.
        For Each weak As String In {"abcdef1!", "ABCDEF1!", "Abcdefg!", "Abcdef12", ""}
            Assert.False(cCommon.IsStrongPassword(weak))
        Next
    End Sub

    <Fact>
    Public Sub DataSetRoundTripsThroughXmlWithTypedRows()
        Dim data As New MainServerDataSet
        For Each id As Integer In {3, 5, 9}
            Dim row As MainServerDataSet.DEVICESRow = data.DEVICES.NewDEVICESRow
            row.id = id
            row.name = If(id = 5, Nothing, "cam" & id)
            data.DEVICES.AddDEVICESRow(row)
        Next
        ' Index 2 is the third row, id 9, so only ids 3 and 5 are written.
        data.DEVICES.RemoveDEVICESRow(data.DEVICES(2))
        Dim xml As New IO.MemoryStream
        ' WriteSchema stores the schema as well, so ReadSchema rebuilds the typed columns and
        ' their defaults.
        data.WriteXml(xml, XmlWriteMode.WriteSchema)
        xml.Position = 0

        Dim loaded As New MainServerDataSet
        loaded.ReadXml(xml, XmlReadMode.ReadSchema)
        Dim rows As MainServerDataSet.DEVICESRow() = loaded.DEVICES.Select("", "id DESC")
        Assert.Equal({5, 3}, rows.Select(Function(r) r.id))
        ' The name set to Nothing reads back as "", and ptz and geolevel, never set, read as 0.
        Assert.Equal("", rows(0).name)
        Assert.Equal("cam3", rows(1).name)
        Assert.Equal(0, rows(1).ptz)
        ' Rows taken through the plain DataTable are still typed DEVICESRow objects.
        Assert.IsType(Of MainServerDataSet.DEVICESRow)(CType(loaded.DEVICES, DataTable).Select()(1))
        Assert.Equal(2, Enumerable.Count(loaded.DEVICES, Function(r) r.geolevel = 0))

        Dim users As New MainAdministratorDataSet
        users.USERS.AddUSERSRow(users.USERS.NewUSERSRow)
        ' New rows get defaults without being set: "EMPTY" for dynamicgroupids here, and
        ' Date.MinValue for stoptime below.
        Assert.Equal("EMPTY", users.USERS(0).dynamicgroupids)
        Dim alarms As New GridData
        Dim alarm As GridData.ALARMSRow = alarms.ALARMS.NewALARMSRow
        alarms.ALARMS.AddALARMSRow(alarm)
        Assert.Equal(Date.MinValue, alarm.stoptime)
    End Sub
End Class
