''' <summary>
''' Rights a user may hold. Where ClientSecurity reads them from flag strings, its index tables
''' give the position of each.
''' </summary>
Public NotInheritable Class SecurityCommon
    ''' <summary>
    ''' Each member is a distinct single bit, from 1 up to 1 &lt;&lt; 19, so rights combine with Or
    ''' and are tested with And: global_view_manager Or allow_export is 3.
    ''' </summary>
    <Flags>
    Public Enum CommonPermissions
        global_view_manager = 1
        allow_export = 1 << 1
        allow_print_on_screen = 1 << 2
        allow_free_print = 1 << 3
        select_ptz_talk_channels = 1 << 4
        select_ptz_talk_pool_speakers = 1 << 5
        allow_video_wall_control = 1 << 6
        scan_paths = 1 << 7
        problem_reporting_enable = 1 << 8
        problem_reporting_show_all = 1 << 9
        emailing_enable = 1 << 10
        control_driver_settings = 1 << 11
        select_visual_transition_types = 1 << 12
        adjust_account_settings = 1 << 13
        allow_live_video_selection = 1 << 14
        allow_manualrecord_selection = 1 << 15
        fisheye_persistent_user_view = 1 << 16
        ACTION_DEVICEDETAIL = 1 << 17
        AlarmProtocol = 1 << 18
        VPMODAL = 1 << 19
    End Enum

    ''' <summary>
    ''' PTZ is the control right, allow_live_video_control.
    ''' </summary>
    <Flags>
    Public Enum CameraPermissions
        ''' <summary>
        ''' Bits run from 1 up to 1 &lt;&lt; 22, so any combination still fits in a positive
        ''' Integer.
        ''' </summary>
        allow_live_video_live = 1
        allow_live_video_playback = 1 << 1
        allow_live_video_on_alarm = 1 << 2
        allow_live_video_taking_over = 1 << 3
        allow_live_video_control = 1 << 4
        allow_live_video_talk = 1 << 5
        allow_live_video_reporting = 1 << 6
        restricted_fisheye_0 = 1 << 7
        restricted_fisheye_1 = 1 << 8
        listen_to_speakers = 1 << 9
        skip_speed = 1 << 10
        configure_backup = 1 << 11
        configure_backup_subset = 1 << 12
        allow_download = 1 << 13
        allow_remote_backup = 1 << 14
        ptz_priority = 1 << 15
        talk_priority = 1 << 16
        allow_live_video_flash = 1 << 17
        allow_manual_recording = 1 << 18
        ACTION_VISIBLE = 1 << 19
        ACTION_SEEING = 1 << 20
        AccessControl = 1 << 21
        ClosingEvents = 1 << 22
        ''' <summary>
        ''' PTZ adds no bit of its own: it has the value of allow_live_video_control, 16, so testing
        ''' either name tests the same bit.
        ''' </summary>
        PTZ = allow_live_video_control
    End Enum
End Class
