Imports atscommon
Imports atscomm

''' <summary>
''' Holds the server, device and source identifiers of one map source, plus a DOM id string derived
''' from them once at construction.
''' </summary>
Public Class MapSourceContext
    Public contextserverid As Short
    Public contextdeviceid As Short
    Public contextsourceid As Integer
    Public contextname As String
    Public contextdomid As String

    Public Sub New(ByVal serverid As Short, ByVal deviceid As Short, ByVal sourceid As Integer, ByVal name As String)
        contextserverid = serverid
        contextdeviceid = deviceid
        contextsourceid = sourceid
        contextname = name

        ' sourceid is offset into the DEVICESOURCE range. Server 2, device 3, source 1 gives
        ' "auto-zone-2-3-201".
        Dim realsource As DEVICESOURCE = CType(201 + sourceid - 1, DEVICESOURCE)
        ' Casting to DEVICESOURCE and back with CInt keeps the number unchanged, so the id always
        ' ends in 200 plus sourceid; for example, sourceid 0 gives 200.
        contextdomid = "auto-zone-" + Converter.ToString(serverid) + "-" + Converter.ToString(deviceid) + "-" + Converter.ToString(CInt(realsource))
    End Sub
End Class
