' Holds the state of one administrator connection: login and licence details, the admin dataset,
' and per-server objects and commanders indexed by server context. It also keeps lookup stores
' such as event source colours and custom objects. The security and PTZ-lock helpers receive this
' instance when it is built. Two one-shot timer mechanisms live here. The watchdog turns itself
' off and raises WatchDog. Per-server cluster timers dispose themselves and raise Cluster. The
' Refresh methods rebuild lookup stores from the admin dataset.
Imports atscomm
Imports atscomm.Converter
Imports atscommon
Imports atscommon.GridData
Imports atscommon.SecurityCommon
Imports atscommon.SecurityEnums
Imports atscommon.SecurityStructs
Imports DevExpress.XtraEditors
Public Class MasterAdminContext
    Public id As Integer
    Public name As String
    Public admincommander As BaseCommander
    Public admindataset As New MainAdministratorDataSet
    Public adminisopen As Boolean
    Public adminfirstcreated As Boolean
    Public adminisonline As Boolean
    Public adminhasdata As Boolean
    Public WithEvents adminwatchdog As New Timer
    Public serverids() As Short = {}
    ''' <summary>
    ''' Arrays of 9999 slots, indices 0 to 9998, addressed directly by server context; every slot
    ''' starts as Nothing.
    ''' </summary>
    Public servers(9998) As CameraServer
    Public servercommanders(9998) As BaseCommander

    Public username As String
    Public plainpassword As String
    Public hashpassword As String
    Public administratorservername As String
    Public administratoraliasname As String
    Public administratorip As String
    Public userid As Integer
    Public userinternalid2 As Long
    Public group As String
    Public edition As String
    Public versiontype As String
    Public httpport, httpsport As Integer
    Public licensekey As String
    Public oldcontrolcode As String 'used in basic and pro to find maps in old format
    Public version As String
    Public systemversion As PlatformVersion
    Public videowall As Integer
    Public firstconnected As Boolean
    Public adminsection As String = ""
    Public sessionid As Long
    Public dynamicgroupid As Integer
    Public devicelicense As Integer
    Public clientlicense As Integer
    Public languageid As Integer
    Public internalid As Integer
    Public ateasid As Integer
    Public trialid As Integer
    Public enduser As String
    Public newcontrolcode As String
    Public aeskey128 As Byte() = {}
    Public aeskey192 As Byte() = {}
    Public aeskey256 As Byte() = {}
    Public aesstring128 As String = ""
    Public aesstring192 As String = ""
    Public aesstring256 As String = ""

    Public clusterstore As New Dictionary(Of Short, ClusterBinding)
    Public clustertimers As New Dictionary(Of Short, Timer)
    ''' <summary>
    ''' Field initializers pass Me before the Sub New body runs and before later fields are
    ''' initialized.
    ''' </summary>
    Public security As New ClientSecurity(Me)
    Public autoptzlocks As New AutoPTZLock(Me)
    Public deviceoutputstore As New Dictionary(Of Integer, Integer)
    Public uservalue As Integer
    Public devicemaximumdeviceid As Short = 999
    Public documentsessionid As Long
    Public protectcontrollers As New Dictionary(Of Short, Dictionary(Of Short, ProtectController))
    Public eventfeaturelevel As Integer = 1
    Public neuralbindings As New Dictionary(Of Integer, Integer)
    Public dualuserid As Integer
    Public dualuserinternalid As Long
    Public eventsourcestore As New Dictionary(Of Integer, Integer)
    Public customobjectstore As New Dictionary(Of Integer, CustomObject)
    Public mfaparams() As Integer
    Public mfamethod As Integer
    Public mfadescription As String
    Public mapsystemversion As Integer
    Public logintime As Date
    Public randomtoken As String
    Public forcetls As Boolean
    Public trialcontrolcode As String
    Public Event WatchDog(context As MasterAdminContext)

    Public Event Cluster(context As MasterAdminContext, servercontext As Short)

    Public Sub New()
        ' The watchdog fires only after being enabled, and its tick handler turns it off again.
        adminwatchdog.Enabled = False
    End Sub

    ''' <summary>
    ''' The timer gets no interval and is left disabled, so the caller must set and start it. Adding
    ''' a server id that already has a timer throws ArgumentException from Dictionary.Add.
    ''' </summary>
    Public Sub AddClusterTimer(serverid As Short)
        Dim newtimer As New Timer() With {.Tag = serverid}
        AddHandler newtimer.Tick, AddressOf clustertimertickhandler
        clustertimers.Add(serverid, newtimer)
    End Sub

    ''' <summary>
    ''' adminsection is a string of '0'/'1' flags by index, honoured only for the ADMINISTRATOR
    ''' group. With "101", index 2 is granted, index 1 is not, and index 3 is past the end, so it
    ''' returns False.
    ''' </summary>
    Public Function IsAdminSectionGranted(ByVal index As Integer) As Boolean
        If group <> "ADMINISTRATOR" Then
            Return False
        Else
            If index >= adminsection.Length Then
                Return False
            Else
                Return (adminsection(index) = "1"c)
            End If
        End If
    End Function

    ''' <summary>
    ''' The store is rebuilt from scratch. When two rows map to the same source id, the later row's
    ''' colour wins.
    ''' </summary>
    Public Sub RefreshSourceStore()
        eventsourcestore.Clear()
        For Each row As MainAdministratorDataSet.OBJECTELEMENTSRow In admindataset.OBJECTELEMENTS
            Dim sourceid As Integer = CommonShared.GetExternalEventSource(row.objectid, row.elementid)
            eventsourcestore.Item(sourceid) = row.color
        Next
    End Sub
    ''' <summary>
    ''' Keys and ids are the row id plus 500, so row id 3 becomes 503. The new store is built aside
    ''' and assigned in one step, so the old one stays in place until the new one is complete.
    ''' </summary>
    Public Sub RefreshCustomObjectStore()
        Dim newcustomobjectstore As New Dictionary(Of Integer, CustomObject)
        Dim rows As MainAdministratorDataSet.CUSTOMOBJECTRow() = admindataset.CUSTOMOBJECT.Select()
        For i = 0 To rows.Length - 1
            newcustomobjectstore(500 + rows(i).id) = New CustomObject With {.id = 500 + rows(i).id, .user = rows(i).user, .color = RestoreColor(rows(i).color)}
        Next
        customobjectstore = newcustomobjectstore
    End Sub
    ''' <summary>
    ''' Disabling first makes the watchdog fire once per enabling.
    ''' </summary>
    Private Sub adminwatchdog_Tick(sender As Object, e As EventArgs) Handles adminwatchdog.Tick
        adminwatchdog.Enabled = False
        RaiseEvent WatchDog(Me)
    End Sub
    ''' <summary>
    ''' Each cluster timer fires once: it is stopped, unhooked, disposed and dropped from
    ''' clustertimers. The event carries the server id minus 1, so a timer tagged 5 raises Cluster
    ''' with 4.
    ''' </summary>
    Private Sub clustertimertickhandler(sender As Object, e As EventArgs)
        Dim clustertimer As Timer = CType(sender, Timer)
        Dim serverid As Short = CShort(clustertimer.Tag)
        clustertimer.Enabled = False
        RemoveHandler clustertimer.Tick, AddressOf clustertimertickhandler
        clustertimer.Dispose()
        clustertimers.Remove(serverid)
        RaiseEvent Cluster(Me, CShort(serverid - 1))
    End Sub

End Class
