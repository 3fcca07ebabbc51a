' Keeps the PTZ locks the signed-in user holds, grouped by server context and device id, each with
' a priority, and keeps them alive by sending a "ptz noop" command for every held device.
' AddDevice and RevalidateAll pass each entry through validatedevicecore2, which returns the
' camera's PTZ priority or 0 to reject it. Adding a device sends to all held devices at once and
' arms the shared timer. Each tick then resends and rearms it. A count of held devices across all
' servers lets RemoveDevice stop the timer once nothing is left.
Imports atscomm
Imports atscomm.Converter
Imports atscommon
Imports atscommon.GridData
Imports atscommon.SecurityCommon
Imports atscommon.SecurityEnums
Imports atscommon.SecurityStructs
Public Class AutoPTZLock
    ''' <summary>
    ''' Timer interval in milliseconds, so noops go out about every 8 seconds while locks are held.
    ''' </summary>
    Private Const COMMANDINTERVAL As Integer = 8000
    Private admincontext As MasterAdminContext
    ''' <summary>
    ''' The outer key is the server context and the inner key the device id. The value is the PTZ
    ''' priority sent with each noop. Empty inner dictionaries are removed.
    ''' </summary>
    Private autolocks As New Dictionary(Of Short, Dictionary(Of Short, Integer))
    Private sendtimer As Timer
    ''' <summary>
    ''' Total devices across all inner dictionaries; when it reaches 0 the timer is stopped.
    ''' </summary>
    Private counter As Integer

    Public Sub New(context As MasterAdminContext)
        admincontext = context
        ' Starts disabled; sendptznoops enables it after its first send.
        sendtimer = New Timer() With {.Interval = COMMANDINTERVAL, .Enabled = False}
        AddHandler sendtimer.Tick, AddressOf sendtimertickhandler
    End Sub

    ''' <summary>
    ''' Unhooks and stops the timer so no further noops are sent once closed.
    ''' </summary>
    Public Sub Close()
        RemoveHandler sendtimer.Tick, AddressOf sendtimertickhandler
        sendtimer.Enabled = False
        sendtimer.Dispose()
    End Sub

    Public Sub AddDevice(servercontext As Short, deviceid As Short, priority As Integer)
        ' A result of 0 means the device fails validation, so nothing is stored or sent.
        Dim validated As Integer = validatedevicecore2(servercontext, deviceid)
        If validated = 0 Then Return
        If autolocks.ContainsKey(servercontext) = False Then
            autolocks.Add(servercontext, New Dictionary(Of Short, Integer))
        End If
        ' A device already held only gets its priority updated, and the counter stays unchanged.
        If autolocks(servercontext).ContainsKey(deviceid) = False Then
            autolocks(servercontext).Add(deviceid, priority)
            counter += 1
        Else
            autolocks(servercontext)(deviceid) = priority
        End If
        ' Sends to every held device, not only the new one, and restarts the interval.
        sendptznoops()
    End Sub

    ''' <summary>
    ''' A deviceid of 0 (the default) releases every device of that server context. Returns False
    ''' when the server or the given device isn't held.
    ''' </summary>
    Public Function RemoveDevice(servercontext As Short, Optional deviceid As Short = 0) As Boolean
        If autolocks.ContainsKey(servercontext) = False Then Return False
        If deviceid > 0 And autolocks(servercontext).ContainsKey(deviceid) = False Then Return False
        If deviceid = 0 Then
            ' The whole server's count is subtracted before clearing, so the counter keeps
            ' matching the total held.
            counter -= autolocks(servercontext).Count
            autolocks(servercontext).Clear()
        Else
            counter -= 1
            autolocks(servercontext).Remove(deviceid)
        End If
        If autolocks(servercontext).Count = 0 Then
            autolocks.Remove(servercontext)
        End If
        ' With no devices left there is nothing to keep alive, so the timer stays off until the
        ' next AddDevice.
        If counter = 0 Then
            sendtimer.Enabled = False
        End If
        Return True
    End Function

    Public Function Contains(servercontext As Short, deviceid As Short) As Boolean
        If autolocks.ContainsKey(servercontext) AndAlso autolocks(servercontext).ContainsKey(deviceid) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Re-checks every held device, dropping those that no longer validate and refreshing the
    ''' priority of the rest. Results go into parallel lists first, because removing or assigning
    ''' dictionary entries while enumerating them throws InvalidOperationException.
    ''' </summary>
    Public Sub RevalidateAll()
        Dim removeservers As New List(Of Short)
        Dim removedevices As New List(Of Short)
        Dim updateservers As New List(Of Short)
        Dim updatedevices As New List(Of Short)
        Dim updatepriorities As New List(Of Integer)
        For Each pair As KeyValuePair(Of Short, Dictionary(Of Short, Integer)) In autolocks
            For Each second As KeyValuePair(Of Short, Integer) In autolocks(pair.Key)
                Dim validatedpriority As Integer = validatedevicecore2(pair.Key, second.Key)
                If validatedpriority = 0 Then
                    removeservers.Add(pair.Key)
                    removedevices.Add(second.Key)
                Else
                    updateservers.Add(pair.Key)
                    updatedevices.Add(second.Key)
                    updatepriorities.Add(validatedpriority)
                End If
            Next
        Next
        For i = 0 To removeservers.Count - 1
            RemoveDevice(removeservers(i), removedevices(i))
        Next
        For i = 0 To updateservers.Count - 1
            ' These server entries still exist, since a still-valid device keeps its server's
            ' inner dictionary non-empty.
            autolocks(updateservers(i))(updatedevices(i)) = updatepriorities(i)
        Next
    End Sub

    ''' <summary>
    ''' Checks, in order, that the server context is loaded and online, that the device row exists
    ''' with a nonzero ptz column, that the user has PTZ permission, and that the server's lock
    ''' store names this user's internal id as holder. Any failure returns 0. Otherwise the camera's
    ''' PTZ priority is returned, so a priority of 0 also counts as a rejection.
    ''' </summary>
    Private Function validatedevicecore2(servercontext As Short, deviceid As Short) As Integer
        If admincontext.servers(servercontext) Is Nothing Then Return 0
        If admincontext.servers(servercontext).online = False Then Return 0
        Dim rows As MainServerDataSet.DEVICESRow() = admincontext.servers(servercontext).serverdataset.DEVICES.Select("id=" & Converter.ToString(deviceid))
        If rows.Length = 0 OrElse rows(0).ptz = 0 Then Return 0
        If admincontext.security.GetCameraPermission(servercontext, deviceid, CameraPermissions.PTZ) = False Then Return 0
        If admincontext.servers(servercontext).ptzlockstore.ContainsKey(deviceid) = False Then Return 0
        If admincontext.servers(servercontext).ptzlockstore(deviceid) <> admincontext.userinternalid2 Then Return 0

        Return admincontext.security.GetCameraPTZPriority(servercontext, deviceid)
    End Function
    Private Sub sendtimertickhandler(sender As Object, e As EventArgs)
        sendptznoops()
    End Sub
    Private Sub sendptznoops()
        ' Disabling before the loop and enabling after it restarts the interval, so the next tick
        ' comes a full interval after this send.
        sendtimer.Enabled = False
        Dim serverid As Short
        Dim deviceid As Short
        ' Six slots, indices 0 to 5. After the fixed verb and subverb come the device id, user id,
        ' user internal id and priority, filled in for each device.
        Dim command(5) As String
        command(0) = "ptz"
        command(1) = "noop"
        For Each pair As KeyValuePair(Of Short, Dictionary(Of Short, Integer)) In autolocks
            serverid = pair.Key
            For Each second As KeyValuePair(Of Short, Integer) In autolocks(serverid)
                deviceid = second.Key
                command(2) = Converter.ToString(deviceid)
                command(3) = Converter.ToString(admincontext.userid)
                command(4) = Converter.ToString(admincontext.userinternalid2)
                command(5) = Converter.ToString(second.Value)
                admincontext.servercommanders(serverid).SendCommand(command, 0S, 0, False, 0, Nothing)
            Next
        Next
        sendtimer.Enabled = True
    End Sub
End Class
