' Keeps a table of PTZ priorities for cameras the current user holds PTZ locks on, and sends "ptz
' noop" commands for each entry to that server's commander. AddDevice validates a camera, stores
' it and sends at once. A Windows Forms timer then resends every eight seconds. RemoveDevice and
' RevalidateAll prune the table, and counter tracks the total entries so the timer stops when none
' remain. Close unhooks and disposes the timer.
Imports atscommon

Public Class cAutoPTZLock
    ''' <summary>
    ''' This is the delay in milliseconds between noop rounds. sendptznoops re-enables the timer
    ''' after each round, so the delay counts from the end of the last send.
    ''' </summary>
    Private Const COMMANDINTERVAL As Integer = 8000
    Private admincontext As MasterAdminContext
    Private autolocks As New Dictionary(Of Short, Dictionary(Of Short, Integer)) 'serverid deviceid priority
    Private sendtimer As System.Windows.Forms.Timer
    ''' <summary>
    ''' Counts device entries across all servers and must match the dictionary contents.
    ''' RemoveDevice stops the timer when this reaches zero.
    ''' </summary>
    Private counter As Integer
    Public Sub New(ByVal context As MasterAdminContext)
        admincontext = context
        sendtimer = New Timer
        sendtimer.Interval = COMMANDINTERVAL
        sendtimer.Enabled = False
        AddHandler sendtimer.Tick, AddressOf sendtimertickhandler
    End Sub
    Public Sub [Close]()
        RemoveHandler sendtimer.Tick, AddressOf sendtimertickhandler
        sendtimer.Enabled = False
        sendtimer.Dispose()
    End Sub
    Public Sub AddDevice(ByVal servercontext As Short, ByVal deviceid As Short, ByVal priority As Integer)
        ' The Integer priority from validation converts to Boolean, so a result of 0 (invalid)
        ' skips the add. The caller's priority argument is stored, not the validated one.
        If validatedevicecore2(servercontext, deviceid) Then
            If Not autolocks.ContainsKey(servercontext) Then autolocks.Add(servercontext, New Dictionary(Of Short, Integer))
            If Not autolocks.Item(servercontext).ContainsKey(deviceid) Then
                autolocks.Item(servercontext).Add(deviceid, priority)
                ' Only new entries raise the count. Re-adding an existing device just overwrites
                ' its priority.
                counter += 1
            Else
                autolocks.Item(servercontext).Item(deviceid) = priority
            End If
            ' Sending here restarts the full timer interval, so the next periodic round is
            ' postponed.
            sendptznoops()
        End If
    End Sub
    ''' <summary>
    ''' A deviceid of 0 clears every device for the server. The result is False when the server, or
    ''' the given device, is not in the table.
    ''' </summary>
    Public Function RemoveDevice(ByVal servercontext As Short, Optional ByVal deviceid As Short = 0) As Boolean
        If Not autolocks.ContainsKey(servercontext) Then Return False
        If deviceid > 0 And Not autolocks.Item(servercontext).ContainsKey(deviceid) Then Return False
        If deviceid = 0 Then
            counter -= autolocks.Item(servercontext).Count
            autolocks.Item(servercontext).Clear()
        Else
            counter -= 1
            autolocks.Item(servercontext).Remove(deviceid)
        End If
        ' Empty server entries are dropped so the loops in sendptznoops and Contains only see
        ' servers that still have devices.
        If autolocks.Item(servercontext).Count = 0 Then autolocks.Remove(servercontext)
        If counter = 0 Then sendtimer.Enabled = False
        Return True
    End Function
    Public Function Contains(ByVal servercontext As Short, ByVal deviceid As Short) As Boolean
        If autolocks.ContainsKey(servercontext) AndAlso autolocks.Item(servercontext).ContainsKey(deviceid) Then Return True Else Return False
    End Function
    ''' <summary>
    ''' Results are gathered into parallel lists because the dictionaries cannot be changed while
    ''' they are enumerated. For example, a device whose server went offline validates to 0 and is
    ''' removed, while a still-locked device gets its current priority from security.
    ''' </summary>
    Public Sub RevalidateAll()
        Dim toberemovedservercontext As New List(Of Short)
        Dim toberemoveddeviceid As New List(Of Short)
        Dim tobeadjustedservercontext As New List(Of Short)
        Dim tobeadjusteddeviceid As New List(Of Short)
        Dim tobeadjustedpriority As New List(Of Integer)
        For Each servercontext As Short In autolocks.Keys
            For Each deviceid As Short In autolocks.Item(servercontext).Keys
                Dim priority As Integer = validatedevicecore2(servercontext, deviceid)
                If priority = 0 Then
                    toberemovedservercontext.Add(servercontext)
                    toberemoveddeviceid.Add(deviceid)
                Else
                    tobeadjustedservercontext.Add(servercontext)
                    tobeadjusteddeviceid.Add(deviceid)
                    tobeadjustedpriority.Add(priority)
                End If
            Next
        Next
        For ctr1 As Integer = 0 To toberemovedservercontext.Count - 1
            RemoveDevice(toberemovedservercontext.Item(ctr1), toberemoveddeviceid.Item(ctr1))
        Next
        ' Adjustments run after removals. The two lists hold different pairs, so every adjusted
        ' key is still present.
        For ctr1 As Integer = 0 To tobeadjustedservercontext.Count - 1
            autolocks.Item(tobeadjustedservercontext.Item(ctr1)).Item(tobeadjusteddeviceid.Item(ctr1)) = tobeadjustedpriority.Item(ctr1)
        Next
    End Sub
    ''' <summary>
    ''' Returns 0 when the server is missing or offline, the device row is missing or has ptz = 0,
    ''' PTZ permission is denied, or no lock is held by this user. Otherwise it returns the user's
    ''' PTZ priority for the camera.
    ''' </summary>
    Private Function validatedevicecore2(ByVal servercontext As Short, ByVal deviceid As Short) As Integer
        If admincontext.servers(servercontext) Is Nothing Then Return 0
        If Not admincontext.servers(servercontext).online Then Return 0
        Dim rowsdevice() As cServerDataSet.DEVICESRow = admincontext.servers(servercontext).serverdataset.DEVICES.Select("id=" & atscomm.cConvert.ToString(deviceid))
        ' UBound of -1 means Select found no matching row.
        If UBound(rowsdevice) = -1 OrElse rowsdevice(0).ptz = 0 Then Return 0
        If Not admincontext.security.GetCameraPermission(servercontext, deviceid, mSecurityCommon.CameraPermissions.CAMERA_PERMISSION_PTZ) Then Return 0
        If Not admincontext.servers(servercontext).ptzlocks.ContainsKey(deviceid) Then
            Return 0
        Else
            ' The lock owner stored in the server's ptzlocks must equal this user's internal id.
            If admincontext.servers(servercontext).ptzlocks.Item(deviceid) <> admincontext.userinternalid2 Then Return 0
            Return admincontext.security.GetCameraPTZPriority(servercontext, deviceid)
        End If
    End Function
    Private Sub sendtimertickhandler(ByVal sender As Object, ByVal e As System.EventArgs)
        sendptznoops()
    End Sub
    Private Sub sendptznoops()
        ' The timer is stopped while commands go out and restarted at the end, which resets its
        ' interval.
        sendtimer.Enabled = False
        ' This is a six-slot array reused for every device: command, subcommand, device id, user
        ' id, internal user id and priority.
        Dim cmd(5) As String
        cmd(0) = "ptz"
        cmd(1) = "noop"
        For Each servercontext As Short In autolocks.Keys
            For Each deviceid As Short In autolocks.Item(servercontext).Keys
                cmd(2) = atscomm.cConvert.ToString(deviceid)
                cmd(3) = atscomm.cConvert.ToString(admincontext.userid)
                cmd(4) = atscomm.cConvert.ToString(admincontext.userinternalid2)
                cmd(5) = atscomm.cConvert.ToString(autolocks.Item(servercontext).Item(deviceid))
                admincontext.servercommanders(servercontext).SendCommand(cmd, 0, 0, False, False)
            Next
        Next
        sendtimer.Enabled = True
    End Sub
End Class
