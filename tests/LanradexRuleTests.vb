Imports lanradex

Public Class LanradexRuleTests
    ''' <summary>
    ''' Presses Enter in the panel's second box and returns the text of the message box it shows
    ''' ("" when none).
    ''' </summary>
    Private Shared Function refusal(ByVal panel As ucLogin, ByVal first As String, ByVal second As String) As String
        ' The timer ticks on the UI thread, and only while messages are pumped, as inside a modal
        ' dialog's loop. Each tick reads the label of every visible message box and presses its
        ' first button, so a box shown by the key press is read and closed. When several boxes are
        ' seen, the last one read wins, and disposing the timer at End Using stops it.
        Dim shown As String = ""
        Find(Of atsskin.SkinTextBox)(panel, "TextBox1").Text = first
        Find(Of atsskin.SkinTextBox)(panel, "TextBox2").Text = second
        Using watcher As New Timer With {.Interval = 50}
            AddHandler watcher.Tick, Sub()
                                         For Each box As fMessageBox In Application.OpenForms.OfType(Of fMessageBox).Where(Function(f) f.Visible).ToArray
                                             shown = box.Controls.Find("messagelabel", True)(0).Text
                                             CType(box.Controls.Find("firstbutton", True)(0), Button).PerformClick()
                                         Next
                                     End Sub
            watcher.Start()
            Raise(Find(Of atsskin.SkinTextBox)(panel, "TextBox2"), "KeyDown", New KeyEventArgs(Keys.Enter))
        End Using
        Return shown
    End Function

    <Fact>
    Public Sub PasswordChangeRefusesMismatchedShortNamedWeakAndReusedPasswords()
        LoginAs("admin", "admin")
        Dim panel As New ucLogin
        Dim changed As New List(Of String)
        AddHandler panel.Password, Sub(password) changed.Add(password)
        Using form = Host(panel)
            panel.LoadHistory(New List(Of String) From {Address()})
            ' ChangePassword puts the panel into changing the password, with a minimum length of 5
            ' and the hash of the old password; the heading becomes text 3.
            panel.ChangePassword(5, 1, atscommon.HashHelper.MD5Hash("Old.pass1"))
            Assert.Equal(galvefen.GetText("ucLogin", 3), Find(Of Label)(panel, "Label1").Text)
            ' Each refusal shows its own text: entries that differ give 6, and "A.1b", four
            ' characters against the minimum of 5, gives 5 with <n> replaced by 5.
            Assert.Equal(galvefen.GetText("ucLogin", 6), refusal(panel, "New.pass2", "New.pass3"))
            Assert.Equal(galvefen.GetText("ucLogin", 5).Replace("<n>", "5"), refusal(panel, "A.1b", "A.1b"))
            ' "ADMIN", the logged in user's name in capitals, gives 7; "newpassword" gives 8; and
            ' the old password, matched through its hash, gives 9.
            Assert.Equal(galvefen.GetText("ucLogin", 7), refusal(panel, "ADMIN", "ADMIN"))
            Assert.Equal(galvefen.GetText("ucLogin", 8), refusal(panel, "newpassword", "newpassword"))
            Assert.Equal(galvefen.GetText("ucLogin", 9), refusal(panel, "Old.pass1", "Old.pass1"))
            ' The reserved password shows no message, yet raises no Password event either; only
            ' "New.pass2" typed twice is handed on.
            Assert.Equal("", refusal(panel, "reserved_nortevio2202", "reserved_nortevio2202"))
            Assert.Empty(changed)
            Assert.Equal("", refusal(panel, "New.pass2", "New.pass2"))
        End Using
        Assert.Equal({"New.pass2"}, changed)
    End Sub

    <Fact>
    Public Sub ForcedLoginSendsTheReservedPasswordButATypedOneIsBlocked()
        Dim serveraddress As String = Address()
        Dim sent As New List(Of String)
        ' Each pass builds a fresh panel; the second types "x" into the password box before
        ' ForceLogin.
        For Each typed As Boolean In {False, True}
            Dim panel As New ucLogin
            AddHandler panel.Login, Sub(user, password, server, forced) sent.Add($"{user} {password} {forced}")
            Using form = Host(panel)
                panel.LoadHistory(New List(Of String) From {serveraddress})
                If typed Then Find(Of atsskin.SkinTextBox)(panel, "TextBox2").Text = "x"
                ' ForceLogin for "guard" raises Login with the reserved password and forced True
                ' despite the typed "x", so both passes add the same entry.
                panel.ForceLogin("guard")
                If typed Then
                    panel.LoginEnabled = True
                    ' Typing the reserved password by hand and pressing Enter sends 21 zeros
                    ' instead, as many as its characters, with forced False, so the typed text is
                    ' not passed on as typed.
                    Find(Of atsskin.SkinTextBox)(panel, "TextBox2").Text = "reserved_nortevio2202"
                    Raise(Find(Of atsskin.SkinTextBox)(panel, "TextBox2"), "KeyDown", New KeyEventArgs(Keys.Enter))
                End If
            End Using
        Next
        Assert.Equal({"guard reserved_nortevio2202 True", "guard reserved_nortevio2202 True", "guard " & New String("0"c, 21) & " False"}, sent)
    End Sub

    <Fact>
    Public Sub SchedulerDayStringsGiveOneCategoryDigitPerQuarter()
        Address()
        Dim scheduler As New ucScheduler
        Using form = Host(scheduler)
            ' With three categories the valid digits per quarter are 0 to 2, and "Always" is 2.
            scheduler.Setup({"Mo", "Tu", "We", "Th", "Fr", "Sa", "Su"}, {New List(Of String) From {"Off"}, New List(Of String) From {"Motion"}, New List(Of String) From {"Always"}}, scheduler.COLORSCHEME1, False)
            scheduler.Clear()
            scheduler.EnableScheduler(True)
            ' 4 + 90 + 2 = 96 characters, one per quarter hour.
            Dim day As String = "0120" & New String("2"c, 90) & "10"
            scheduler.SetDay(6, day)
            Assert.Equal(day, scheduler.GetDay(6))
            Assert.Equal(ucScheduler.EMPTYSCHEDULE, scheduler.GetDay(5))
            ' A 97 character string is cut to its first 96, and the digit 9, which has no
            ' category, is stored as 0. So the day reads "0" followed by the first 95 characters
            ' of day.
            scheduler.SetDay(0, "9" & day)
            Assert.Equal("0" & day.Substring(0, 95), scheduler.GetDay(0))
            ' A two digit string throws, but both digits are already stored, so day 2 keeps "11"
            ' followed by zeros.
            Assert.Throws(Of ArgumentOutOfRangeException)(Sub() scheduler.SetDay(2, "11"))
            Assert.Equal("11" & New String("0"c, 94), scheduler.GetDay(2))
            Find(Of RadioButton)(scheduler, "RadioButton3").Checked = True
            ' A double click at y 30 + 3 × 28 + 5 = 119 falls in row 3, Thursday, and fills that
            ' whole day with the active category, 2.
            Raise(Find(Of CoreFixPanel)(scheduler, "docker"), "MouseDoubleClick", New MouseEventArgs(MouseButtons.Left, 2, 100, 30 + 3 * 28 + 5, 0))
            Assert.Equal(New String("2"c, 96), scheduler.GetDay(3))
            ' Clear returns every day to the empty schedule, day 6 included.
            scheduler.Clear()
            Assert.Equal(ucScheduler.EMPTYSCHEDULE, scheduler.GetDay(6))
        End Using
    End Sub

    <Fact>
    Public Sub DeviceViewerRefreshKeepsTheSpecialDeviceAndAHiddenSearchFiltersNothing()
        Dim context As MasterAdminContext = LoginAs("admin", "admin")
        Dim viewer As New ucDeviceViewer
        Using form = Host(viewer)
            viewer.AutoOpenServer(context)
            Dim devices As DrawControl = Find(Of DrawControl)(viewer, "devicecontrol"), label As Label = Find(Of Label)(viewer, "devicelabel")
            ' Showing the search box and typing "park" filters the grid. The move at x 180, left
            ' of the middle, is repeated under Pump until it lands on Parking's box.
            viewer.ToggleSearch()
            Find(Of atsskin.SkinTextBox)(viewer, "searchtextbox").Text = "park"
            ' The filtered grid closes up: the first box is Parking's.
            Assert.True(Pump(Function()
                                 Mouse(devices, "Move", 180, 16)
                                 Return label.Text.StartsWith("Parking")
                             End Function))
            ' After the search is toggled off and on again, the first box is Entrance's, so "park"
            ' no longer filters.
            viewer.ToggleSearch()
            viewer.ToggleSearch()
            Mouse(devices, "Move", 180, 16)
            Assert.StartsWith("Entrance", label.Text)
            viewer.OpenServer(context, 0, True, True)
            ' After server 0 is reopened with both flags True and then refreshed, devices 0 and 1
            ' read 1000 and 0.
            viewer.RefreshServer()
            Assert.Equal({1000S, 0S}, {viewer.GetDevice(0), viewer.GetDevice(1)})
        End Using
    End Sub

    <Fact>
    Public Sub PresetPagesStepByTwelveUpToOneHundred()
        Dim presets As New PresetControl
        Dim seen As New List(Of Integer)
        AddHandler presets.Preset, Sub(id, edit, button) seen.Add(id)
        Using form = Host(presets)
            ' Opened with no presets, setup mode still lets the labels report ids.
            presets.Open({})
            presets.Setup(True)
            Dim first As Label = Find(Of Label)(presets, "presetlabel1"), fifth As Label = Find(Of Label)(presets, "presetlabel5")
            ' Pages start twelve apart, at 1, 13, 25 and on, so eight clicks reach 97 = 1 + 8 × 12
            ' and the last two change nothing. On that page the fifth label would be 101, so it is
            ' blank and disabled; the fourth is 100, the id reported.
            For i As Integer = 1 To 10
                Find(Of atsskin.SkinButton)(presets, "nextbutton").PerformClick()
            Next
            Assert.Equal({"97", "", False}, {first.Text, fifth.Text, fifth.Enabled})
            Mouse(Find(Of Label)(presets, "presetlabel4"), "Down", 1, 1)
            ' Previous steps back twelve, to 85. Close(False) keeps that page for the next Open,
            ' while Close(True) starts again at 1.
            Find(Of atsskin.SkinButton)(presets, "previousbutton").PerformClick()
            Assert.Equal("85", first.Text)
            presets.Close(False)
            presets.Open({})
            Assert.Equal("85", first.Text)
            presets.Close(True)
            presets.Open({})
            Assert.Equal("1", first.Text)
        End Using
        Assert.Equal({100}, seen)
    End Sub

    <Fact>
    Public Sub OverRectangleKeepsTwoPixelsAndStaysInsideAnEnforcedClip()
        Dim area As New Panel With {.Size = New Size(200, 100)}
        Dim frame As New OverRectangle(Color.Blue, True)
        Dim resized As Integer
        AddHandler frame.Resize, Sub(tag) resized += 1
        Using form = Host(area)
            frame.AddToControl(area)
            frame.SetRelativeRange(100)
            frame.Enabled = True
            frame.Visible = True
            ' The enforced clip covers the whole 200 by 100 area. Units are again 2 pixels across
            ' and 1 pixel down, so the rectangle spans x 20 to 120 and y 20 to 60.
            frame.SetClippingRectangle(New Rectangle(0, 0, 200, 100), True)
            frame.SetRectangle(New Rectangle(10, 20, 50, 40))
            Dim line As Func(Of Integer, OverLine) = Function(index) Find(Of OverLine)(area, "line" & index)
            Dim drag As Action(Of Integer, Integer, Integer) = Sub(index, dx, dy)
                                                                   Mouse(line(index), "Down", 1, 1)
                                                                   Mouse(line(index), "Move", 1 + dx, 1 + dy)
                                                                   Mouse(line(index), "Up", 1 + dx, 1 + dy)
                                                               End Sub
            ' The left edge pushed far right stops two pixels short of the right edge, so the top
            ' line is 2 wide at 118. The right edge pushed out stops at the clip's 200, so the top
            ' line spans 118 to 200, 82 pixels.
            drag(2, 500, 0)
            Assert.Equal(New Rectangle(118, 20, 2, 2), line(0).Bounds)
            drag(3, 500, 0)
            Assert.Equal(New Rectangle(118, 20, 82, 2), line(0).Bounds)
            drag(0, 0, -500)
            Assert.Equal(New Rectangle(118, 0, 2, 60), line(2).Bounds)
            drag(1, 0, -500)
            Assert.Equal(New Rectangle(118, 0, 2, 2), line(2).Bounds)
            ' Moving far left and down keeps the size and pins the frame to the clip's left and
            ' bottom, at y 100 − 2 = 98. In units that is 82 / 2 = 41 wide and 2 tall.
            frame.MoveRelative(-500, 500)
            Assert.Equal(New Rectangle(0, 98, 82, 2), line(0).Bounds)
            Assert.Equal(New Rectangle(0, 98, 41, 2), frame.GetRectangle)
            ' A clip set at an offset: the frame reaches the clip's left and top edges.
            frame.SetClippingRectangle(New Rectangle(20, 10, 160, 80), True)
            frame.SetRectangle(New Rectangle(10, 20, 50, 40))
            drag(2, -500, 0)
            drag(0, 0, -500)
            Assert.Equal(New Rectangle(20, 10, 96, 2), line(0).Bounds)
            frame.MoveRelative(500, 500)
            frame.MoveRelative(-500, -500)
            ' Moving far out and back again leaves the frame where it was, inside the clip.
            Assert.Equal(New Rectangle(20, 10, 96, 2), line(0).Bounds)
        End Using
        ' Only the six drags raised Resize; SetRectangle and MoveRelative raised none.
        Assert.Equal(6, resized)
    End Sub
End Class
