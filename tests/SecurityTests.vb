Imports atscommon
Imports atscommon.SecurityCommon

Public Class SecurityTests
    ''' <summary>
    ''' Adds a RESTRICTIONS row with one priority in all three priority columns. That is why the PTZ
    ''' priority and the protect level below read the same value.
    ''' </summary>
    Private Shared Sub restrict(ByVal server As CameraServer, ByVal internalid As Long, ByVal userid As Integer, ByVal deviceid As Integer, ByVal rights As String, ByVal priority As Integer, ByVal recordlimit As Integer)
        server.serverdataset.RESTRICTIONS.Rows.Add(internalid, userid, deviceid, rights, priority, priority, priority, recordlimit)
    End Sub

    <Fact>
    Public Sub TheGuardSeesOnlyHisListedCameraOnServerOneAndFollowsHisFlagsOnServerTwo()
        Dim security As ClientSecurity = LoginAs("guard", "guard").security
        ' Denied cases read "0" and allowed-for-all cases read "ALL". For the guard, server 0
        ' lists only camera 2.
        Assert.False(security.GetCameraPermission(0, 1, CameraPermissions.allow_live_video_live))
        Assert.True(security.GetCameraPermission(0, 2, CameraPermissions.allow_live_video_playback))
        Assert.False(security.GetCameraPermission(0, 2, CameraPermissions.PTZ))
        Assert.Equal("2", security.GetRestrictionString(0, CameraPermissions.allow_live_video_live))
        Assert.Equal("ALL", security.GetRestrictionString(1, CameraPermissions.allow_live_video_playback))
        Assert.Equal("0", security.GetRestrictionString(1, CameraPermissions.allow_live_video_live))
        Assert.False(security.GetCommonPermission(CommonPermissions.allow_export))
        ' The admin's PTZ priority for server 0 camera 1 is 10, the same value the PTZ lock
        ' revalidation sends.
        Assert.Equal(10, LoginAs("admin", "admin").security.GetCameraPTZPriority(0, 1))
    End Sub

    <Fact>
    Public Sub GlobalAndPerCameraFlagsHaveTheirOwnPositionsDefaultsAndFallbacks()
        Dim context As MasterAdminContext = LoginAs("admin", "admin")
        Dim security As ClientSecurity = context.security
        security.globalpermission = "11011"
        Dim supported As Boolean
        ' global_view_manager is covered by the string and reads False. scan_paths is not covered:
        ' supported comes back False and the answer is True.
        Assert.False(security.GetCommonPermission(CommonPermissions.global_view_manager, supported))
        Assert.True(supported)
        Assert.True(security.GetCommonPermission(CommonPermissions.scan_paths, supported))
        Assert.False(supported)
        ' With no restriction row, these flags are granted on server 1 camera 1 while ptz_priority
        ' is not.
        For Each granted In {CameraPermissions.allow_live_video_on_alarm, CameraPermissions.skip_speed, CameraPermissions.allow_download, CameraPermissions.talk_priority}
            Assert.True(security.GetCameraPermission(1, 1, granted))
        Next
        Assert.False(security.GetCameraPermission(1, 1, CameraPermissions.ptz_priority))

        ' Once a row with "101" exists, it decides: on_alarm and download stay granted, while
        ' playback and skip_speed are refused. Camera 2, which has no row, is refused, and so is
        ' server index 5.
        restrict(context.servers(1), 1001, 1, 1, "101", 4, 7)
        Assert.True(security.GetCameraPermission(1, 1, CameraPermissions.allow_live_video_on_alarm))
        Assert.False(security.GetCameraPermission(1, 1, CameraPermissions.allow_live_video_playback))
        Assert.False(security.GetCameraPermission(1, 1, CameraPermissions.skip_speed))
        Assert.True(security.GetCameraPermission(1, 1, CameraPermissions.allow_download))
        Assert.False(security.GetCameraPermission(1, 2, CameraPermissions.allow_live_video_live))
        Assert.False(security.GetCameraPermission(5, 1, CameraPermissions.allow_live_video_live))
    End Sub

    <Fact>
    Public Sub PrioritiesAndRecordLimitsComeFromTheCameraRowOrTheGlobalValues()
        Dim context As MasterAdminContext = LoginAs("admin", "admin")
        Dim security As ClientSecurity = context.security
        ' With no rows, every camera takes the global 30, listed under key 0 as "0:30". Server
        ' index 7 falls back to PTZ priority 1.
        security.globalrecordlimit = 30
        Assert.Equal(30, security.GetCameraRecordLimit(1, 1))
        Assert.Equal("0:30", security.GetCameraRecordLimits(1))
        Assert.Equal(1, security.GetCameraPTZPriority(7, 1))
        restrict(context.servers(1), 1001, 1, 1, "1", 4, 7)
        ' Camera 1 gets priority 4 and limit 7, and camera 3 gets priority 6 and limit 0. Camera 2
        ' has no row, so it gets priority 1 and limit -1 rather than the global 30. The list joins
        ' device:limit pairs for the rows only.
        restrict(context.servers(1), 1001, 1, 3, "1", 6, 0)
        Assert.Equal(4, security.GetCameraPTZPriority(1, 1))
        Assert.Equal(6, security.GetCameraTalkPriority(1, 3))
        Assert.Equal(4, security.GetCameraProtectLevel(1, 1))
        Assert.Equal(1, security.GetCameraPTZPriority(1, 2))
        Assert.Equal(7, security.GetCameraRecordLimit(1, 1))
        Assert.Equal(-1, security.GetCameraRecordLimit(1, 2))
        Assert.Equal("1:7,3:0", security.GetCameraRecordLimits(1))
        ' On a backup server, the record limit is 0 and the list collapses to "0:0".
        context.servers(1).backup = True
        Assert.Equal(0, security.GetCameraRecordLimit(1, 1))
        Assert.Equal("0:0", security.GetCameraRecordLimits(1))
    End Sub

    <Fact>
    Public Sub GroupRowsDecideAndBlockedFisheyeNeedsASecondUser()
        Dim context As MasterAdminContext = LoginAs("admin", "admin")
        Dim security As ClientSecurity = context.security
        context.admindataset.USERGROUP.Rows.Add(7, 5007L, 2)
        context.admindataset.USERS.Select().First(Function(row) row.id = 1).groupid = 7
        ' Linking user 1 to group 7 makes that row the user's group. The fisheye_1 flag is then
        ' refused, with "0" and a dictionary holding only key 0, while fisheye_0 is granted with
        ' an empty dictionary.
        Assert.Equal(7, security.GetMyGroupRow().id)
        Assert.False(security.GetCameraPermission(1, 1, CameraPermissions.restricted_fisheye_1))
        Assert.True(security.GetCameraPermission(1, 1, CameraPermissions.restricted_fisheye_0))
        Assert.Equal("0", security.GetRestrictionString(1, CameraPermissions.restricted_fisheye_1))
        Assert.Equal({0S}, security.GetRestrictionDictionary(1, CameraPermissions.restricted_fisheye_1).Keys)
        Assert.Empty(security.GetRestrictionDictionary(1, CameraPermissions.restricted_fisheye_0))
        ' Setting a second user grants fisheye_1, and the string becomes "ALL".
        context.dualuserid = 3
        Assert.True(security.GetCameraPermission(1, 1, CameraPermissions.restricted_fisheye_1))
        Assert.Equal("ALL", security.GetRestrictionString(1, CameraPermissions.restricted_fisheye_1))

        restrict(context.servers(0), 5007, 1000007, 2, "01", 3, 0)
        restrict(context.servers(0), 5007, 1000007, 1, "11", 3, 0)
        restrict(context.servers(0), 1001, 1, 2, "10", 9, 0)
        ' Only the group rows decide. The user's own "10" row for device 2, with priority 9, is
        ' ignored, so live lists device 1 alone and the PTZ priority of device 2 reads the group's
        ' 3.
        Assert.Equal("1,2", security.GetRestrictionString(0, CameraPermissions.allow_live_video_playback))
        Assert.Equal({1S}, security.GetRestrictionDictionary(0, CameraPermissions.allow_live_video_live).Keys)
        Assert.Equal("0", security.GetRestrictionString(0, CameraPermissions.allow_live_video_on_alarm))
        Assert.Equal(3, security.GetCameraPTZPriority(0, 2))
        context.servers(0).hasdataonce = False
        ' Once hasdataonce is False, the whole server reads "0".
        Assert.Equal("0", security.GetRestrictionString(0))

        context.admindataset.USERS.Select().First(Function(row) row.id = 1).dynamicgroupids = "4,7"
        ' Listing the group among dynamic groups gives no group row until dynamicgroupid picks 7.
        ' For user 2, whose list holds only 7, the expected answer is Nothing.
        Assert.Null(security.GetMyGroupRow())
        context.dynamicgroupid = 7
        Assert.Equal(7, security.GetMyGroupRow().id)
        context.admindataset.USERS.Select().First(Function(row) row.id = 2).dynamicgroupids = "7"
        Assert.Null(security.GetMyGroupRow(2))
    End Sub
End Class
