Imports atscommon
Imports atscommon.GridData
Imports DevExpress.XtraGrid.Views.Grid

Public Class EventTests
    ''' <summary>
    ''' Used as the first pipe field of several server events; the rows built from it are expected
    ''' to show the device "1 - Entrance".
    ''' </summary>
    Private Const ENTRANCE As String = "1074266825"

    ''' <summary>
    ''' Empties the grid table and both shared event dictionaries in galvefen, so each test's row
    ''' counts and indexes start from nothing.
    ''' </summary>
    Private Shared Sub clearevents()
        galvefen.eventgridtable.Clear()
        galvefen.eventmaindictionary.Clear()
        galvefen.eventdisplaydictionary.Clear()
    End Sub

    ''' <summary>
    ''' Returns every grid row, unfiltered and ordered by the id column; the tests rely on that
    ''' order matching the order in which events were handled.
    ''' </summary>
    Private Shared Function rows() As ALARMSRow()
        Return galvefen.eventgridtable.Select("", "id")
    End Function

    ''' <summary>
    ''' Finds the fObserver's event grid by control name and returns its main view as a GridView.
    ''' </summary>
    Private Shared Function view(ByVal window As fObserver) As GridView
        Return CType(CType(window.Controls.Find("EventGridControl", True)(0), DevExpress.XtraGrid.GridControl).MainView, GridView)
    End Function

    <Fact>
    Public Sub EventsFromTheServerAppearWithTheirStatus()
        LoginAs("admin", "admin")
        clearevents()
        ' Set before the window is created, so the grid comes up sorted descending on column 1, as
        ' checked below.
        galvefen.eventsorting = New galvefen.MainEventSorting With {.column = 1, .order = DevExpress.Data.ColumnSortOrder.Descending}
        Using window As New fObserver
            window.Show()
            server.Server.SendEvent("5|1|Door opened")
            server.Server.SendEvent(ENTRANCE & "|2|Motion at the gate|1|zone A")
            ' Server events arrive asynchronously, so Pump processes messages until both rows
            ' exist; its result is asserted so that a wait ending without them fails the test.
            Assert.True(Pump(Function() rows().Length = 2))
            ' The event with 1 in its second field gets status 0, and the one with 2 gets status
            ' 2.
            Assert.Equal({0, 2}, rows().Select(Function(row) row.status))
            Assert.Equal("1 - Entrance", rows()(1).device)
            ' The extra fields "1|zone A" of the second event show up as source "Zone 1" and data
            ' "zone A".
            Assert.Equal("Zone 1", rows()(1).source)
            Assert.Equal("zone A", rows()(1).data)
            Assert.Equal(DevExpress.Data.ColumnSortOrder.Descending, view(window).Columns(1).SortOrder)
            Assert.False(view(window).IsFindPanelVisible)
            ' fObserver_KeyDown is private, so it is reached through reflection; passing it Ctrl+F
            ' opens the grid's find panel.
            window.GetType.GetMethod("fObserver_KeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(window, {window, New KeyEventArgs(Keys.Control Or Keys.F)})
            Assert.True(view(window).IsFindPanelVisible)
        End Using
    End Sub

    <Fact>
    Public Sub ClosingAnAlarmWithACommentReachesEveryClient()
        LoginAs("admin", "admin")
        clearevents()
        ' A second client on the server's admin port watches for the broadcast that closing the
        ' alarm should produce.
        Dim other As New atscomm.BaseCommander
        Dim received As New List(Of String())
        AddHandler other.CommandReceived, Sub(sender, command) received.Add(command)
        Assert.True(other.Connect("127.0.0.1", server.Server.AdminPort))
        ' Logs in as "second" with the MD5 hash of the same word; Pump then waits until the server
        ' answers with a "ready" command.
        other.SendCommand({"user", "login", "second", HashHelper.MD5Hash("second")}, 0, 0, False, 0, Nothing)
        Assert.True(Pump(Function() received.Any(Function(command) command(1) = "ready")))
        ' The window is created but not shown; the alarm is closed through galvefen.observergrid.
        Using window As New fObserver
            server.Server.SendEvent(ENTRANCE & "|2|Motion at the gate")
            Assert.True(Pump(Function() rows().Length = 1))
            ' Read before closing, because the close empties the row's eventid while the broadcast
            ' still carries the old id.
            Dim eventid As String = rows()(0).eventid
            ' The handler is registered before CloseAlarm opens fCloseAlarm modally, so the
            ' comment is typed and SButton1 pressed while the dialog is open.
            WhenShown(Of fCloseAlarm)(Sub(dialog)
                                          dialog.Controls.Find("TextBox1", True)(0).Text = "Checked on site"
                                          CType(dialog.Controls.Find("SButton1", True)(0), Button).PerformClick()
                                      End Sub)
            galvefen.observergrid.CloseAlarm()
            ' A closed alarm is expected to show status 5, an empty eventid and a user ending in
            ' the login name.
            Assert.True(Pump(Function() rows()(0).status = 5))
            Assert.Equal("", rows()(0).eventid)
            Assert.EndsWith("admin", rows()(0).user)
            ' In the command the other client receives, index 1 must be "close", index 2 the
            ' eventid read before closing, index 5 the typed comment and index 6 "2".
            Assert.True(Pump(Function() received.Any(Function(command) command(1) = "close" AndAlso command(2) = eventid AndAlso command(5) = "Checked on site" AndAlso command(6) = "2")))
        End Using
        other.Disconnect()
    End Sub

    <Fact>
    Public Sub AcceptingMarksTheAlarmAndLackingRightsAreRefused()
        LoginAs("admin", "admin")
        clearevents()
        Using window As New fObserver
            server.Server.SendEvent("7|2|Fire door")
            Assert.True(Pump(Function() rows().Length = 1))
            ' SButton3 in fCloseAlarm gives status 3 and an accept string ending in "|1|1001".
            WhenShown(Of fCloseAlarm)(Sub(dialog) CType(dialog.Controls.Find("SButton3", True)(0), Button).PerformClick())
            galvefen.observergrid.CloseAlarm()
            Assert.True(Pump(Function() rows()(0).status = 3))
            Assert.EndsWith("|1|1001", rows()(0).accept)
        End Using
        ' The same flow under the guard login shows a message box instead of fCloseAlarm, and its
        ' text must be the common no-access text.
        LoginAs("guard", "guard")
        clearevents()
        Using window As New fObserver
            server.Server.SendEvent("7|2|Fire door")
            Assert.True(Pump(Function() rows().Length = 1))
            ' Stays Nothing if no message box opens, which makes the Equal below fail.
            Dim shown As String = Nothing
            WhenShown(Of fMessageBox)(Sub(box)
                                          shown = box.Controls.Find("messagelabel", True)(0).Text
                                          CType(box.Controls.Find("firstbutton", True)(0), Button).PerformClick()
                                      End Sub)
            galvefen.observergrid.CloseAlarm()
            Assert.Equal(galvefen.COMMONTEXTS.commonnoaccesstext, shown)
        End Using
    End Sub

    <Fact>
    Public Sub PresetTextAddedInTheDialogJoinsItsList()
        LoginAs("admin", "admin")
        clearevents()
        Using window As New fObserver
            server.Server.SendEvent("7|2|Fire door")
            Assert.True(Pump(Function() rows().Length = 1))
            Dim items As New List(Of String)
            WhenShown(Of fCloseAlarm)(Sub(dialog)
                                          Dim combo = CType(dialog.Controls.Find("SComboBox1", True)(0), DevExpress.XtraEditors.ComboBoxEdit)
                                          dialog.Controls.Find("TextBox1", True)(0).Text = "Gate left open"
                                          CType(dialog.Controls.Find("addbutton", True)(0), Button).PerformClick()
                                          ' addbutton adds the typed text to the preset list, and
                                          ' Pump waits until the combo holds four items: the
                                          ' header plus three numbered texts.
                                          Pump(Function() combo.Properties.Items.Count = 4)
                                          items.AddRange(combo.Properties.Items.Cast(Of Object).Select(Function(item) item.ToString))
                                          ' The combo text goes in last: the new entry is numbered
                                          ' 3, after the two existing presets, and it is also what
                                          ' the combo shows.
                                          items.Add(combo.Text)
                                          ' SButton2 leaves the dialog without touching the alarm,
                                          ' so the row keeps status 2.
                                          CType(dialog.Controls.Find("SButton2", True)(0), Button).PerformClick()
                                      End Sub)
            galvefen.observergrid.CloseAlarm()
            Assert.Equal({"--- Preset texts ---", "1 - False alarm", "2 - Checked on site", "3 - Gate left open", "3 - Gate left open"}, items)
            Assert.Equal(2, rows()(0).status)
        End Using
    End Sub

    ''' <summary>
    ''' Builds a context whose userinternalid2 is the given value and whose user table holds one
    ''' row, internalid 42 named "other". With it, accept strings ending in the context's own id can
    ''' be told apart from strings ending in 42.
    ''' </summary>
    Private Shared Function context(ByVal userinternalid As Long) As MasterAdminContext
        Dim result As New MasterAdminContext With {.userinternalid2 = userinternalid}
        Dim user As MainAdministratorDataSet.USERSRow = result.admindataset.USERS.NewUSERSRow
        user.internalid = 42
        user.username = "other"
        result.admindataset.USERS.AddUSERSRow(user)
        Return result
    End Function

    <Fact>
    Public Sub StatusFollowsSignificancyHandlingAndAccept()
        Address()
        clearevents()
        Dim manager As New MainEventManager
        ' With userinternalid2 set to 7, accept strings whose last field is 7 count as this user's
        ' own.
        Dim mine As MasterAdminContext = context(7)
        ' The fourth and eighth arguments vary over the next three calls: (1, 1) with no eventid,
        ' (2, 0) for E1 and (2, 1) for E2 give statuses 0, 1 and 2 in that order.
        manager.HandleEvent(mine, 5, Now, 1, "general", "", "", 1, 0, "a", "", "", "")
        manager.HandleEvent(mine, 5, Now, 2, "no handling", "", "E1", 0, 0, "b", "", "", "")
        manager.HandleEvent(mine, 5, Now, 2, "alarm", "", "E2", 1, 0, "c", "", "", "")
        ' E3 and E4 exist only in the main dictionary, and RefreshEvents adds rows for them. E3's
        ' accept ends in 7, the context's own user, which gives status 3. E4's ends in 42, the
        ' other user, which gives status 4 and puts that user's name in the user column.
        galvefen.eventmaindictionary("E3") = New galvefen.MainEvent With {.internalid = -1, .eventid = "E3", .significancy = 2, .accept = "5|3|7", .timestamp = galvefen.globaltimer.GetRelativeTimeStamp}
        galvefen.eventmaindictionary("E4") = New galvefen.MainEvent With {.internalid = -1, .eventid = "E4", .significancy = 2, .accept = "5|9|42", .timestamp = galvefen.globaltimer.GetRelativeTimeStamp}
        ' RefreshEvents reads galvefen.maincontext, so it must be set before the refresh.
        galvefen.maincontext = mine
        manager.RefreshEvents()
        Assert.Equal({0, 1, 2, 3, 4}, rows().Select(Function(row) row.status))
        Assert.EndsWith("    other", rows()(4).user)
        ' Significancy 0 with the same value "c" as the E2 call stamps a stoptime on that row, at
        ' index 2, instead of adding a new row; Year > 1 shows the stoptime is no longer the
        ' default Date.
        manager.HandleEvent(mine, 5, Now, 0, "", "", "", 0, 0, "c", "", "", "")
        Assert.True(rows()(2).stoptime.Year > 1)
        ' An action with 0 in its fourth argument adds no row, whereas the trimming test adds rows
        ' with actions that have 1 there.
        manager.HandleAction("panel", "key", Now, 0, "dropped", "")
        Assert.Equal(5, rows().Length)
    End Sub

    <Fact>
    Public Sub TrimmingKeepsTrackedRowsAndTheNewestFive()
        Address()
        clearevents()
        Dim manager As New MainEventManager
        ' eventcount is shared state, so the old limit is saved here and restored in Finally even
        ' when an assert fails.
        Dim limit As Integer = galvefen.atslocal.eventcount
        galvefen.atslocal.eventcount = 8
        Try
            For i As Integer = 1 To 6
                ' For even i, the call is a significancy 2 event with eventid E2, E4 or E6; for
                ' odd i, it is significancy 1 with no eventid.
                manager.HandleEvent(context(7), 5, Now.AddMinutes(i), If(i Mod 2 = 0, 2, 1), "m" & i, "", If(i Mod 2 = 0, "E" & i, ""), 1, 0, "i" & i, "", "", "")
            Next
            For i As Integer = 7 To 9
                ' Three actions bring the total to nine rows against a limit of eight.
                manager.HandleAction("panel", "key", Now.AddMinutes(i), 1, "m" & i, "")
            Next
            ' Exactly one row leaves: m1, the oldest, which has no eventid. The tracked E2 row
            ' stays although it is the next oldest.
            Assert.Equal({"m2", "m3", "m4", "m5", "m6", "m7", "m8", "m9"}, rows().Select(Function(row) row.message))
        Finally
            galvefen.atslocal.eventcount = limit
        End Try
    End Sub

    <Fact>
    Public Sub RefreshDropsExpiredAlarmsAndFollowsAcceptChanges()
        Address()
        clearevents()
        Dim manager As New MainEventManager
        galvefen.maincontext = context(7)
        ' Uses relative timestamps from globaltimer; subtracting 50000000L * 61L puts OLD far
        ' enough in the past for RefreshEvents to drop it.
        Dim now As Long = galvefen.globaltimer.GetRelativeTimeStamp
        galvefen.eventmaindictionary("OLD") = New galvefen.MainEvent With {.internalid = -1, .eventid = "OLD", .significancy = 2, .accept = "", .timestamp = now - 50000000L * 61L}
        galvefen.eventmaindictionary("NEW") = New galvefen.MainEvent With {.internalid = -1, .eventid = "NEW", .significancy = 2, .accept = "", .timestamp = now}
        ' Creates a grid row for OLD, while NEW has a dictionary entry but no row yet.
        manager.HandleEvent(galvefen.maincontext, 5, Date.Now, 2, "old", "", "OLD", 1, 0, "o", "", "", "")
        manager.RefreshEvents()
        ' After the refresh, OLD's row is gone and a row for NEW has been added from the
        ' dictionary.
        Assert.Equal({"NEW"}, rows().Select(Function(row) row.eventid))
        ' An accept ending in 7 matches context(7)'s own user and gives status 3; clearing it
        ' returns the row to status 2 with an empty user.
        galvefen.eventmaindictionary("NEW").accept = "9|1|7"
        manager.RefreshEvents()
        Assert.Equal(3, rows()(0).status)
        galvefen.eventmaindictionary("NEW").accept = ""
        manager.RefreshEvents()
        Assert.Equal(2, rows()(0).status)
        Assert.Equal("", rows()(0).user)
        ' Without a context an accept change waits, and expired rows still leave.
        galvefen.eventmaindictionary("LATE") = New galvefen.MainEvent With {.internalid = -1, .eventid = "LATE", .significancy = 2, .accept = "", .timestamp = now}
        ' Gives LATE a row while its timestamp is still current.
        manager.RefreshEvents()
        galvefen.eventmaindictionary("LATE").timestamp = now - 50000000L * 61L
        galvefen.eventmaindictionary("NEW").accept = "9|1|7"
        Dim mine As MasterAdminContext = galvefen.maincontext
        galvefen.maincontext = Nothing
        ' With maincontext Nothing, the expired LATE row still leaves, but NEW's accept change is
        ' held back and its status stays 2 until the context returns.
        manager.RefreshEvents()
        Assert.Equal({"NEW"}, rows().Select(Function(row) row.eventid))
        Assert.Equal(2, rows()(0).status)
        galvefen.maincontext = mine
        manager.RefreshEvents()
        Assert.Equal(3, rows()(0).status)
    End Sub

    <Fact>
    Public Sub ARowOfASystemThatIsGoneOpensNoView()
        LoginAs("admin", "admin")
        clearevents()
        Dim opened As New List(Of MasterAdminContext)
        ' A new context with internalid 5, created here rather than by the login.
        Dim gone As New MasterAdminContext With {.internalid = 5}
        Using window As New fObserver
            window.Show()
            AddHandler galvefen.observergrid.OpenEventView, Sub(context, source, stream, time, flags) opened.Add(context)
            ' The event goes into the manager and also into the observer grid under the manager's
            ' eventtableid, so the grid holds a row for it.
            galvefen.eventmanager.HandleEvent(gone, 7, Now, 2, "gone", "", "G1", 1, 0, "g", "", "", "")
            galvefen.observergrid.HandleEvent(galvefen.eventmanager.eventtableid, gone, 7, Now, 2, "gone", "", "G1", 1, 0, "g", "", "", "")
            view(window).ClearSelection()
            ' Selecting that row succeeds, yet no OpenEventView call may follow, which is checked
            ' after the window is disposed.
            view(window).SelectRow(0)
            Assert.Equal(1, view(window).GetSelectedRows.Length)
        End Using
        Assert.Empty(opened)
    End Sub

    <Fact>
    Public Sub CloseEventAcceptsThenClosesTrackedAlarms()
        Address()
        clearevents()
        Dim manager As New MainEventManager
        Dim mine As MasterAdminContext = context(7)
        manager.HandleEvent(mine, 5, Now, 2, "alarm", "", "E1", 1, 0, "a", "", "", "")
        ' A sixth argument of 1 accepts the alarm: status 4, an accept string ending in the third
        ' and fourth arguments, and the user name that 42 finds in the context's user table.
        manager.CloseEvent(mine, "E1", 3, 42, "", 1, 0)
        Assert.Equal(4, rows()(0).status)
        Assert.Equal("0|3|42", rows()(0).accept)
        Assert.Equal("other", rows()(0).user)
        ' A sixth argument of 2 closes the alarm: status 5, and E1 leaves eventdisplaydictionary.
        manager.CloseEvent(mine, "E1", 3, 7, "done", 2, 0)
        Assert.Equal(5, rows()(0).status)
        Assert.False(galvefen.eventdisplaydictionary.ContainsKey("E1"))
        ' Once the alarm is closed, a later accept leaves the row at status 5.
        manager.CloseEvent(mine, "E1", 3, 7, "again", 1, 0)
        Assert.Equal(5, rows()(0).status)
    End Sub
End Class
