' Shows the devices of one server as a grid of owner-drawn boxes, lets the user hover, mark,
' select and drag them, and switches between servers. Opening a server builds the box list and an
' id-to-index map from the server's DEVICES table, filtered by the user's permissions. Closing a
' server clears that map and the lists that rely on it, so every open is preceded by a close.
' Layout, painting and mouse hit testing all walk the same box list. Results are reported to the
' host only through the events, and nothing is written back to the server data.
Imports atscomm.Converter
Imports atscommon
Imports atscommon.SecurityCommon
Imports ixleza
Imports ixleza.galvefen
Imports atsskin

''' <summary>
''' The boxes are not child controls: devicecontrol paints them and hit-tests them itself, so
''' changing a box's colour or visibility only shows after devicecontrol.Refresh.
''' </summary>
Public Class ucDeviceViewer : Inherits SkinUserControl

#Region " Events "

    ''' <summary>
    ''' value is a device id when isindex is False (from ClickDevice) and a position in the box list
    ''' when isindex is True (from SelectDevice and mouse up).
    ''' </summary>
    Public Event DeviceSelected(ByVal value As Int32, ByVal isindex As Boolean)
    Public Event DeviceFill(ByVal index As Int32)
    Public Event ServerChanged()
    Public Event ServerList()
    ''' <summary>
    ''' shift is True when the drag was started with the right mouse button, not when the Shift key
    ''' is down.
    ''' </summary>
    Public Event DragStarted(ByVal devicelist As List(Of Short), ByVal shift As Boolean)
    Public Event DragMoved(ByVal screenpoint As Point)
    Public Event DragDropped(ByVal screenpoint As Point)

#End Region

#Region " Properties "

    ''' <summary>
    ''' Only 0, 1 and 2 are handled by the mouse-down logic; any other value ignores clicks for
    ''' selection and dragging.
    ''' </summary>
    Public Property SelectionMode As Int32        'none, simple, extended
    ''' <summary>
    ''' When set, hovering shows autofillimage on the box, and a mouse up inside that corner raises
    ''' DeviceFill instead of DeviceSelected.
    ''' </summary>
    Public Property EnableAutoFill As Boolean     'alleen voor simple
    ''' <summary>
    ''' Read only when a server is opened, so changing it takes effect on the next OpenServer or
    ''' RefreshServer.
    ''' </summary>
    Public Property ShowStrict As Boolean         'toon niet alle devices
    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)

            MyBase.BackColor = value
            previousbutton.DefaultBackColor = value
            nextbutton.DefaultBackColor = value

        End Set
    End Property

#End Region

#Region " Global Definitions "

    '**********************************************
    ' Global Definitions
    ' ----------------------------------------------------------
    Public admincontext As MasterAdminContext                                       'de admincontext waar we mee werken
    ''' <summary>
    ''' -1 means no server is open; otherwise it indexes admincontext.servers and equals the server
    ''' id minus one.
    ''' </summary>
    Public mainservercontext As Short = -1                                          'current servercontext
    Private basecolor As Color = Skin.KNOWNCOLORS.SKINFACEDARKERCOLOR               'blokkleur
    Private hovercolor As Color = Skin.KNOWNCOLORS.SKINFACELIGHTCOLOR               'hovercolor
    Private markbasecolor As Color = Skin.KNOWNCOLORS.SKINFACECHECKCOLOR            'mark
    Private markhovercolor As Color = Skin.KNOWNCOLORS.SKINFACELIGHTCOLOR           'markhover

    Private devicelabellist As New List(Of DeviceBox)                               'alle labels
    ''' <summary>
    ''' Maps a device id to its position in devicelabellist; positions count the empty filler boxes
    ''' too, so they differ from the row order of the DEVICES table.
    ''' </summary>
    Private deviceindexlist As New SortedList(Of Short, Int32)                      'id -> index
    ''' <summary>
    ''' The value is a reference count: a device stays marked until MarkDevice(id, False) has been
    ''' called as often as MarkDevice(id, True).
    ''' </summary>
    Private markcountlist As New SortedList(Of Short, Int32)                        'alle gemarkeerde id's
    ''' <summary>
    ''' 0 or less means no simple selection; resetsimpleselection relies on this.
    ''' </summary>
    Private selecteddeviceid As Short                                               'the currently selected device (simple selection)
    Private selectedindexlist As New List(Of Int32)                                 'alle geselecteerde devices (extended selection)
    Private dragmouseflag As Boolean                                                'drag actief
    ''' <summary>
    ''' True when the current press used Shift or Ctrl, which stops mouse up from clearing the
    ''' extended selection or raising DeviceSelected.
    ''' </summary>
    Private dragkeyflag As Boolean                                                  'drag started with key
    Private showspecial As Boolean                                                  'indicates it must show only the 1000 device (eg. CASHBOX)
    Private showaddress As Boolean                                                  'toon adress and name of device

    Private boxwidth As Int32
    Private boxheight As Int32

    Private borderx As Int32
    Private bordery As Int32

    Private gapx As Int32

    ''' <summary>
    ''' Positions in devicelabellist, -1 when the mouse is over no box or no press is pending.
    ''' </summary>
    Private devicehoverindex As Int32 = -1
    Private devicedownindex As Int32 = -1

    'search
    Private issearchvisible As Boolean    'indicates if search textbox is visible
    ''' <summary>
    ''' Every word must occur in a box's SearchText for the box to stay visible; an empty array
    ''' hides nothing.
    ''' </summary>
    Private searchwords() As String = {}

#End Region

#Region " Constructor "

    Public Sub New()
        MyBase.New()

        InitializeComponent()
        ' Sizes are computed after InitializeComponent so that createdefaultbox and updatelayout
        ' already have them when a server is opened.
        afterinitialize()

    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Raises the selection with the device id itself, not an index, and does not change any
    ''' highlight.
    ''' </summary>
    Public Sub ClickDevice(ByVal deviceid As Short)

        If Not deviceindexlist.ContainsKey(deviceid) Then Exit Sub
        RaiseEvent DeviceSelected(deviceid, False)

    End Sub

    Public Sub SelectDevice(ByVal servercontext As Short, ByVal deviceid As Short)

        Dim index As Int32
        ' Requests for another server or for a device the current server does not show are
        ' ignored.
        If servercontext <> mainservercontext OrElse Not deviceindexlist.TryGetValue(deviceid, index) Then Exit Sub

        If SelectionMode = 1 Then
            resetsimpleselection()
            selecteddeviceid = deviceid
            devicelabellist(index).ForeColor = Skin.KNOWNCOLORS.SKINSELECTCOLORMODERNHIGH
            devicecontrol.Refresh()
        End If

        RaiseEvent DeviceSelected(index, True)

    End Sub

    ''' <summary>
    ''' The lock state is stored in serverlabel.Tag so serverlabel_Click can refuse to raise
    ''' ServerList while locked.
    ''' </summary>
    Public Sub LockServer(ByVal lock As Boolean)

        '### GEEN SERVER WISSELEN ALS OPGEROEPEN (CON)
        previousbutton.Enabled = Not [lock]
        nextbutton.Enabled = Not [lock]
        serverlabel.Tag = [lock]                                'False: open servers, True: locked
        serverlabel.Cursor = If([lock], Cursors.Default, Cursors.Hand)
        '--------------------------------------------------

    End Sub

    ''' <summary>
    ''' CloseServer runs first, so mainservercontext is -1 and getnextservercontext(1) returns the
    ''' first non-backup server in the list.
    ''' </summary>
    Public Sub AutoOpenServer(ByVal context As MasterAdminContext)

        admincontext = context
        CloseServer()

        'zoek 1e server
        Dim servercontext As Short = getnextservercontext(1)
        If servercontext <= -1 Then Exit Sub

        OpenServer(context, servercontext)

    End Sub

    Public Sub RefreshServer()

        ' The current context is evaluated before CloseServer resets it to -1. reset False skips
        ' the empty relayout, because openservercore lays out again. silent is False, so
        ' ServerChanged is still raised.
        OpenServer(admincontext, mainservercontext, False, showspecial, False)

    End Sub

    Public Sub OpenServer(ByVal context As MasterAdminContext, ByVal servercontext As Short, Optional ByVal silent As Boolean = False, Optional ByVal special As Boolean = False, Optional ByVal reset As Boolean = True)

        ' Closing first clears the box list and maps; openservercore adds to them and would
        ' otherwise duplicate entries.
        CloseServer(reset)
        admincontext = context
        mainservercontext = servercontext
        showspecial = special
        openservercore()
        serverlabel.Text = admincontext.servers(servercontext).name
        If Not silent Then RaiseEvent ServerChanged()

    End Sub

    Public Sub CloseServer(Optional ByVal reset As Boolean = True)

        If EnableAutoFill Then autofillimage.Visible = False
        ' Marks and selections are cleared before deviceindexlist is emptied, because they find
        ' their boxes through that map.
        UnmarkAllDevices()
        resetsimpleselection()
        resetextendedselection()

        idlabel.Text = ""
        devicelabel.Text = ""
        serverlabel.Text = ""
        devicelabellist.Clear()
        deviceindexlist.Clear()

        mainservercontext = -1

        devicehoverindex = -1
        devicedownindex = -1

        ' Callers that reopen straight away pass False to avoid a layout and repaint of an empty
        ' grid.
        If reset Then
            updatelayout()
            devicecontrol.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Only the first mark and the last unmark change the colour. Example: marking id 5 twice gives
    ''' count 2; one unmark leaves 1 and the box stays marked; a second unmark removes it and
    ''' repaints. Unmarking an unmarked id does nothing.
    ''' </summary>
    Public Sub MarkDevice(ByVal deviceid As Short, ByVal value As Boolean, Optional ByVal refresh As Boolean = True)

        Dim index As Int32
        If Not deviceindexlist.TryGetValue(deviceid, index) Then Exit Sub

        Dim change As Boolean
        If value Then

            If Not (markcountlist.ContainsKey(deviceid)) Then
                change = True
                markcountlist.Add(deviceid, 0)
            End If
            markcountlist(deviceid) += 1

        Else

            Dim count As Int32
            If markcountlist.TryGetValue(deviceid, count) Then

                count -= 1
                If count > 0 Then
                    markcountlist(deviceid) = count
                Else
                    change = True
                    markcountlist.Remove(deviceid)
                End If

            End If

        End If

        If change Then
            markvisual(index, value)
            ' Pass refresh False when marking many devices, then call MarkRefresh once.
            If refresh Then devicecontrol.Refresh()
        End If

    End Sub

    Public Sub MarkRefresh()

        devicecontrol.Refresh()

    End Sub

    Public Function IsDeviceMarked(ByVal deviceid As Short) As Boolean

        Return markcountlist.ContainsKey(deviceid)

    End Function

    ''' <summary>
    ''' Only ids that still have a box get their colour reset; all counts are dropped regardless.
    ''' </summary>
    Public Sub UnmarkAllDevices()

        'marks alle devices weg (wanneer van server gewisseld wordt)

        Dim index As Int32
        For Each entry As KeyValuePair(Of Short, Int32) In markcountlist
            If deviceindexlist.TryGetValue(entry.Key, index) Then
                markvisual(index, False)
            End If
        Next
        markcountlist.Clear()

        devicecontrol.Refresh()

    End Sub

    ''' <summary>
    ''' Reverses the box text: filler boxes give 0, the single "N" box gives 1000, other boxes give
    ''' their number. An index past the end also gives 0.
    ''' </summary>
    Public Function GetDevice(ByVal index As Int32) As Short

        Dim text As String
        If index >= devicelabellist.Count Then Return 0
        text = devicelabellist(index).Text
        Select Case text
            Case "" : Return 0
            Case "N" : Return 1000
            Case Else : Return ToShort(text, True)
        End Select

    End Function

    Public Sub ToggleSearch()

        ' Search is not available while the single special box is shown.
        If showspecial Then Exit Sub

        'scroll positie terug op 0
        devicepanel.AutoScrollPosition = New Point(0, 0)
        issearchvisible = Not issearchvisible
        ' The same shift is added back when hiding, so toggling twice restores the original panel
        ' position and height.
        Dim shift As Int32 = searchtextbox.Top + searchtextbox.Height + CInt(12.0F * Skin.monitordpiyfactor)
        If issearchvisible Then
            devicepanel.Top = shift
            devicepanel.Height -= shift
            searchtextbox.Visible = True
            searchtextbox.Focus()
        Else
            devicepanel.Top = 0
            devicepanel.Height += shift
            searchtextbox.Visible = False
            searchtextbox.Text = ""
            searchtimer.Enabled = False
            ' Clearing the words and stopping the timer makes the next layout show every box
            ' again.
            searchwords = {}
        End If
        updatelayout()
        devicecontrol.Refresh()

    End Sub

#End Region

#Region " Overrides "

    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)

        ' Before the handle exists the child controls are not sized yet; OnHandleCreated replays
        ' this logic once they are.
        If Not IsHandleCreated Then Exit Sub
        MyBase.OnSizeChanged(e)
        searchtextbox.Left = (Width - searchtextbox.Width) \ 2

    End Sub

    Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)

        MyBase.OnHandleCreated(e)
        OnSizeChanged(e)
        ' Runs the label layout once at creation, since docker may not raise SizeChanged before
        ' the control is first shown.
        docker_SizeChanged(docker, e)

    End Sub

#End Region

#Region " Private Methods "

    Private Sub afterinitialize()

        ' Box sizes are scaled by the monitor DPI factors, so a box is 40 by 32 pixels at factor
        ' 1.
        boxwidth = CInt(40.0F * Skin.monitordpixfactor)
        boxheight = CInt(32.0F * Skin.monitordpiyfactor)

        borderx = 1
        bordery = 1

        ' Reserves room for a vertical scrollbar plus a margin so the grid does not jump under the
        ' scrollbar when it appears.
        gapx = SystemInformation.VerticalScrollBarWidth + CInt(8.0F * Skin.monitordpixfactor)

    End Sub

    Private Sub openservercore()

        ' showaddress decides whether hover info includes address and port.
        showaddress = admincontext.security.GetCommonPermission(CommonPermissions.ACTION_DEVICEDETAIL, True)
        Dim devicepermission As String
        If ShowStrict Then
            ' With ShowStrict a second permission is also passed, so the string may list fewer ids
            ' than the plain visibility check.
            devicepermission = admincontext.security.GetRestrictionString(mainservercontext, CameraPermissions.ACTION_VISIBLE, CameraPermissions.ACTION_SEEING)
        Else
            devicepermission = admincontext.security.GetRestrictionString(mainservercontext, CameraPermissions.ACTION_VISIBLE)
        End If
        Dim devicedatarows() As MainServerDataSet.DEVICESRow
        If Not showspecial Then
            ' "ALL" selects every row; any other value is inserted as the list of an IN filter, so
            ' it must already be a comma-separated id list.
            If devicepermission = "ALL" Then
                devicedatarows = admincontext.servers(mainservercontext).serverdataset.DEVICES.Select()
            Else
                devicedatarows = admincontext.servers(mainservercontext).serverdataset.DEVICES.Select("id IN (" + devicepermission + ")")
            End If
        Else
            ' The special mode shows one box with id 1000 from a new row; that row is not added to
            ' the table, and the box gets no search text.
            ReDim devicedatarows(0)
            devicedatarows(0) = admincontext.servers(mainservercontext).serverdataset.DEVICES.NewDEVICESRow
            devicedatarows(0).id = 1000
        End If

        Dim previousid As Short
        Dim index As Int32
        For i As Int32 = 0 To devicedatarows.Length - 1

            Dim drawid As Short = CType(devicedatarows(i).id, Short)

            ' When ids skip, a single empty filler box is added, however large the gap. Example:
            ' ids 3, 4, 7 give boxes "3", "4", "", "7", and the map 3 to 0, 4 to 1, 7 to 3. The
            ' check on previousid keeps a filler from being added before the first id.
            If previousid > 0 AndAlso drawid > (previousid + 1) Then
                Dim box As DeviceBox = createdefaultbox()
                devicelabellist.Add(box)
                index += 1
            End If

            Dim drawbox = createdefaultbox()
            If Not showspecial Then drawbox.SearchText = atscomm.Converter.ToString(drawid) + " " + devicedatarows(i).name
            devicelabellist.Add(drawbox)
            deviceindexlist.Add(drawid, index)
            previousid = drawid

            If showspecial Then
                drawbox.Text = "N"
            Else
                drawbox.Text = atscomm.Converter.ToString(drawid)
            End If
            index += 1

        Next

        updatelayout()
        devicecontrol.Refresh()
        ' Layout can move boxes over the autofill image, so it is brought back on top.
        autofillimage.BringToFront()

    End Sub

    Private Sub resetsimpleselection()

        If selecteddeviceid <= 0 Then Exit Sub
        Dim index As Int32
        If deviceindexlist.TryGetValue(selecteddeviceid, index) Then
            ' The id may no longer have a box after the lists were cleared; the id is reset
            ' anyway.
            devicelabellist(index).ForeColor = Me.ForeColor
        End If
        selecteddeviceid = 0

    End Sub

    Private Sub resetextendedselection()

        For i As Int32 = 0 To selectedindexlist.Count - 1
            devicelabellist(selectedindexlist(i)).ForeColor = Me.ForeColor
        Next
        selectedindexlist.Clear()

    End Sub

    Private Function getnextservercontext(ByVal direction As Int32) As Short

        ' Array.BinarySearch needs serverids sorted ascending. Server ids are one higher than the
        ' server context.
        If admincontext Is Nothing OrElse admincontext.serverids.Length = 0 Then Return -1

        'find current spot
        Dim index As Int32
        If mainservercontext > -1 Then
            index = Array.BinarySearch(admincontext.serverids, CShort(mainservercontext + 1))
            ' An open server that is not found counts as no position, so the search starts from
            ' the first entry.
            If index < 0 Then index = -1
        Else
            index = -1
        End If

        'change highlight
        Dim newindex As Int32 = index
        Dim servercontext As Short
        ' Steps through the list at most once, wrapping at both ends and skipping backup servers.
        ' Example: ids {1,2,3}, context 0 open, direction 1: newindex 1, so context 1 is returned
        ' if that server is not a backup.
        For i = 0 To admincontext.serverids.Length - 1

            newindex += direction
            If newindex = admincontext.serverids.Length Then newindex = 0
            If newindex = -1 Then newindex = admincontext.serverids.Length - 1
            servercontext = CShort(admincontext.serverids(newindex) - 1)
            If Not admincontext.servers(servercontext).backup Then
                ' Landing back on the open server means no other server qualifies, so -1 is
                ' returned instead of reopening it.
                If newindex <> index Then
                    Return servercontext
                Else
                    Return -1
                End If
            End If

        Next

        Return -1

    End Function

    ''' <summary>
    ''' Sets only the resting colour; hover colours are chosen again on enter and leave from
    ''' markcountlist.
    ''' </summary>
    Private Sub markvisual(ByVal index As Int32, ByVal value As Boolean)

        If value Then
            devicelabellist(index).BackColor = markbasecolor
        Else
            devicelabellist(index).BackColor = basecolor
        End If

    End Sub

    ''' <summary>
    ''' Lays boxes out in rows, centred, skipping hidden ones. allowrecursive limits the rerun for a
    ''' scrollbar change to one pass.
    ''' </summary>
    Private Sub updatelayout(Optional ByVal allowrecursive As Boolean = True)

        ' Boxes are drawn at full size but placed one border apart, so neighbouring borders
        ' overlap into a single line.
        Dim boxw As Int32 = boxwidth - borderx
        Dim boxh As Int32 = boxheight - bordery

        If devicelabellist.Count = 0 Then
            devicecontrol.Height = boxh + bordery
            Exit Sub
        End If

        Dim maxx As Int32 = Width - gapx
        ' Boxes per row. Example: Width 400, gapx 25, boxw 39 gives maxx 375 and 9 per row;
        ' controlwidth is 9*39+1 = 352, and with no scrollbar beginx is (400-352)\2 = 24.
        Dim aantal As Int32 = maxx \ boxw
        If aantal > devicelabellist.Count Then aantal = devicelabellist.Count
        ' Keeps at least one box per row on a very narrow control, which also avoids a Mod by zero
        ' below.
        If aantal = 0 Then aantal = 1
        Dim controlwidth As Int32 = aantal * boxw + borderx
        Dim vscrollpresent As Boolean = devicepanel.VerticalScroll.Visible
        Dim beginx As Int32 = ((If(vscrollpresent, maxx, Width) - controlwidth) \ 2)

        Dim currentx As Int32 = beginx
        Dim currenty As Int32 = 0
        Dim drawcount As Int32
        For i As Int32 = 0 To devicelabellist.Count - 1
            devicelabellist(i).Location = New Point(currentx, currenty)

            If Not issearchvisible Then
                devicelabellist(i).Visible = True
            Else
                Dim searchtext As String = devicelabellist(i).SearchText
                Dim found As Boolean = True
                For j As Int32 = 0 To searchwords.Length - 1
                    ' A word must appear somewhere in "id name", ignoring case; the first miss
                    ' hides the box.
                    If searchtext.IndexOf(searchwords(j), StringComparison.OrdinalIgnoreCase) = -1 Then
                        found = False
                        Exit For
                    End If
                Next
                devicelabellist(i).Visible = found
            End If

            ' Hidden boxes keep the last position but do not advance it, so visible boxes close up
            ' without holes.
            If devicelabellist(i).Visible Then
                currentx += boxw
                If (drawcount + 1) Mod aantal = 0 Then
                    currentx = beginx
                    currenty += boxh
                End If
                drawcount += 1
            End If
        Next

        ' The last box's Y already includes any row break from the loop, so this height covers all
        ' visible rows.
        devicecontrol.Height = devicelabellist(devicelabellist.Count - 1).Location.Y + boxh + bordery

        ' Changing the height can show or hide the panel's scrollbar, which changes the centring
        ' width; one more pass uses the new state.
        If allowrecursive AndAlso devicepanel.VerticalScroll.Visible <> vscrollpresent Then
            updatelayout(False)
            devicecontrol.Refresh()
        End If

    End Sub

    Private Function createdefaultbox() As DeviceBox

        Dim box As New DeviceBox
        box.Location = New Point(0, 0)
        box.Size = New Size(boxwidth, boxheight)
        box.BackColor = Skin.KNOWNCOLORS.SKINFACEDARKERCOLOR
        box.ForeColor = Me.ForeColor
        box.Text = ""
        box.Font = devicecontrol.Font

        Return box

    End Function

    Private Sub devicecontrol_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles devicecontrol.Paint

        ' Every visible box is drawn with its text centred in both directions.
        Dim format As New StringFormat()
        format.Alignment = StringAlignment.Center
        format.LineAlignment = StringAlignment.Center
        For i = 0 To devicelabellist.Count - 1
            If devicelabellist(i).Visible Then devicelabellist(i).Paint(e.Graphics, format)
        Next
        format.Dispose()

    End Sub

    Private Function getdeviceindex(ByVal p As Point) As Int32

        ' Int32.MinValue is the X used by the synthetic leave event, and it never hits a box.
        If p.X = Int32.MinValue Then Return -1

        For i As Int32 = 0 To devicelabellist.Count - 1
            ' Only visible boxes can be hit, so boxes hidden by search cannot be hovered or
            ' clicked.
            If devicelabellist(i).Visible AndAlso devicelabellist(i).Contains(p) Then Return i
        Next
        Return -1

    End Function

    Private Sub devicecontrol_MouseMove(ByVal sender As Object, _
                                        ByVal e As System.Windows.Forms.MouseEventArgs) _
                                        Handles devicecontrol.MouseMove

        Dim newindex As Int32 = getdeviceindex(e.Location)
        Dim change As Boolean
        ' Hover visuals change only when the box under the mouse changes. Filler boxes are tracked
        ' as hovered but get no hover colour or info.
        If newindex <> devicehoverindex Then
            If devicehoverindex > -1 Then
                Dim box As DeviceBox = devicelabellist(devicehoverindex)
                If box.Text <> "" Then
                    devicemouseleavehandler(box)
                    change = True
                End If
            End If
            If newindex > -1 Then
                Dim box As DeviceBox = devicelabellist(newindex)
                If box.Text <> "" Then
                    devicemouseenterhandler(box)
                    change = True
                End If
            End If
            devicehoverindex = newindex
            If change Then
                devicecontrol.Refresh()
            End If
        End If

        'dragmoved
        If e.X <> Int32.MinValue AndAlso dragmouseflag Then
            Dim screenpoint = devicecontrol.PointToScreen(New Point(e.X, e.Y))
            RaiseEvent DragMoved(screenpoint)
        End If

    End Sub

    Private Sub devicecontrol_MouseDown(ByVal sender As Object, _
                                  ByVal e As System.Windows.Forms.MouseEventArgs) _
                                  Handles devicecontrol.MouseDown

        Dim index As Int32 = getdeviceindex(e.Location)
        ' Stored even when -1, so a later mouse up over empty space does nothing.
        devicedownindex = index
        If index = -1 Then Exit Sub

        Dim box As DeviceBox = devicelabellist(index)
        Dim change As Boolean
        devicemousedownhandler(index, box, e, change)

        If change Then
            devicecontrol.Refresh()
        End If

    End Sub

    Private Sub devicecontrol_MouseUp(ByVal sender As Object, _
                                      ByVal e As System.Windows.Forms.MouseEventArgs) _
                                      Handles devicecontrol.MouseUp

        devicemouseuphandler(e)

    End Sub

    Private Sub devicecontrol_MouseLeave(ByVal sender As Object, _
                                         ByVal e As System.EventArgs) _
                                         Handles devicecontrol.MouseLeave

        ' Leaving is treated as a move to an impossible point: the hover box is left and no drag
        ' move is raised.
        devicecontrol_MouseMove(sender, New MouseEventArgs(MouseButtons.Left, 0, Int32.MinValue, 0, 0))

    End Sub

    Private Sub devicemouseenterhandler(ByVal box As DeviceBox)

        ' Hover colour depends on the mark count; the special box is looked up as id 1000 since
        ' its text is "N".
        Dim devicenumber As Short
        If showspecial Then
            devicenumber = 1000
        Else
            devicenumber = ToShort(box.Text, True)
        End If

        If Not markcountlist.ContainsKey(devicenumber) Then
            box.BackColor = hovercolor
        Else
            box.BackColor = markhovercolor
        End If

        If EnableAutoFill Then
            ' The image sits near the box's top right corner. The panel's scroll offset is added
            ' so it stays on the box when the panel is scrolled.
            autofillimage.Location = New Point(box.Right - autofillimage.Width - autofillimage.Height, box.Location.Y + autofillimage.Height + devicepanel.AutoScrollPosition.Y)
            autofillimage.Visible = True
        End If

        If Not showspecial Then
            ' The row is looked up again on each hover; if it is gone, colours change but the info
            ' labels are left as they were.
            Dim deviceinfo() As MainServerDataSet.DEVICESRow = admincontext.servers(mainservercontext).serverdataset.DEVICES.Select("id=" + atscomm.Converter.ToString(devicenumber))
            If deviceinfo.Length = 0 Then Exit Sub
            Dim info As String = deviceinfo(0).name
            If showaddress Then
                info += " (" + (deviceinfo(0).address) + " - port " + CStr(CInt(deviceinfo(0).port)) + ")"
            End If
            idlabel.Text = atscomm.Converter.ToString(devicenumber)
            devicelabel.Text = info
        End If

    End Sub

    Private Sub devicemouseleavehandler(ByVal box As DeviceBox)

        Dim devicenumber As Short
        If Not showspecial Then
            devicenumber = ToShort(box.Text, True)
        Else
            devicenumber = 1000
        End If
        If Not markcountlist.ContainsKey(devicenumber) Then
            box.BackColor = basecolor
        Else
            box.BackColor = markbasecolor
        End If
        If EnableAutoFill Then autofillimage.Visible = False
        idlabel.Text = ""
        devicelabel.Text = ""

    End Sub

    Private Sub devicemousedownhandler(ByVal index As Int32, ByVal box As DeviceBox, ByVal e As MouseEventArgs, ByRef refresh As Boolean)

        ' Filler boxes have empty text and can never be selected.
        Dim isempty As Boolean = box.Text = ""
        Select Case SelectionMode

            Case 0
                'do nothing

            Case 1
                '---------------------------------------------------
                'simple selection
                '---------------------------------------------------
                If isempty Then Exit Sub
                ' The new box's colour is set below; the previous one is restored here.
                resetsimpleselection()
                If Not showspecial Then
                    selecteddeviceid = ToShort(box.Text, True)
                Else
                    selecteddeviceid = 1000
                End If
                devicelabellist(index).ForeColor = Skin.KNOWNCOLORS.SKINSELECTCOLORMODERNHIGH
                refresh = True

            Case 2
                '---------------------------------------------------
                'extended selection
                '---------------------------------------------------
                refresh = True
                ' Modifier keys are read when the button goes down, not from the mouse event.
                Dim ctrldown As Boolean = ((ModifierKeys And Keys.Control) = Keys.Control)
                Dim shiftdown As Boolean = ((ModifierKeys And Keys.Shift) = Keys.Shift)

                dragkeyflag = True
                ' Shift extends the selection from its first or last index to the clicked box,
                ' adding only boxes with text. Example: selection {4,5} and a click on 8 adds 6, 7
                ' and 8; a click on 2 adds 2 and 3. A click inside the range adds nothing.
                If shiftdown Then
                    If isempty Then Exit Sub
                    If selectedindexlist.Count = 0 Then
                        selectedindexlist.Add(index)
                        devicelabellist(index).ForeColor = Skin.KNOWNCOLORS.SKINSELECTCOLORMODERNHIGH
                    Else
                        Dim previousindex As Int32 = selectedindexlist(0)
                        Dim lastindex As Int32 = selectedindexlist(selectedindexlist.Count - 1)
                        If index < previousindex Then
                            For i As Int32 = index To previousindex - 1
                                If devicelabellist(i).Text <> "" Then
                                    selectedindexlist.Add(i)
                                    devicelabellist(i).ForeColor = Skin.KNOWNCOLORS.SKINSELECTCOLORMODERNHIGH
                                End If
                            Next
                        End If
                        If index > lastindex Then
                            For i As Int32 = lastindex + 1 To index
                                If devicelabellist(i).Text <> "" Then
                                    selectedindexlist.Add(i)
                                    devicelabellist(i).ForeColor = Skin.KNOWNCOLORS.SKINSELECTCOLORMODERNHIGH
                                End If
                            Next
                        End If
                        ' Keeping the list sorted makes its first and last items the range ends
                        ' for the next Shift click.
                        selectedindexlist.Sort()
                    End If
                ElseIf ctrldown Then
                    If isempty Then Exit Sub
                    ' Ctrl toggles one box without touching the rest of the selection.
                    If selectedindexlist.Contains(index) Then
                        selectedindexlist.Remove(index)
                        devicelabellist(index).ForeColor = Me.ForeColor
                    Else
                        selectedindexlist.Add(index)
                        devicelabellist(index).ForeColor = Skin.KNOWNCOLORS.SKINSELECTCOLORMODERNHIGH
                        selectedindexlist.Sort()
                    End If
                Else
                    ' A plain click keeps the selection when it lands on a selected box, so a
                    ' group can be dragged; otherwise it starts over.
                    dragkeyflag = False
                    If Not selectedindexlist.Contains(index) Then
                        resetextendedselection()
                    End If
                    If isempty Then Exit Sub
                End If

                Dim devicelist As New List(Of Short)
                ' Without a selection the clicked box alone is dragged. A filler box in a range
                ' never gets here, because only boxes with text are added.
                If selectedindexlist.Count = 0 Then
                    devicelist.Add(GetDevice(index))
                Else
                    For i As Int32 = 0 To selectedindexlist.Count - 1
                        devicelist.Add(GetDevice(selectedindexlist(i)))
                    Next
                End If
                RaiseEvent DragStarted(devicelist, e.Button = MouseButtons.Right)
                ' Left set until mouse up, so every move reports DragMoved.
                dragmouseflag = True

            Case Else
                'not supported
        End Select

    End Sub

    Private Sub devicemouseuphandler(ByVal e As MouseEventArgs)

        ' Uses the box pressed, not the box under the pointer, and then checks that the pointer is
        ' still inside it.
        Dim index As Int32 = devicedownindex
        If index = -1 Then Exit Sub
        Dim box As DeviceBox = devicelabellist(index)
        If box.Text = "" Then Exit Sub

        Dim boxrect As Rectangle = box.GetRectangle()
        ' The fill area is the top right corner covered by autofillimage, with a border margin on
        ' each side.
        Dim fillrect As Rectangle = New Rectangle(box.Right - autofillimage.Width - autofillimage.Height - 2 * borderx, box.Location.Y, autofillimage.Width + autofillimage.Height + 2 * borderx, autofillimage.Height + autofillimage.Height + 2 * bordery)

        ' Shift and Ctrl presses leave the selection alone and raise no select or fill.
        If Not dragkeyflag Then
            resetextendedselection()
            devicecontrol.Refresh()
            If boxrect.Contains(e.X, e.Y) Then
                If EnableAutoFill AndAlso fillrect.Contains(e.X, e.Y) Then
                    'device fill
                    RaiseEvent DeviceFill(index)
                Else
                    'selection
                    RaiseEvent DeviceSelected(index, True)
                End If
            End If
        End If

        If dragmouseflag Then
            RaiseEvent DragDropped(devicecontrol.PointToScreen(New Point(e.X, e.Y)))
        End If
        ' Cleared even when the press was on a filler box or outside the box, so no drag outlives
        ' the mouse up.
        dragmouseflag = False

    End Sub

    Private Sub previousbutton_Click(ByVal sender As System.Object, _
                                 ByVal e As System.EventArgs) _
                                 Handles previousbutton.Click

        'veranderen
        If mainservercontext = -1 Then Exit Sub
        Dim servercontext As Short = getnextservercontext(-1)
        If servercontext <= -1 Then Exit Sub

        'open server
        OpenServer(admincontext, servercontext)

    End Sub

    Private Sub nextbutton_Click(ByVal sender As System.Object, _
                                 ByVal e As System.EventArgs) _
                                 Handles nextbutton.Click

        'veranderen
        Dim servercontext As Short = getnextservercontext(1)
        If servercontext <= -1 Then Exit Sub

        'open server
        OpenServer(admincontext, servercontext)

    End Sub

    Private Sub serverlabel_Click(ByVal sender As System.Object, _
                                  ByVal e As System.EventArgs) _
                                  Handles serverlabel.Click

        ' CBool of an unset Tag gives False, so the list is available until LockServer(True) is
        ' called.
        If CBool(serverlabel.Tag) Then Exit Sub
        RaiseEvent ServerList()

    End Sub

    Private Sub docker_SizeChanged(ByVal sender As System.Object, _
                                   ByVal e As System.EventArgs) _
                                   Handles docker.SizeChanged

        Dim margin As Int32 = CInt(8.0F * Skin.monitordpixfactor)

        devicelabel.Top = idlabel.Top
        serverlabel.Top = idlabel.Top
        previousbutton.Top = nextbutton.Top

        ' Space left for the device and server labels after the id label, both buttons and four
        ' margins.
        Dim space As Int32 = Width - idlabel.Width - previousbutton.Width - nextbutton.Width - 4 * margin
        ' Split 60/40, with the server label capped at 240 scaled pixels. Example at factor 1:
        ' space 700 gives 420 and 280; the extra 40 moves, giving 460 and 240.
        Dim devicelabelwidth As Int32 = CInt(0.6 * space)
        Dim serverlabelwidth As Int32 = space - devicelabelwidth

        Dim frac As Int32 = serverlabelwidth - CInt(240.0F * Skin.monitordpixfactor)
        If frac > 0 Then
            devicelabelwidth += frac
            serverlabelwidth -= frac
        End If
        devicelabel.Width = devicelabelwidth : serverlabel.Width = serverlabelwidth
        previousbutton.Left = devicelabel.Left + devicelabel.Width + margin
        serverlabel.Left = previousbutton.Left + previousbutton.Width + margin
        updatelayout()

        devicecontrol.Refresh()

    End Sub

    Private Sub searchtextbox_TextChanged(ByVal sender As System.Object, _
                                          ByVal e As System.EventArgs) _
                                          Handles searchtextbox.TextChanged

        'auto search timer
        searchtimer.Enabled = False
        ' Disabling and enabling again restarts the countdown, so the search runs only after
        ' typing pauses.
        searchtimer.Enabled = True

    End Sub

    Private Sub searchtimer_Tick(ByVal sender As System.Object, _
                                 ByVal e As System.EventArgs) _
                                 Handles searchtimer.Tick

        'search
        searchtimer.Enabled = False
        ' Words are parsed before layout, because updatelayout only reads searchwords.
        parsesearchphrase()
        updatelayout()
        devicecontrol.Refresh()

    End Sub

    Private Sub parsesearchphrase()

        Dim phrase As String = searchtextbox.Text.Trim
        Dim linkwords As New List(Of String)

        'find content between string signs ("")

        Do
            ' Each quoted part is kept as one search term and cut from the phrase. Example: 12
            ' "front door" gives the terms "front door" and "12". A quote with no closing quote
            ' ends the loop and stays inside a word.
            Dim index As Int32 = phrase.IndexOf(""""c)
            If index > -1 Then
                Dim endindex As Int32 = phrase.IndexOf(""""c, index + 1)
                If endindex > -1 Then
                    Dim text As String = phrase.Substring(index + 1, endindex - index - 1)
                    If text <> "" Then linkwords.Add(text)
                    ' Removing the quoted text joins its two sides; the split on spaces below
                    ' still separates them if spaces were around the quotes.
                    phrase = phrase.Substring(0, index) + phrase.Substring(endindex + 1)
                Else
                    Exit Do
                End If
            Else
                Exit Do
            End If
        Loop

        'splits other words based on space
        Dim words() As String = phrase.Trim.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        ' Quoted terms come first, but order does not matter, since every term must match.
        linkwords.AddRange(words)

        'stel zoekwoorden samen
        searchwords = linkwords.ToArray

    End Sub

#End Region

    Private Sub ucDeviceViewer_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' The prompt text is shown while the search box is empty.
        searchtextbox.Properties.NullValuePrompt = GetText("common", 42)
        searchtextbox.Properties.NullValuePromptShowForEmptyValue = True

    End Sub

End Class
