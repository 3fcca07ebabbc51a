''' <summary>
''' Source within a device; its zones count up from ZONE (201).
''' </summary>
Public Enum DEVICESOURCE
    ZONE = 201
End Enum

''' <summary>
''' Event source ids are non-negative integers in three ranges:
''' device sources from &amp;H40000000: server number (1..2047) in bits 19-29, device id (0..1023)
''' in bits 9-18 and DEVICESOURCE (0..511) in bits 0-8;
''' external sources from &amp;H20000000 to &amp;H3FFFFFFF: object id (0..32767) in bits 14-28 and
''' element id (0..16383) in bits 0-13;
''' below &amp;H20000000 all other sources. -1 is no source.
''' For example server 2, device 3, zone 201 is &amp;H401006C9, object 5, element 7 is &amp;H20014007.
''' </summary>
Public NotInheritable Class CommonShared
    Private Const DEVICEBASE As Integer = &H40000000
    Private Const EXTERNALBASE As Integer = &H20000000

    Public Shared Function IsEventSourceDevice(ByVal eventsourceid As Integer) As Boolean
        Return eventsourceid >= DEVICEBASE
    End Function

    Public Shared Function GetDeviceEventSource(ByVal device As Short, ByVal unit As Short, ByVal source As DEVICESOURCE) As Integer
        Return DEVICEBASE Or ((device And &H7FF) << 19) Or ((unit And &H3FF) << 9) Or (source And &H1FF)
    End Function

    Public Shared Sub ParseDeviceEventSource(ByVal eventsourceid As Integer, ByRef device As Short, ByRef unit As Short, ByRef source As DEVICESOURCE)
        device = CShort((eventsourceid >> 19) And &H7FF)
        unit = CShort((eventsourceid >> 9) And &H3FF)
        source = CType(eventsourceid And &H1FF, DEVICESOURCE)
    End Sub

    Public Shared Function IsEventSourceExternal(ByVal eventsourceid As Integer) As Boolean
        Return eventsourceid >= EXTERNALBASE AndAlso eventsourceid < DEVICEBASE
    End Function

    Public Shared Function GetExternalEventSource(ByVal objectid As Integer, ByVal elementid As Integer) As Integer
        Return EXTERNALBASE Or ((objectid And &H7FFF) << 14) Or (elementid And &H3FFF)
    End Function

    Public Shared Sub ParseExternalEventSource(ByVal eventsourceid As Integer, ByRef objectid As Integer, ByRef elementid As Integer)
        objectid = (eventsourceid >> 14) And &H7FFF
        elementid = eventsourceid And &H3FFF
    End Sub
End Class
