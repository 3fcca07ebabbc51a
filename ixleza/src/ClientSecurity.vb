' Answers access questions for the logged-in user: which common features they may use, and, per
' server and camera, which rights, PTZ and talk priorities, protect level and record limit apply.
' Global values come from the public fields, which the caller fills; globalpermission is a string
' of one-character flags read by position. Per-camera values come from each server dataset's
' RESTRICTIONS table. That table is keyed by the user's group when GetMyGroupRow finds one, and
' otherwise by the user. The single-camera queries share one order: a missing server, then global
' values when the principal has no rows, then the device's own row, where a missing row means a
' denial or a fixed fallback.
Imports atscommon
Imports atscommon.SecurityCommon
Imports atscomm
Imports System.Text

''' <summary>
''' Nothing is cached between calls; every method reads the admin and server datasets again, so
''' results follow their current contents.
''' </summary>
Public Class ClientSecurity
    ''' <summary>
    ''' One flag per character position, granted when the character converts to 1.
    ''' GetCommonPermission and the one-argument getcamerapermissioncore read its Length without a
    ''' null check, so it must be assigned before either is called.
    ''' </summary>
    Public globalpermission As String
    ''' <summary>
    ''' Returned by GetCameraPTZPriority when the principal has no RESTRICTIONS rows on that server.
    ''' </summary>
    Public globalpriorityptz As Integer
    ''' <summary>
    ''' Fallback for GetCameraRecordLimit, and the limit paired with device 0 in
    ''' GetCameraRecordLimits, when the principal has no rows.
    ''' </summary>
    Public globalrecordlimit As Integer
    ''' <summary>
    ''' Returned by GetCameraTalkPriority when the principal has no rows on the server.
    ''' </summary>
    Public globalprioritytalk As Integer
    ''' <summary>
    ''' Returned by GetCameraProtectLevel when the principal has no rows on the server.
    ''' </summary>
    Public globalprotectlevel As Integer

    ''' <summary>
    ''' Supplies the current user's ids, the active dynamic group, the dual user, the admin dataset
    ''' and the server contexts indexed by servercontext.
    ''' </summary>
    Private admincontext As MasterAdminContext

    Public Sub New(ByVal context As MasterAdminContext)
        admincontext = context
    End Sub

    ''' <summary>
    ''' Resolves the USERGROUP row for a user, using the current user when userid is 0. Nothing
    ''' comes back for an unknown user, a group id of 0 or a missing group row. Callers treat
    ''' Nothing as "no group" and filter restrictions by the user's own ids instead.
    ''' </summary>
    Public Function GetMyGroupRow(Optional ByVal userid As Integer = 0) As atscommon.MainAdministratorDataSet.USERGROUPRow
        If userid = 0 Then userid = admincontext.userid
        ' Decides below whether the context's dynamic group can be used.
        Dim ismyself As Boolean = userid = admincontext.userid

        Dim rows() As MainAdministratorDataSet.USERSRow = admincontext.admindataset.USERS.Select("id=" & Converter.ToString(userid))
        If UBound(rows) = -1 Then Return Nothing

        Dim groupid As Integer
        'Dynamic groups?
        If rows(0).dynamicgroupids <> "EMPTY" Then
            ' A user with dynamic groups (dynamicgroupids other than "EMPTY") resolves only
            ' through the context's dynamicgroupid, which belongs to the current user. Any other
            ' user gets 0 and so Nothing.
            groupid = If(ismyself, admincontext.dynamicgroupid, 0)
        Else
            groupid = rows(0).groupid
        End If
        If groupid = 0 Then Return Nothing

        Dim rowsgroup() As MainAdministratorDataSet.USERGROUPRow = admincontext.admindataset.USERGROUP.Select("id=" & Converter.ToString(groupid))
        ' Select returns an empty array when no group has that id, and UBound is then -1.
        Return If(UBound(rowsgroup) > -1, rowsgroup(0), Nothing)
    End Function

    ''' <summary>
    ''' Maps a common permission to its position in globalpermission and returns whether that
    ''' character converts to 1. supported tells whether the string reaches that position; if it
    ''' does not, the permission's default is returned. Among the listed cases that default is True
    ''' only for scan_paths. Example: with a 20-character string, scan_paths (position 19) is read
    ''' from the string. problem_reporting_enable (position 21) returns False with supported False.
    ''' </summary>
    Public Function GetCommonPermission(ByVal permission As CommonPermissions, Optional ByRef supported As Boolean = True) As Boolean
        Dim length As Integer = globalpermission.Length
        Dim index As Integer
        Dim defaultvalue As Boolean
        Select Case permission
            Case CommonPermissions.global_view_manager
                index = 2
            Case CommonPermissions.allow_export
                index = 10
            Case CommonPermissions.allow_print_on_screen
                index = 11
            Case CommonPermissions.allow_free_print
                index = 12
            Case CommonPermissions.select_ptz_talk_channels
                index = 14
            Case CommonPermissions.select_ptz_talk_pool_speakers
                index = 15
            Case CommonPermissions.allow_video_wall_control
                index = 18
            Case CommonPermissions.scan_paths
                defaultvalue = True
                index = 19
            Case CommonPermissions.problem_reporting_enable
                defaultvalue = False
                index = 21
            Case CommonPermissions.problem_reporting_show_all
                defaultvalue = False
                index = 25
            Case CommonPermissions.emailing_enable
                defaultvalue = False
                index = 26
            Case CommonPermissions.control_driver_settings
                defaultvalue = False
                index = 31
            Case CommonPermissions.select_visual_transition_types
                defaultvalue = False
                index = 33
            Case CommonPermissions.adjust_account_settings
                defaultvalue = False
                index = 34
            Case CommonPermissions.allow_live_video_selection
                defaultvalue = False
                index = 35
            Case CommonPermissions.allow_manualrecord_selection
                defaultvalue = False
                index = 37
            Case CommonPermissions.fisheye_persistent_user_view
                defaultvalue = False
                index = 38
        End Select

        ' The length check keeps Substring in range, so a short string never throws; it only
        ' reports the permission as unsupported.
        If index < length Then
            supported = True
            Return Converter.ToInteger(globalpermission.Substring(index, 1)) = 1
        End If

        supported = False
        Return defaultvalue
    End Function

    ''' <summary>
    ''' Decides one camera right for the current user on a server. A missing server denies. Group
    ''' fisheye bits can deny before any table lookup. After that, no RESTRICTIONS rows for the
    ''' principal means the global string decides. Rows present but none for this device denies. A
    ''' device row is read with the per-camera rights layout.
    ''' </summary>
    Public Function GetCameraPermission(ByVal servercontext As Short, ByVal deviceid As Short, ByVal permission As CameraPermissions) As Boolean
        Dim filter As String
        Dim blockfisheye As Boolean

        If admincontext.servers(servercontext) Is Nothing Then Return False

        Dim ourgrouprow As MainAdministratorDataSet.USERGROUPRow = GetMyGroupRow()

        If ourgrouprow IsNot Nothing Then
            Select Case ourgrouprow.eyes
                Case Is > 0
                    ' eyes is a bit set: bit 0 restricts fisheye 0 and bit 1 restricts fisheye 1.
                    ' The shift binds tighter than And, so bit 1 is isolated. Example: eyes = 2
                    ' gives fisheyezero False and fisheyeone True, so only a request for
                    ' restricted_fisheye_1 is blocked.
                    Dim fisheyezero As Boolean = ourgrouprow.eyes And 1
                    Dim fisheyeone As Boolean = ourgrouprow.eyes >> 1 And 1
                    ' A block denies only while dualuserid is 0. With a dual user set, the normal
                    ' restriction lookup below still decides.
                    If (fisheyezero AndAlso permission = CameraPermissions.restricted_fisheye_0) OrElse (fisheyeone AndAlso permission = CameraPermissions.restricted_fisheye_1) Then blockfisheye = True

                    'Block all fisheye cameras in set
                    If blockfisheye AndAlso admincontext.dualuserid = 0 Then Return False
            End Select
        End If

        If ourgrouprow IsNot Nothing Then
            ' Group rows are matched by the group's internalid and its id plus 1000000 in the
            ' userid column; group 12, for example, matches userid=1000012.
            filter = "userinternalid=" & Converter.ToString(ourgrouprow.internalid) & " AND userid=" & Converter.ToString(ourgrouprow.id + 1000000)
        Else
            ' Without a group, the user's own rows are matched by userinternalid2 and userid.
            filter = "userinternalid=" & Converter.ToString(admincontext.userinternalid2) & " AND userid=" & Converter.ToString(admincontext.userid)
        End If

        Dim rows() As MainServerDataSet.RESTRICTIONSRow = admincontext.servers(servercontext).serverdataset.RESTRICTIONS.Select(filter)
        ' No rows for this principal on the server means it is unrestricted there, so the global
        ' string applies.
        If rows.Length = 0 Then Return getcamerapermissioncore(permission)

        ' The device clause is appended to the same principal filter, so the second query sees
        ' only this principal's row for the device.
        filter &= " AND deviceid=" & Converter.ToString(deviceid)

        rows = admincontext.servers(servercontext).serverdataset.RESTRICTIONS.Select(filter)
        ' Once the principal has any rows, a device without its own row is refused.
        If rows.Length = 0 Then Return False
        Return getcamerapermissioncore(permission, rows(0).rights)
    End Function

    ''' <summary>
    ''' Returns the PTZ priority for a camera using GetCameraPermission's lookup order but without
    ''' the fisheye check. It returns 1 for a missing server, globalpriorityptz when the principal
    ''' has no rows, 1 when other devices have rows but this one does not, and otherwise the row's
    ''' ptzpriority.
    ''' </summary>
    Public Function GetCameraPTZPriority(ByVal servercontext As Short, ByVal deviceid As Short) As Integer
        If admincontext.servers(servercontext) Is Nothing Then Return 1

        Dim filter As String
        Dim ourgrouprow As MainAdministratorDataSet.USERGROUPRow = GetMyGroupRow()
        If ourgrouprow IsNot Nothing Then
            filter = "userinternalid=" & Converter.ToString(ourgrouprow.internalid) & " AND userid=" & Converter.ToString(ourgrouprow.id + 1000000)
        Else
            filter = "userinternalid=" & Converter.ToString(admincontext.userinternalid2) & " AND userid=" & Converter.ToString(admincontext.userid)
        End If

        Dim rows() As MainServerDataSet.RESTRICTIONSRow = admincontext.servers(servercontext).serverdataset.RESTRICTIONS.Select(filter)
        If rows.Length = 0 Then Return globalpriorityptz

        filter &= " AND deviceid=" & Converter.ToString(deviceid)

        rows = admincontext.servers(servercontext).serverdataset.RESTRICTIONS.Select(filter)
        If rows.Length = 0 Then Return 1
        Return rows(0).ptzpriority
    End Function

    ''' <summary>
    ''' Same order as GetCameraPTZPriority, reading talkpriority with fallbacks 1 and
    ''' globalprioritytalk.
    ''' </summary>
    Public Function GetCameraTalkPriority(ByVal servercontext As Short, ByVal deviceid As Short) As Integer
        If admincontext.servers(servercontext) Is Nothing Then Return 1

        Dim filter As String
        Dim ourgrouprow As MainAdministratorDataSet.USERGROUPRow = GetMyGroupRow()
        If ourgrouprow IsNot Nothing Then
            filter = "userinternalid=" & Converter.ToString(ourgrouprow.internalid) & " AND userid=" & Converter.ToString(ourgrouprow.id + 1000000)
        Else
            filter = "userinternalid=" & Converter.ToString(admincontext.userinternalid2) & " AND userid=" & Converter.ToString(admincontext.userid)
        End If

        Dim rows() As MainServerDataSet.RESTRICTIONSRow = admincontext.servers(servercontext).serverdataset.RESTRICTIONS.Select(filter)
        If rows.Length = 0 Then Return globalprioritytalk

        filter &= " AND deviceid=" & Converter.ToString(deviceid)

        rows = admincontext.servers(servercontext).serverdataset.RESTRICTIONS.Select(filter)
        If rows.Length = 0 Then Return 1
        Return rows(0).talkpriority
    End Function

    ''' <summary>
    ''' Same order as GetCameraPTZPriority, reading protectlevel with fallbacks 1 and
    ''' globalprotectlevel.
    ''' </summary>
    Public Function GetCameraProtectLevel(ByVal servercontext As Short, ByVal deviceid As Short) As Integer
        If admincontext.servers(servercontext) Is Nothing Then Return 1

        Dim filter As String
        Dim ourgrouprow As MainAdministratorDataSet.USERGROUPRow = GetMyGroupRow()
        If ourgrouprow IsNot Nothing Then
            filter = "userinternalid=" & Converter.ToString(ourgrouprow.internalid) & " AND userid=" & Converter.ToString(ourgrouprow.id + 1000000)
        Else
            filter = "userinternalid=" & Converter.ToString(admincontext.userinternalid2) & " AND userid=" & Converter.ToString(admincontext.userid)
        End If

        Dim rows() As MainServerDataSet.RESTRICTIONSRow = admincontext.servers(servercontext).serverdataset.RESTRICTIONS.Select(filter)
        If rows.Length = 0 Then Return globalprotectlevel

        filter &= " AND deviceid=" & Converter.ToString(deviceid)

        rows = admincontext.servers(servercontext).serverdataset.RESTRICTIONS.Select(filter)
        If rows.Length = 0 Then Return 1
        Return rows(0).protectlevel
    End Function

    ''' <summary>
    ''' A missing or backup server gives 0 and no rows gives globalrecordlimit. Rows without this
    ''' device give -1, which keeps that case apart from the 0 of a missing server.
    ''' </summary>
    Public Function GetCameraRecordLimit(ByVal servercontext As Short, ByVal deviceid As Short) As Integer
        If admincontext.servers(servercontext) Is Nothing OrElse admincontext.servers(servercontext).backup Then Return 0

        Dim filter As String
        Dim ourgrouprow As MainAdministratorDataSet.USERGROUPRow = GetMyGroupRow()
        If ourgrouprow IsNot Nothing Then
            filter = "userinternalid=" & Converter.ToString(ourgrouprow.internalid) & " AND userid=" & Converter.ToString(ourgrouprow.id + 1000000)
        Else
            filter = "userinternalid=" & Converter.ToString(admincontext.userinternalid2) & " AND userid=" & Converter.ToString(admincontext.userid)
        End If

        Dim rows() As MainServerDataSet.RESTRICTIONSRow = admincontext.servers(servercontext).serverdataset.RESTRICTIONS.Select(filter)
        If rows.Length = 0 Then Return globalrecordlimit

        filter &= " AND deviceid=" & Converter.ToString(deviceid)

        rows = admincontext.servers(servercontext).serverdataset.RESTRICTIONS.Select(filter)
        If rows.Length = 0 Then Return -1
        Return rows(0).recordlimit
    End Function

    ''' <summary>
    ''' Joins "deviceid:limit" pairs with commas for every row of the principal, in the order Select
    ''' returns them. Example: rows for devices 3 and 5 with limits 10 and 20 give "3:10,5:20". A
    ''' missing or backup server gives "0:0", and no rows give device 0 paired with
    ''' globalrecordlimit.
    ''' </summary>
    Public Function GetCameraRecordLimits(ByVal servercontext As Short) As String
        If admincontext.servers(servercontext) Is Nothing OrElse admincontext.servers(servercontext).backup Then Return "0:0"

        Dim filter As String
        Dim ourgrouprow As MainAdministratorDataSet.USERGROUPRow = GetMyGroupRow()
        If ourgrouprow IsNot Nothing Then
            filter = "userinternalid=" & Converter.ToString(ourgrouprow.internalid) & " AND userid=" & Converter.ToString(ourgrouprow.id + 1000000)
        Else
            filter = "userinternalid=" & Converter.ToString(admincontext.userinternalid2) & " AND userid=" & Converter.ToString(admincontext.userid)
        End If

        Dim rows() As MainServerDataSet.RESTRICTIONSRow = admincontext.servers(servercontext).serverdataset.RESTRICTIONS.Select(filter)
        Dim m As New StringBuilder
        If rows.Length = 0 Then Return "0:" & Converter.ToString(globalrecordlimit)

        For k = 0 To rows.Length - 1
            m.Append(Converter.ToString(rows(k).deviceid) & ":" & Converter.ToString(rows(k).recordlimit) & ",")
        Next
        ' Drops the trailing comma. rows is non-empty here, so at least one pair was appended.
        m.Length -= 1
        Return m.ToString
    End Function

    ''' <summary>
    ''' Collects, as keys with Nothing values, the devices on which the current user holds every
    ''' permission in requiredpermissions. A lone key 0 means no camera qualifies. An empty
    ''' dictionary means the principal has no rows and the global string grants every required
    ''' permission. Any other content lists the qualifying device ids. GetRestrictionString gives
    ''' the same answer as text.
    ''' </summary>
    Public Function GetRestrictionDictionary(ByVal servercontext As Short, ByVal ParamArray requiredpermissions() As atscommon.SecurityCommon.CameraPermissions) As Dictionary(Of Short, Object)
        Dim m As New Dictionary(Of Short, Object)
        Dim filter As String

        If admincontext.servers(servercontext) Is Nothing Then
            m.Add(0, Nothing)
            Return m
        End If

        ' Before the server has had data once, nothing is granted. This keeps a still-empty table
        ' from being read as an unrestricted principal.
        If Not admincontext.servers(servercontext).hasdataonce Then
            m.Add(0, Nothing)
            Return m
        End If

        Dim ourgrouprow As atscommon.MainAdministratorDataSet.USERGROUPRow = GetMyGroupRow()

        If ourgrouprow IsNot Nothing Then
            Select Case ourgrouprow.eyes
                Case Is > 0
                    'Block all fisheye cameras in set
                    Dim fisheyezero As Boolean = ourgrouprow.eyes And 1
                    Dim fisheyeone As Boolean = ourgrouprow.eyes >> 1 And 1
                    ' The block applies when a required permission is a restricted fisheye flag
                    ' whose group bit is set, and only while dualuserid is 0, as in
                    ' GetCameraPermission.
                    If (fisheyezero AndAlso requiredpermissions.FindIndex(Function(p As CameraPermissions) p = CameraPermissions.restricted_fisheye_0) > -1) OrElse (fisheyeone AndAlso requiredpermissions.FindIndex(Function(p As CameraPermissions) p = CameraPermissions.restricted_fisheye_1) > -1) Then
                        If admincontext.dualuserid = 0 Then
                            m.Add(0, Nothing)
                            Return m
                        End If
                    End If
            End Select
        End If

        If ourgrouprow IsNot Nothing Then
            filter = "userinternalid=" & Converter.ToString(ourgrouprow.internalid) & " AND userid=" & Converter.ToString(ourgrouprow.id + 1000000)
        Else
            filter = "userinternalid=" & Converter.ToString(admincontext.userinternalid2) & " AND userid=" & Converter.ToString(admincontext.userid)
        End If

        ' Sorting by deviceid makes qualifying devices come out in ascending order.
        Dim rows() As MainServerDataSet.RESTRICTIONSRow = admincontext.servers(servercontext).serverdataset.RESTRICTIONS.Select(filter, "deviceid")

        ' With no required permissions hasrights stays True. No rows then gives an empty
        ' dictionary, and rows give every listed device.
        If rows.Length = 0 Then
            Dim hasrights As Boolean = True

            For k = 0 To requiredpermissions.Length - 1
                If Not getcamerapermissioncore(requiredpermissions(k)) Then
                    hasrights = False
                    Exit For
                End If
            Next

            If Not hasrights Then m.Add(0, Nothing)
        Else
            Dim rstring As String
            For i = 0 To rows.Length - 1
                rstring = rows(i).rights

                Dim hasrights As Boolean = True
                For j = 0 To requiredpermissions.Length - 1
                    If Not getcamerapermissioncore(requiredpermissions(j), rstring) Then
                        hasrights = False
                        Exit For
                    End If
                Next

                ' Dictionary.Add throws ArgumentException if the principal has two rows with the
                ' same deviceid.
                If hasrights Then m.Add(rows(i).deviceid, Nothing)
            Next
            ' When no row passes, key 0 marks "nothing allowed", the same marker as the early
            ' returns.
            If m.Count = 0 Then m.Add(0, Nothing)
        End If

        Return m
    End Function

    ''' <summary>
    ''' Text form of GetRestrictionDictionary. "0" means nothing qualifies: a missing server, no
    ''' data yet, a fisheye block, or no row passing. "ALL" means the principal has no rows and the
    ''' global string grants every required permission. Anything else is a comma-separated list of
    ''' device ids in ascending order. Example: rows for devices 2, 4 and 7, where only 4 lacks a
    ''' required right, give "2,7".
    ''' </summary>
    Public Function GetRestrictionString(ByVal servercontext As Short, ByVal ParamArray requiredpermissions() As atscommon.SecurityCommon.CameraPermissions) As String
        Dim filter As String
        If admincontext.servers(servercontext) Is Nothing Then Return "0"

        If Not admincontext.servers(servercontext).hasdataonce Then Return "0"

        Dim ourgrouprow As atscommon.MainAdministratorDataSet.USERGROUPRow = GetMyGroupRow()

        If ourgrouprow IsNot Nothing Then
            Select Case ourgrouprow.eyes
                Case Is > 0
                    'Block all fisheye cameras in set
                    Dim fisheyezero As Boolean = ourgrouprow.eyes And 1
                    Dim fisheyeone As Boolean = ourgrouprow.eyes >> 1 And 1
                    If (fisheyezero AndAlso requiredpermissions.FindIndex(Function(p As CameraPermissions) p = CameraPermissions.restricted_fisheye_0) > -1) OrElse (fisheyeone AndAlso requiredpermissions.FindIndex(Function(p As CameraPermissions) p = CameraPermissions.restricted_fisheye_1) > -1) Then
                        If admincontext.dualuserid = 0 Then
                            Return "0"
                        End If
                    End If
            End Select
        End If

        If ourgrouprow IsNot Nothing Then
            filter = "userinternalid=" & Converter.ToString(ourgrouprow.internalid) & " AND userid=" & Converter.ToString(ourgrouprow.id + 1000000)
        Else
            filter = "userinternalid=" & Converter.ToString(admincontext.userinternalid2) & " AND userid=" & Converter.ToString(admincontext.userid)
        End If

        Dim rows() As MainServerDataSet.RESTRICTIONSRow = admincontext.servers(servercontext).serverdataset.RESTRICTIONS.Select(filter, "deviceid")

        If rows.Length = 0 Then
            Dim hasrights As Boolean = True

            For k = 0 To requiredpermissions.Length - 1
                If Not getcamerapermissioncore(requiredpermissions(k)) Then
                    hasrights = False
                    Exit For
                End If
            Next

            Return If(hasrights, "ALL", "0")
        End If

        Dim rstring As String
        Dim m As New StringBuilder
        For i = 0 To rows.Length - 1
            rstring = rows(i).rights

            Dim hasrights As Boolean = True
            For j = 0 To requiredpermissions.Length - 1
                If Not getcamerapermissioncore(requiredpermissions(j), rstring) Then
                    hasrights = False
                    Exit For
                End If
            Next

            If hasrights Then
                m.Append(Converter.ToString(rows(i).deviceid) & ",")
            End If
        Next
        ' Trims the trailing comma only when a device was appended; an empty builder then maps to
        ' "0".
        If m.Length > 0 Then m.Length -= 1
        If m.Length = 0 Then Return "0"
        Return m.ToString
    End Function

    ''' <summary>
    ''' Reads a camera right from globalpermission using the global layout. Its positions differ
    ''' from the per-camera rights layout below; allow_live_video_on_alarm, for example, is position
    ''' 3 here and 2 there. Every default in this method is False.
    ''' </summary>
    Private Function getcamerapermissioncore(ByVal permission As CameraPermissions) As Boolean
        Dim length As Integer = globalpermission.Length
        Dim index As Integer
        Dim defaultvalue As Boolean
        Select Case permission
            Case CameraPermissions.allow_live_video_live
                index = 0
            Case CameraPermissions.allow_live_video_playback
                index = 1
            Case CameraPermissions.allow_live_video_on_alarm
                index = 3
            Case CameraPermissions.allow_live_video_taking_over
                index = 4
            Case CameraPermissions.allow_live_video_control
                index = 5
            Case CameraPermissions.allow_live_video_talk
                index = 9
            Case CameraPermissions.allow_live_video_reporting
                index = 13
            Case CameraPermissions.restricted_fisheye_0
                index = 7
            Case CameraPermissions.restricted_fisheye_1
                index = 8
            Case CameraPermissions.listen_to_speakers
                index = 17
            Case CameraPermissions.skip_speed
                index = 22
                ' A string too short for skip_speed uses the taking-over flag at position 4. If
                ' the string is shorter still, the default False is returned.
                If index >= length Then index = 4
            Case CameraPermissions.configure_backup
                defaultvalue = False
                index = 23
            Case CameraPermissions.configure_backup_subset
                defaultvalue = False
                index = 24
            Case CameraPermissions.allow_download
                index = 27
                ' allow_download falls back to the live flag at position 0.
                If index >= length Then index = 0
            Case CameraPermissions.allow_remote_backup
                defaultvalue = False
                index = 28
            Case CameraPermissions.ptz_priority
                index = 29
                ' ptz_priority falls back to position 7, the slot read for restricted_fisheye_0.
                If index >= length Then index = 7
            Case CameraPermissions.talk_priority
                index = 30
                ' talk_priority falls back to the live flag at position 0.
                If index >= length Then index = 0
            Case CameraPermissions.allow_live_video_flash
                defaultvalue = False
                index = 32
            Case CameraPermissions.allow_manual_recording
                defaultvalue = False
                index = 36
        End Select

        If index < length Then Return Converter.ToInteger(globalpermission.Substring(index, 1)) = 1

        Return defaultvalue
    End Function

    ''' <summary>
    ''' Same lookup on one RESTRICTIONS row's rights string, using the per-camera layout. Its
    ''' fallbacks point at the same rights as the global version: taking-over for skip_speed, live
    ''' for allow_download and talk_priority, and the restricted_fisheye_0 slot for ptz_priority.
    ''' </summary>
    Private Function getcamerapermissioncore(ByVal permission As CameraPermissions, ByVal permissions As String) As Boolean
        Dim length As Integer = permissions.Length
        Dim index As Integer
        Dim defaultvalue As Boolean
        Select Case permission
            Case CameraPermissions.allow_live_video_live
                index = 0
            Case CameraPermissions.allow_live_video_playback
                index = 1
            Case CameraPermissions.allow_live_video_on_alarm
                index = 2
            Case CameraPermissions.allow_live_video_taking_over
                index = 3
            Case CameraPermissions.allow_live_video_control
                index = 4
            Case CameraPermissions.allow_live_video_talk
                index = 7
            Case CameraPermissions.allow_live_video_reporting
                index = 8
            Case CameraPermissions.restricted_fisheye_0
                index = 5
            Case CameraPermissions.restricted_fisheye_1
                index = 6
            Case CameraPermissions.listen_to_speakers
                index = 9
            Case CameraPermissions.skip_speed
                index = 10
                ' Position 3 holds the taking-over flag in this layout.
                If index >= length Then index = 3
            Case CameraPermissions.configure_backup
                defaultvalue = False
                index = 11
            Case CameraPermissions.configure_backup_subset
                defaultvalue = False
                index = 12
            Case CameraPermissions.allow_download
                index = 13
                If index >= length Then index = 0
            Case CameraPermissions.allow_remote_backup
                defaultvalue = False
                index = 14
            Case CameraPermissions.ptz_priority
                index = 15
                ' Position 5 is the restricted_fisheye_0 slot in this layout.
                If index >= length Then index = 5
            Case CameraPermissions.talk_priority
                index = 16
                If index >= length Then index = 0
            Case CameraPermissions.allow_live_video_flash
                defaultvalue = False
                index = 17
            Case CameraPermissions.allow_manual_recording
                defaultvalue = False
                index = 18
        End Select

        ' Positions beyond the rights string return False, since no case here sets a True default.
        If index < length Then Return Converter.ToInteger(permissions.Substring(index, 1)) = 1

        Return defaultvalue
    End Function
End Class
