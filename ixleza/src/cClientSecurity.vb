' Answers permission and priority questions for the logged-in user from two kinds of digit
' strings: the public global fields, which callers fill in, and the rights column of RESTRICTIONS
' rows in each server's dataset. GetMyGroupRow picks the user's group. Every per-camera method
' then builds the same RESTRICTIONS filter, either from that group (its id offset by 1000000) or,
' with no group, from the user's own ids. When no row matches that filter, the user counts as
' unrestricted on that server and the global values decide; once any row matches, only cameras
' with their own row are granted. globalpermission must be assigned before any permission call,
' since its Length is always read.
Imports atscommon.mSecurityCommon
Imports atscommon
Imports atscomm
Imports System.Text

Public Class cClientSecurity

    ''' <summary>
    ''' Supplies the admin dataset, the user identifiers and the per-server objects that every
    ''' lookup below reads; it is set only in the constructor.
    ''' </summary>
    Dim admincontext As MasterAdminContext
    ''' <summary>
    ''' Digit string with one character per permission position; a position is granted only when its
    ''' character converts to 1. Positions here differ from those in a RESTRICTIONS rights string,
    ''' as the two getcamerapermissioncore overloads show.
    ''' </summary>
    Public globalpermission As String
    ''' <summary>
    ''' These fallback values are returned by the per-camera priority, record-limit and
    ''' protect-level methods when the user has no RESTRICTIONS rows on that server.
    ''' </summary>
    Public globalpriorityptz As Integer
    Public globalrecordlimit As Integer
    Public globalprioritytalk As Integer
    Public globalprotectlevel As Integer

    Public Sub New(context As MasterAdminContext)
        Me.admincontext = context
    End Sub

    ''' <summary>
    ''' Returns the USERGROUP row for the current user, or Nothing when the user row, a non-zero
    ''' group id or the group row is missing.
    ''' </summary>
    Public Function GetMyGroupRow() As cAdministratorDataSet.USERGROUPRow
        Dim thegroupid As Integer

        Dim myrows = DirectCast(admincontext.admindataset.USERS.Select("id=" + cConvert.ToString(admincontext.userid) + ""), cAdministratorDataSet.USERSRow())
        If UBound(myrows) = -1 Then Return Nothing
        ' Any dynamicgroupids value other than the literal EMPTY means the group comes from the
        ' context's dynamicgroupid instead of the stored groupid.
        If myrows(0).dynamicgroupids <> "EMPTY" Then
            thegroupid = admincontext.dynamicgroupid
        Else
            thegroupid = myrows(0).groupid
        End If


        ' Group id 0 counts as no group, so callers fall back to the user's own restriction key.
        If thegroupid = 0 Then Return Nothing

        Dim grouprows = DirectCast(admincontext.admindataset.USERGROUP.Select("id=" + cConvert.ToString(thegroupid)), cAdministratorDataSet.USERGROUPRow())
        If UBound(grouprows) > -1 Then Return grouprows(0)
        Return Nothing
    End Function
    ''' <summary>
    ''' Reads a client-wide permission from globalpermission. supported reports whether the string
    ''' is long enough to hold that position; when it is not, the per-case default is returned,
    ''' which is True only for supervisorloginrequired and lockmultiplemonitors. Example: with a
    ''' 20-character string, showpinboard (index 25) sets supported False and returns False, while
    ''' viewfullsettings (index 18) returns whether character 18 converts to 1.
    ''' </summary>
    Public Function GetCommonPermission(ByVal permission As CommonPermissions, Optional ByRef supported As Boolean = True) As Boolean
        Dim index As Integer
        Dim defaultvalue As Boolean

        Dim count As Integer = Me.globalpermission.Length

        ' A permission not named below leaves index at 0, so the first character is read for it.
        Select Case permission
            Case CommonPermissions.videoplayback
                index = 2

            Case CommonPermissions.controlExecutable
                index = 10

            Case CommonPermissions.controlPeliproRecordingServer
                index = 11

            Case CommonPermissions.controlGuillemot
                index = 12


            Case CommonPermissions.adjustWindows
                index = 14

            Case CommonPermissions.controlPeliproGenlock
                index = 15

            Case CommonPermissions.drawPeliproGenlock
                index = 16

            Case CommonPermissions.viewfullsettings
                index = 18


            'determine default if not in permissions
            Case CommonPermissions.supervisorloginrequired
                defaultvalue = True
                index = 19
            Case CommonPermissions.lockmultiplemonitors
                defaultvalue = True
                index = 20

            Case CommonPermissions.morePTZMessages
                defaultvalue = False
                index = 21
            Case CommonPermissions.showpinboard
                defaultvalue = False
                index = 25
            Case CommonPermissions.setAgentStatusInClient
                defaultvalue = False
                index = 26
            Case CommonPermissions.canEditBookmark
                defaultvalue = False
                index = 31
            Case CommonPermissions.canModifyAllUserBookmark
                defaultvalue = False
                index = 33

        End Select

        If index < count Then
            supported = True
            Return cConvert.ToInteger(globalpermission.Substring(index, 1), True) = 1
        End If

        supported = False
        Return defaultvalue

    End Function

    ''' <summary>
    ''' Grants a camera permission in three steps: a missing server object gives False; no
    ''' RESTRICTIONS rows for the user's key gives the global answer; otherwise the camera's own row
    ''' decides, and a camera without a row is denied.
    ''' </summary>
    Public Function GetCameraPermission(ByVal servercontext As Short, ByVal deviceid As Short, ByVal permission As CameraPermissions) As Boolean
        If admincontext.servers.item(servercontext) Is Nothing Then Return False

        Dim condition As String
        Dim mygroup = GetMyGroupRow()
        If mygroup IsNot Nothing Then
            ' Group restrictions are stored under the group's id plus 1000000, which keeps them
            ' apart from individual user ids; for example, group 5 is looked up as userid 1000005.
            condition = "userinternalid=" + cConvert.ToString(mygroup.internalid) + " AND userid=" + cConvert.ToString(mygroup.id + 1000000)
        Else
            condition = "userinternalid=" + cConvert.ToString(admincontext.userinternalid2) + " AND userid=" + cConvert.ToString(admincontext.userid)
        End If

        Dim restrictions() = DirectCast(admincontext.servers(servercontext).serverdataset.RESTRICTIONS.Select(condition), cServerDataSet.RESTRICTIONSRow())
        ' This first query only checks whether the key has any rows; its result is replaced by the
        ' device-specific query below.
        If UBound(restrictions) = -1 Then Return getcamerapermissioncore(permission)
        condition = condition + " AND deviceid=" + cConvert.ToString(deviceid)
        restrictions = DirectCast(admincontext.servers(servercontext).serverdataset.RESTRICTIONS.Select(condition), cServerDataSet.RESTRICTIONSRow())
        If UBound(restrictions) = -1 Then Return False
        ' If several rows match the device, only the first row's rights are used.
        Return getcamerapermissioncore(permission, restrictions(0).rights)

    End Function
    ''' <summary>
    ''' Uses the same three-step lookup as GetCameraPermission and returns the PTZ priority: 1 for a
    ''' missing server or for an unlisted camera on a restricted server, globalpriorityptz for an
    ''' unrestricted user, and otherwise the row's ptzpriority.
    ''' </summary>
    Public Function GetCameraPTZPriority(ByVal servercontext As Short, ByVal deviceid As Short) As Integer
        If admincontext.servers.item(servercontext) Is Nothing Then Return 1

        Dim condition As String
        Dim mygroup = GetMyGroupRow()
        If mygroup IsNot Nothing Then
            condition = "userinternalid=" + cConvert.ToString(mygroup.internalid) + " AND userid=" + cConvert.ToString(mygroup.id + 1000000)
        Else
            condition = "userinternalid=" + cConvert.ToString(admincontext.userinternalid2) + " AND userid=" + cConvert.ToString(admincontext.userid)
        End If

        Dim restrictions() = DirectCast(admincontext.servers(servercontext).serverdataset.RESTRICTIONS.Select(condition), cServerDataSet.RESTRICTIONSRow())
        If UBound(restrictions) = -1 Then Return Me.globalpriorityptz
        condition = condition + " AND deviceid=" + cConvert.ToString(deviceid)
        restrictions = DirectCast(admincontext.servers(servercontext).serverdataset.RESTRICTIONS.Select(condition), cServerDataSet.RESTRICTIONSRow())
        If UBound(restrictions) = -1 Then Return 1
        Return restrictions(0).ptzpriority

    End Function
    ''' <summary>
    ''' Talk-priority counterpart of GetCameraPTZPriority, falling back to globalprioritytalk when
    ''' the user has no rows on the server.
    ''' </summary>
    Public Function GetCameraTalkPriority(ByVal servercontext As Short, ByVal deviceid As Short) As Integer
        If admincontext.servers.item(servercontext) Is Nothing Then Return 1

        Dim condition As String
        Dim mygroup = GetMyGroupRow()
        If mygroup IsNot Nothing Then
            condition = "userinternalid=" + cConvert.ToString(mygroup.internalid) + " AND userid=" + cConvert.ToString(mygroup.id + 1000000)
        Else
            condition = "userinternalid=" + cConvert.ToString(admincontext.userinternalid2) + " AND userid=" + cConvert.ToString(admincontext.userid)
        End If

        Dim restrictions() = DirectCast(admincontext.servers(servercontext).serverdataset.RESTRICTIONS.Select(condition), cServerDataSet.RESTRICTIONSRow())
        If UBound(restrictions) = -1 Then Return Me.globalprioritytalk
        condition = condition + " AND deviceid=" + cConvert.ToString(deviceid)
        restrictions = DirectCast(admincontext.servers(servercontext).serverdataset.RESTRICTIONS.Select(condition), cServerDataSet.RESTRICTIONSRow())
        If UBound(restrictions) = -1 Then Return 1
        Return restrictions(0).talkpriority

    End Function

    ''' <summary>
    ''' Protect-level counterpart of the priority lookups, falling back to globalprotectlevel; a
    ''' missing server or an unlisted camera gives 1.
    ''' </summary>
    Public Function GetCameraProtectLevel(ByVal servercontext As Short, ByVal deviceid As Short) As Integer
        If admincontext.servers.item(servercontext) Is Nothing Then Return 1

        Dim condition As String
        Dim mygroup = GetMyGroupRow()
        If mygroup IsNot Nothing Then
            condition = "userinternalid=" + cConvert.ToString(mygroup.internalid) + " AND userid=" + cConvert.ToString(mygroup.id + 1000000)
        Else
            condition = "userinternalid=" + cConvert.ToString(admincontext.userinternalid2) + " AND userid=" + cConvert.ToString(admincontext.userid)
        End If

        Dim restrictions() = DirectCast(admincontext.servers(servercontext).serverdataset.RESTRICTIONS.Select(condition), cServerDataSet.RESTRICTIONSRow())
        If UBound(restrictions) = -1 Then Return Me.globalprotectlevel
        condition = condition + " AND deviceid=" + cConvert.ToString(deviceid)
        restrictions = DirectCast(admincontext.servers(servercontext).serverdataset.RESTRICTIONS.Select(condition), cServerDataSet.RESTRICTIONSRow())
        If UBound(restrictions) = -1 Then Return 1
        Return restrictions(0).protectlevel

    End Function

    ''' <summary>
    ''' Returns a camera's record limit and reports through restrictionmode whether per-camera rows
    ''' applied. A missing or backup server gives 0 with False; no rows for the key gives
    ''' globalrecordlimit with False; rows without one for this device give -1 with True; otherwise
    ''' the row's recordlimit is returned with True.
    ''' </summary>
    Public Function GetCameraRecordLimit(ByVal servercontext As Short, ByVal deviceid As Short, ByRef restrictionmode As Boolean) As Integer
        If admincontext.servers.item(servercontext) Is Nothing OrElse admincontext.servers.item(servercontext).backup Then
            restrictionmode = False
            Return 0
        End If

        Dim condition As String
        Dim mygroup = GetMyGroupRow()
        If mygroup IsNot Nothing Then
            condition = "userinternalid=" + cConvert.ToString(mygroup.internalid) + " AND userid=" + cConvert.ToString(mygroup.id + 1000000)
        Else
            condition = "userinternalid=" + cConvert.ToString(admincontext.userinternalid2) + " AND userid=" + cConvert.ToString(admincontext.userid)
        End If

        Dim restrictions() = DirectCast(admincontext.servers(servercontext).serverdataset.RESTRICTIONS.Select(condition), cServerDataSet.RESTRICTIONSRow())
        If UBound(restrictions) = -1 Then
            restrictionmode = False
            Return Me.globalrecordlimit
        End If
        ' restrictionmode is set before the device query, so the -1 result is also reported as
        ' restricted.
        restrictionmode = True
        condition = condition + " AND deviceid=" + cConvert.ToString(deviceid)
        restrictions = DirectCast(admincontext.servers(servercontext).serverdataset.RESTRICTIONS.Select(condition), cServerDataSet.RESTRICTIONSRow())
        If UBound(restrictions) = -1 Then Return -1
        Return restrictions(0).recordlimit

    End Function

    ''' <summary>
    ''' Encodes the user's record limits on one server as comma-separated deviceid:limit pairs, with
    ''' device 0 standing for all cameras. Example: rows for device 3 with limit 10 and device 7
    ''' with limit 0 give 3:10,7:0; an unrestricted user with globalrecordlimit 30 gives 0:30; a
    ''' missing or backup server gives 0:0.
    ''' </summary>
    Public Function GetCameraRecordLimits(ByVal servercontext As Short) As String
        If admincontext.servers.item(servercontext) Is Nothing OrElse admincontext.servers.item(servercontext).backup Then
            Return "0:0"
        End If

        Dim condition As String
        Dim mygroup = GetMyGroupRow()
        If mygroup IsNot Nothing Then
            condition = "userinternalid=" + cConvert.ToString(mygroup.internalid) + " AND userid=" + cConvert.ToString(mygroup.id + 1000000)
        Else
            condition = "userinternalid=" + cConvert.ToString(admincontext.userinternalid2) + " AND userid=" + cConvert.ToString(admincontext.userid)
        End If

        Dim restrictions() = DirectCast(admincontext.servers(servercontext).serverdataset.RESTRICTIONS.Select(condition), cServerDataSet.RESTRICTIONSRow())
        Dim builder As New StringBuilder
        If UBound(restrictions) = -1 Then
            Return "0:" + cConvert.ToString(globalrecordlimit)
        End If

        ' No sort order is passed to Select here, so the pairs follow the order Select returns.
        Dim count = UBound(restrictions)
        For i = 0 To count
            builder.Append(cConvert.ToString(restrictions(i).deviceid) + ":" + cConvert.ToString(restrictions(i).recordlimit) + ",")
        Next
        ' Drops the trailing comma; the early return above guarantees that at least one pair was
        ' appended.
        builder.Length -= 1
        Return builder.ToString

    End Function

    ''' <summary>
    ''' Builds the set of device ids on which the user holds every requested permission, stored as
    ''' dictionary keys with Nothing values. An empty dictionary means all cameras qualify for an
    ''' unrestricted user. A lone key 0 means none qualify, and is also returned while the server is
    ''' missing or has not yet received data. With no requiredpermissions, an unrestricted user gets
    ''' an empty dictionary and a restricted user gets every device that has a row.
    ''' </summary>
    Public Function GetRestrictionDictionary(ByVal servercontext As Short, ByVal ParamArray requiredpermissions() As CameraPermissions) As Dictionary(Of Short, Object)
        Dim localserver As Short = servercontext + 1
        Dim dict As New Dictionary(Of Short, Object)
        Dim supported As Boolean

        If admincontext.servers.item(servercontext) Is Nothing Then
            dict.Add(0, Nothing)
            Return dict
        End If
        If Not admincontext.servers.item(servercontext).hasdataonce Then 'server is still logging in
            dict.Add(0, Nothing)
            Return dict
        End If

        Dim condition As String
        Dim mygroup = GetMyGroupRow()
        If mygroup IsNot Nothing Then
            condition = "userinternalid=" + cConvert.ToString(mygroup.internalid) + " AND userid=" + cConvert.ToString(mygroup.id + 1000000)
        Else
            condition = "userinternalid=" + cConvert.ToString(admincontext.userinternalid2) + " AND userid=" + cConvert.ToString(admincontext.userid)
        End If

        ' Sorting by deviceid adds the keys in ascending device order.
        Dim restrictions() = DirectCast(admincontext.servers(servercontext).serverdataset.RESTRICTIONS.Select(condition, "deviceid"), cServerDataSet.RESTRICTIONSRow())
        If UBound(restrictions) = -1 Then
            supported = True
            For i = 0 To UBound(requiredpermissions)
                ' The loop stops at the first missing permission, because every requested
                ' permission must be granted.
                If Not getcamerapermissioncore(requiredpermissions(i)) Then
                    supported = False
                    Exit For
                End If
            Next
            If Not supported Then dict.Add(0, Nothing)
        Else
            Dim thepermissions As String
            For i = 0 To UBound(restrictions)
                'check if user is allowed to see useful stuff
                thepermissions = restrictions(i).rights
                supported = True
                For j = 0 To UBound(requiredpermissions)
                    If Not getcamerapermissioncore(requiredpermissions(j), thepermissions) Then
                        supported = False
                        Exit For
                    End If
                Next
                If supported Then
                    dict.Add(restrictions(i).deviceid, Nothing)
                End If
            Next
            ' A restricted user whose cameras all fail the check gets key 0 rather than an empty
            ' dictionary, which would mean all cameras.
            If dict.Count = 0 Then dict.Add(0, Nothing)
        End If

        Return dict

    End Function

    ''' <summary>
    ''' String form of GetRestrictionDictionary. It returns ALL for an unrestricted user holding
    ''' every requested permission and 0 for no cameras, including a missing or not-yet-loaded
    ''' server. Otherwise it returns qualifying device ids in ascending order; for example, rows for
    ''' devices 2, 5 and 9, where only 5 lacks a permission, give 2,9.
    ''' </summary>
    Public Function GetRestrictionString(ByVal servercontext As Short, ByVal ParamArray requiredpermissions() As CameraPermissions) As String
        Dim localserver As Short = servercontext + 1
        Dim supported As Boolean

        If admincontext.servers.item(servercontext) Is Nothing Then
            Return "0"
        End If
        If Not admincontext.servers.item(servercontext).hasdataonce Then 'server is still logging in
            Return "0"
        End If

        Dim condition As String
        Dim mygroup = GetMyGroupRow()
        If mygroup IsNot Nothing Then
            condition = "userinternalid=" + cConvert.ToString(mygroup.internalid) + " AND userid=" + cConvert.ToString(mygroup.id + 1000000)
        Else
            condition = "userinternalid=" + cConvert.ToString(admincontext.userinternalid2) + " AND userid=" + cConvert.ToString(admincontext.userid)
        End If

        Dim restrictions() = DirectCast(admincontext.servers(servercontext).serverdataset.RESTRICTIONS.Select(condition, "deviceid"), cServerDataSet.RESTRICTIONSRow())
        Dim output As String
        If UBound(restrictions) = -1 Then
            supported = True
            For i = 0 To UBound(requiredpermissions)
                If Not Me.getcamerapermissioncore(requiredpermissions(i)) Then
                    supported = False
                    Exit For
                End If
            Next
            output = If(supported, "ALL", "0")
        Else
            output = ""
            Dim thepermissions As String
            For i = 0 To UBound(restrictions)
                'check if user is allowed to see useful stuff
                thepermissions = restrictions(i).rights
                supported = True
                For j = 0 To UBound(requiredpermissions)
                    If Not getcamerapermissioncore(requiredpermissions(j), thepermissions) Then
                        supported = False
                        Exit For
                    End If
                Next
                If supported Then
                    output = output + cConvert.ToString(restrictions(i).deviceid) + ","
                End If
            Next
            If output = "" Then
                output = "0"
            Else
                ' Removes the comma appended after the last id.
                output = output.TrimEnd(","c)
            End If
        End If

        Return output

    End Function

    ''' <summary>
    ''' Looks up a camera permission in globalpermission and is used when the user has no
    ''' RESTRICTIONS rows. Its positions differ from the rights-string overload; for example, ptz is
    ''' 3 here and 2 there. When the string is too short, four permissions borrow an older position:
    ''' maximumAge reads serverbookmarking, privateView and exportCropped read showvideo, and
    ''' exportWMV reads clone. For example, with a 20-character string, maximumAge's index 22
    ''' becomes 4. Other positions past the end return defaultvalue, which is False in every case.
    ''' </summary>
    Private Function getcamerapermissioncore(ByVal permission As CameraPermissions) As Boolean
        Dim index As Integer
        Dim defaultvalue As Boolean

        Dim count As Integer = Me.globalpermission.Length

        Select Case permission

            Case CameraPermissions.showvideo
                index = 0

            Case CameraPermissions.showmessages
                index = 1


            Case CameraPermissions.ptz
                index = 3

            Case CameraPermissions.serverbookmarking
                index = 4

            Case CameraPermissions.oldbookmarking
                index = 5


            Case CameraPermissions.clone
                index = 7

            Case CameraPermissions.seequadview
                index = 8


            Case CameraPermissions.eventsubscription
                index = 9
            Case CameraPermissions.alarmoutocommand
                index = 13

            Case CameraPermissions.vuemeterconfig
                index = 17

            Case CameraPermissions.recording
                defaultvalue = False
                index = 24

            Case CameraPermissions.maximumAge
                index = 22
                If index >= count Then index = 4

            Case CameraPermissions.exportJPEG
                defaultvalue = False
                index = 23

            Case CameraPermissions.privateView
                index = 27
                If index >= count Then index = 0

            Case CameraPermissions.exportRawAVI
                defaultvalue = False
                index = 28

            Case CameraPermissions.exportWMV
                index = 29
                If index >= count Then index = 7

            Case CameraPermissions.exportCropped
                index = 30
                If index >= count Then index = 0

            Case CameraPermissions.exportPlainAVI
                defaultvalue = False
                index = 32

        End Select

        If index < count Then
            Return cConvert.ToInteger(Me.globalpermission.Substring(index, 1), True) = 1
        Else
            Return defaultvalue
        End If

    End Function

    ''' <summary>
    ''' Does the same lookup against one RESTRICTIONS row's rights string, using that string's
    ''' shorter layout. When the string is too short, maximumAge falls back from 10 to 3,
    ''' privateView and exportCropped fall back to 0, and exportWMV falls back from 15 to 5, so a
    ''' 12-character string answers exportWMV from character 5. An empty string gives False for
    ''' every permission, since even a fallback index is not below a length of 0.
    ''' </summary>
    Private Function getcamerapermissioncore(ByVal permission As CameraPermissions, ByVal permissions As String) As Boolean
        Dim index As Integer
        Dim defaultvalue As Boolean

        Dim count As Integer = permissions.Length

        Select Case permission

            Case CameraPermissions.showvideo
                index = 0

            Case CameraPermissions.showmessages
                index = 1


            Case CameraPermissions.ptz
                index = 2

            Case CameraPermissions.serverbookmarking
                index = 3

            Case CameraPermissions.oldbookmarking
                index = 4


            Case CameraPermissions.clone
                index = 5

            Case CameraPermissions.seequadview
                index = 6


            Case CameraPermissions.eventsubscription
                index = 7
            Case CameraPermissions.alarmoutocommand
                index = 8

            Case CameraPermissions.vuemeterconfig
                index = 9

            Case CameraPermissions.recording
                defaultvalue = False
                index = 12

            Case CameraPermissions.maximumAge
                index = 10
                If index >= count Then index = 3

            Case CameraPermissions.exportJPEG
                defaultvalue = False
                index = 11

            Case CameraPermissions.privateView
                index = 13
                If index >= count Then index = 0

            Case CameraPermissions.exportRawAVI
                defaultvalue = False
                index = 14

            Case CameraPermissions.exportWMV
                index = 15
                If index >= count Then index = 5

            Case CameraPermissions.exportCropped
                index = 16
                If index >= count Then index = 0

            Case CameraPermissions.exportPlainAVI
                defaultvalue = False
                index = 17

        End Select

        If index < count Then
            Return cConvert.ToInteger(permissions.Substring(index, 1), True) = 1
        Else
            Return defaultvalue
        End If

    End Function
End Class
