' Keeps one configured server's connection settings, per-camera live state dictionaries, GPU
' capability lists, counter data and an event source lookup, all as public fields.
' RefreshSourceStore rebuilds the event source lookup from the EVENTSOURCES table of
' serverdataset, so it has to run after that table is filled. A timer that starts disabled acts as
' a one-shot watchdog: when it elapses it stops itself and raises WatchDog with the owning admin
' context and a zero-based server index.
Imports System.Windows.Forms
Imports atscommon
Imports atscomm

''' <summary>
''' Object presenting configured servers plus some state data.
''' </summary>
Public Class CameraServer
    Public id As Short
    Public name As String
    Public lanaddress As String
    Public wanaddress2 As String
    Public wanport As Integer
    Public profile As String
    Public cloudaccess As Boolean
    Public backup As Boolean
    Public certpolicy As Integer
    Public online As Boolean
    Public firstconnected, opened, hasdataactual, hasdataonce, forcedrestart As Boolean
    Public serverdataset As MainServerDataSet = New MainServerDataSet
    Public drives As New List(Of cDrive)

    'live state store. keys are camera absolue ids excluding servercontext pointer.
    Public recordstatestore As New Dictionary(Of Short, Integer)
    Public livelockstore As New Dictionary(Of Short, HashSet(Of Integer)) 'key = deviceid; value = locked collection of stream ids
    Public ptzlockstore As New Dictionary(Of Short, Long)
    Public tourstore As New Dictionary(Of Short, Integer)
    Public presetstore As New Dictionary(Of Short, Integer)

    'wdog
    Public WithEvents serverwatchdog As New Timer With {.Interval = 30000, .Enabled = False}
    Public zoneinfo As atscommon.TimeZoneInfo

    'server metadata synched in connect context
    Public eventlastid As Long
    Public cudacaps() As GPUCaps = New GPUCaps() {}
    Public amfcaps() As GPUCaps = New GPUCaps() {}

    'counters
    Public counterdomopened As Boolean
    Public counterdomstore As New Dictionary(Of String, String)

    'event source store
    Public eventsourcestore As New Dictionary(Of Integer, Integer)

    'ref
    Private admincontext As MasterAdminContext
    Public Event WatchDog(ByVal context As MasterAdminContext, ByVal servercontext As Short)

    Public Sub New(ByVal context As MasterAdminContext)
        admincontext = context
    End Sub

    ''' <summary>
    ''' Clears first and then maps each row's id to its color; if two rows share an id, the later
    ''' row wins because the indexer overwrites.
    ''' </summary>
    Public Sub RefreshSourceStore()
        eventsourcestore.Clear()
        For Each current As MainServerDataSet.EVENTSOURCESRow In serverdataset.EVENTSOURCES
            eventsourcestore(current.id) = current.color
        Next
    End Sub

    ''' <summary>
    ''' Disabling before raising the event means a handler that wants further checks must enable the
    ''' timer again.
    ''' </summary>
    Private Sub serverwatchdog_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles serverwatchdog.Tick
        serverwatchdog.Enabled = False
        ' The index is one less than id, e.g. id 1 is reported as server context 0.
        RaiseEvent WatchDog(admincontext, CShort(id - 1))
    End Sub
End Class
