' Holds client-side state for one server: identity and addresses, connection flags, its dataset,
' drives, per-device recording states, lock tables and a 30-second watchdog timer. The timer
' starts disabled. Once enabled, it fires one WatchDog event and then stops, because the tick
' handler disables it before raising the event.
Imports atscommon
Imports System.Threading

Public Class cServer
    Public Event WatchDog(ByVal context As MasterAdminContext, ByVal servercontext As Short)

    Public id As Short
    Public name As String
    Public lanaddress As String
    Public wanaddress2 As String
    Public wanport As Integer
    Public profile As String
    Public cloudaccess As Boolean
    Public backup As Boolean
    Public online As Boolean
    Public firstconnected As Boolean
    Public opened As Boolean
    Public hasdataactual As Boolean
    Public hasdataonce As Boolean
    Public forcedrestart As Boolean
    Public serverdataset As New atscommon.MainServerDataSet
    Public drives As New List(Of cDrive)
    Public recordingstates As New Dictionary(Of Short, Integer)
    ''' <summary>
    ''' Maps a device id to the set of integer ids holding live exclusive locks on it.
    ''' </summary>
    Public liveexlocks As New Dictionary(Of Short, HashSet(Of Integer))
    ''' <summary>
    ''' Maps a device id to the lock owner's id. cAutoPTZLock compares this value with the user's
    ''' internal id.
    ''' </summary>
    Public ptzlocks As New Dictionary(Of Short, Long)
    Public WithEvents serverwatchdog As Windows.Forms.Timer
    Public timezoneinfo As atscommon.TimeZoneInfo
    Public eventlastid As Long
    Public cudacaps() As atscommon.GPUCaps
    Public counterdomopened As Boolean
    Public counterdomdictionary As New Dictionary(Of String, String)

    Private admincontext As MasterAdminContext

    Public Sub New(ByVal context As MasterAdminContext)
        admincontext = context
        serverwatchdog = New Windows.Forms.Timer
        serverwatchdog.Interval = 30000
        serverwatchdog.Enabled = False
        ' Starts as an empty array rather than Nothing, so code can read its length before any GPU
        ' data arrives.
        ReDim cudacaps(-1)
    End Sub

    Private Sub serverwatchdog_Tick(sender As Object, e As EventArgs) Handles serverwatchdog.Tick
        ' The timer is stopped first so each enable produces only one event. Handlers must
        ' re-enable it to keep watching.
        serverwatchdog.Enabled = False
        ' The event reports id minus one, so a server with id 3 is raised as 2.
        RaiseEvent WatchDog(admincontext, CShort(id - 1))
    End Sub

End Class
