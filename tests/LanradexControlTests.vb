Imports System.Reflection
Imports lanradex

''' <summary>
''' Input as a control's window gives it: the protected OnMouseDown, OnKeyDown and the like, which
''' raise the events the lanradex controls handle. Host shows the controls on a skin form, as the
''' program does (their tooltips need it).
''' </summary>
Public Module LanradexInput
    ''' <summary>
    ''' Looks up the protected handler named "On" plus name, such as OnMouseDown or OnKeyDown, whose
    ''' one parameter has e's runtime type. The lookup goes through the control's own runtime type,
    ''' so inherited and overriding handlers are both found. Invoking it runs the control's own
    ''' handling and raises its events as window input would, with no message loop or screen
    ''' coordinates involved.
    ''' </summary>
    Public Sub Raise(ByVal target As Control, ByVal name As String, ByVal e As EventArgs)
        target.GetType.GetMethod("On" & name, BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {e.GetType}, Nothing).Invoke(target, {e})
    End Sub

    ''' <summary>
    ''' Name is the handler's suffix, so "Down", "Move" and "Up" reach OnMouseDown, OnMouseMove and
    ''' OnMouseUp; x and y are client coordinates of target. The args always carry one click and no
    ''' wheel delta. Moves carry the button too, so a control that checks e.Button while moving sees
    ''' it held.
    ''' </summary>
    Public Sub Mouse(ByVal target As Control, ByVal name As String, ByVal x As Integer, ByVal y As Integer, Optional ByVal button As MouseButtons = MouseButtons.Left)
        Raise(target, "Mouse" & name, New MouseEventArgs(button, 1, x, y, 0))
    End Sub

    ''' <summary>
    ''' Searches every descendant, not only direct children, and returns the first control with that
    ''' name. When none is found, indexing the empty result throws IndexOutOfRangeException; a
    ''' control of another type makes CType throw InvalidCastException.
    ''' </summary>
    Public Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return CType(parent.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>
    ''' Showing the form creates the window handles, and DoEvents then handles pending layout and
    ''' paint messages, so tests read settled controls. The green background shows wherever a hosted
    ''' control leaves pixels unpainted, as the rounded panel test checks. Callers dispose the form
    ''' with Using.
    ''' </summary>
    Public Function Host(ByVal ParamArray controls() As Control) As atsskin.fSkin
        Dim form As New atsskin.fSkin With {.ClientSize = New Size(900, 400), .BackColor = Color.Green}
        form.Controls.AddRange(controls)
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>
    ''' DrawToBitmap renders the control at its current size without reading the screen, so pixel
    ''' checks do not depend on where the window sits; the caller owns and disposes the bitmap.
    ''' </summary>
    Public Function Pixels(ByVal target As Control) As Bitmap
        Dim bitmap As New Bitmap(target.Width, target.Height)
        target.DrawToBitmap(bitmap, New Rectangle(Point.Empty, target.Size))
        Return bitmap
    End Function
End Module

''' <summary>
''' Each test builds one control, hosts it, and drives it only through its public methods and the
''' helpers above. It records every event it raises as a string, so the last assertion checks both
''' the values and their order.
''' </summary>
Public Class LanradexControlTests
    <Fact>
    Public Sub PTZPadAndZoomReportMousePositionsAndSpringBack()
        ' The pad reports values from -20 to 20, with source 2 for the mouse. Pressing its top
        ' left corner (0, 0) gives pan -20 and tilt 20, and (58, 58) gives 0, 0. The second move
        ' to the same point adds nothing, (500, -9) off the pad is clamped to 20, 20, and
        ' releasing springs back to 0, 0.
        Dim ptz As New PTZControl
        Dim seen As New List(Of String)
        AddHandler ptz.PanTiltChanged, Sub(pan, tilt, source) seen.Add($"pt {pan} {tilt} {source}")
        AddHandler ptz.ZoomChanged, Sub(zoom, source) seen.Add($"z {zoom} {source}")
        Using form = Host(ptz)
            Dim pad As Label = Find(Of Label)(ptz, "mainlabel"), zoom As Label = Find(Of Label)(ptz, "zoomlabel")
            Mouse(pad, "Down", 0, 0)
            Mouse(pad, "Move", 58, 58)
            Mouse(pad, "Move", 58, 58)
            Mouse(pad, "Move", 500, -9)
            Mouse(pad, "Up", 500, -9)
            ' Pressing the zoom label at y 115 reports zoom -20, and releasing returns it to 0.
            Mouse(zoom, "Down", 0, 115)
            Mouse(zoom, "Up", 0, 115)
            ' External calls report the source passed in, 1, and are clamped the same way: pan -35
            ' becomes -20 and zoom 99 becomes 20. Once the control is disabled, ExternalPanTilt
            ' reports nothing, yet Reset still reports pan, tilt and zoom as 0 with source 0.
            ptz.ExternalPanTilt(-35, 5, 1)
            ptz.ExternalZoom(99, 1)
            ptz.Enabled = False
            ptz.ExternalPanTilt(3, 3, 1)
            ptz.Reset()
        End Using
        Assert.Equal({"pt -20 20 2", "pt 0 0 2", "pt 20 20 2", "pt 0 0 2", "z -20 2", "z 0 2", "pt -20 5 1", "z 20 1", "pt 0 0 0", "z 0 0"}, seen)
    End Sub

    <Fact>
    Public Sub PresetLabelsReportThePresetsOfTheServer()
        Dim context As MasterAdminContext = LoginAs("admin", "admin")
        Dim presets As New PresetControl
        Dim seen As New List(Of String)
        AddHandler presets.Preset, Sub(id, edit, button) seen.Add($"{id} {edit} {button}")
        Using form = Host(presets)
            ' The labels are filled from the server's PRESETS rows, and a left press on
            ' presetlabel2 reports preset 2.
            presets.Open(context.servers(0).serverdataset.PRESETS.Select())
            Dim door As Label = Find(Of Label)(presets, "presetlabel2"), third As Label = Find(Of Label)(presets, "presetlabel3")
            ' Entering a label lights it with the skin's light face color and shows the left
            ' tooltip owned by the host form; leaving hides it. Single throws if the form owns no
            ' such tooltip or more than one.
            Raise(door, "MouseEnter", EventArgs.Empty)
            Assert.Equal(atsskin.Skin.KNOWNCOLORS.SKINFACELIGHTCOLOR, door.BackColor)
            Assert.True(Application.OpenForms.OfType(Of atsskin.ToolTipLeft).Single(Function(tip) tip.Owner Is form).Visible)
            Raise(door, "MouseLeave", EventArgs.Empty)
            Assert.False(Application.OpenForms.OfType(Of atsskin.ToolTipLeft).Single(Function(tip) tip.Owner Is form).Visible)
            ' Outside setup, a left press on the second label reports "2 False Left", while the
            ' third label reports nothing. TrySelectPreset(1) reports preset 1 as a left press,
            ' and TrySelectPreset(3) reports nothing.
            Mouse(door, "Down", 1, 1)
            Mouse(third, "Down", 1, 1)
            presets.TrySelectPreset(1)
            presets.TrySelectPreset(3)
            ' In setup the edit flag becomes True. A left press on the third label now reports 3,
            ' its right press reports nothing, and a right press on the second label reports 2
            ' with Right. After Close(True) the control is no longer open and a press reports
            ' nothing.
            presets.Setup(True)
            Mouse(third, "Down", 1, 1)
            Mouse(third, "Down", 1, 1, MouseButtons.Right)
            Mouse(door, "Down", 1, 1, MouseButtons.Right)
            presets.Close(True)
            Mouse(door, "Down", 1, 1)
            Assert.False(presets.IsOpen)
        End Using
        Assert.Equal({"2 False Left", "1 False Left", "3 True Left", "2 True Right"}, seen)
    End Sub

    <Fact>
    Public Sub OutputLabelsAskForPulsesAndOffOfTheirOutputs()
        Dim outputs As New OutputsControl
        Dim seen As New List(Of String)
        AddHandler outputs.Activate, Sub(output, pulse, persist) seen.Add($"{output} {pulse} {persist}")
        Using form = Host(outputs)
            ' The names, the output numbers and 10 are handed in together; the first label's left
            ' press reports output 2 with pulse 10 and persist True.
            outputs.Open({"Gate", "Siren", "Lost"}, {2, 7, 9}, 10)
            Dim first As Label = Find(Of Label)(outputs, "outputlabel1"), third As Label = Find(Of Label)(outputs, "outputlabel3")
            Mouse(first, "Down", 1, 1)
            ' The four presses yield three entries. Besides the first, the list gains output 2
            ' with pulse -1 and persist False, and output 7 with pulse 10 and persist True, so one
            ' press raises nothing.
            Mouse(Find(Of Label)(outputs, "outputlabel2"), "Down", 1, 1)
            Mouse(Find(Of Label)(outputs, "outputlabel2"), "Down", 1, 1, MouseButtons.Right)
            ' Six clicks on the next button leave the first label reading "5".
            For i As Integer = 1 To 6
                Find(Of atsskin.SkinButton)(outputs, "nextbutton").PerformClick()
            Next
            Assert.Equal("5", first.Text)
            Mouse(third, "Down", 1, 1)
        End Using
        Assert.Equal({"2 10 True", "2 -1 False", "7 10 True"}, seen)
    End Sub

    <Fact>
    Public Sub LoginPanelHandsItsEntriesToTheProgramsLogin()
        Dim serveraddress As String = Address()
        Dim panel As New ucLogin
        Dim seen As New List(Of String)
        ' The handler also calls the program's Login with the same entries and records its result;
        ' the "" that follows the entries marks a login that Login accepted.
        AddHandler panel.Login, Sub(user, password, server, forced)
                                    seen.Add($"{user} {password} {server} {forced}")
                                    seen.Add(galvefen.Login(server, user, password))
                                End Sub
        Using form = Host(panel)
            panel.LoadTexts()
            panel.LoadHistory(New List(Of String) From {serveraddress})
            Assert.Equal(galvefen.GetText("ucLogin", 1), Find(Of Label)(panel, "Label1").Text)
            Dim user As atsskin.SkinTextBox = Find(Of atsskin.SkinTextBox)(panel, "TextBox1"), password As atsskin.SkinTextBox = Find(Of atsskin.SkinTextBox)(panel, "TextBox2")
            ' The user box holds " guard " with spaces, yet the event carries "guard", so the
            ' panel trims the user name before raising Login.
            user.Text = " guard "
            password.Text = "guard"
            ' Enter is pressed twice but the list holds a single login, so after the first Enter
            ' no further login is raised until LoginEnabled is set True again. By then the
            ' password box is empty.
            Raise(password, "KeyDown", New KeyEventArgs(Keys.Enter))
            Raise(password, "KeyDown", New KeyEventArgs(Keys.Enter))
            panel.LoginEnabled = True
            Assert.Equal("", password.Text)
        End Using
        Assert.Equal({$"guard guard {serveraddress} False", ""}, seen)
        ' After the accepted login, the shared context reports the group OPERATOR for this user.
        Assert.Equal("OPERATOR", galvefen.maincontext.group)
    End Sub

    <Fact>
    Public Sub SchedulerDragPaintsTheQuartersOfTheActiveCategory()
        Address()
        ' The program's folder ends with a slash in the program; the test domain's leaves it off.
        galvefen.cursorpath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c) & "/"
        Dim scheduler As New ucScheduler
        Dim changed As Integer
        AddHandler scheduler.Changed, Sub() changed += 1
        Using form = Host(scheduler)
            ' Category 0 is "Off" and 1 is "Motion"; a day string holds one digit per quarter
            ' hour, 96 per day.
            scheduler.Setup({"Mo", "Tu", "We", "Th", "Fr", "Sa", "Su"}, {New List(Of String) From {"Off"}, New List(Of String) From {"Motion"}}, scheduler.COLORSCHEME1, False)
            scheduler.Clear()
            scheduler.EnableScheduler(True)
            ' The second radio button makes Motion, digit 1, the category a left drag paints.
            Find(Of RadioButton)(scheduler, "RadioButton2").Checked = True
            Dim grid As CoreFixPanel = Find(Of CoreFixPanel)(scheduler, "docker")
            ' At 96 dots per inch the grid starts at x 52 and y 30; quarters are 8 wide, days 28 apart.
            Mouse(grid, "Down", 52 + 4 * 8 + 1, 63)
            Mouse(grid, "Move", 52 + 7 * 8 + 1, 63)
            ' During the drag the tip shows where the quarter under the pointer ends: quarter 7
            ' runs from 01:45 to 02:00, so the tip reads "02 : 00".
            Assert.Equal("02 : 00", Find(Of Label)(scheduler, "tiplabel").Text)
            Assert.NotEqual(Cursors.Default, grid.Cursor)
            Mouse(grid, "Up", 52 + 7 * 8 + 1, 63)
            ' The left drag from quarter 4 to quarter 7 paints all four quarters, characters 4 to
            ' 7, with 1.
            Assert.Equal("00001111" & New String("0"c, 88), scheduler.GetDay(1))
            ' A right drag from quarter 6 back to quarter 5 resets both to 0 even though it runs
            ' backwards, leaving only quarters 4 and 7 set.
            Mouse(grid, "Down", 52 + 6 * 8 + 1, 63, MouseButtons.Right)
            Mouse(grid, "Move", 52 + 5 * 8 + 1, 63, MouseButtons.Right)
            Mouse(grid, "Up", 52 + 5 * 8 + 1, 63, MouseButtons.Right)
            Assert.Equal("00001001" & New String("0"c, 88), scheduler.GetDay(1))
            scheduler.Enabled = False
            ' Each finished drag raised Changed once, so the count is 2; the press while disabled
            ' adds nothing.
            Mouse(grid, "Down", 52 + 4 * 8 + 1, 63)
        End Using
        Assert.Equal(2, changed)
    End Sub

    <Fact>
    Public Sub DeviceViewerOpensTheServersAndReportsTheDevicesClicked()
        Dim context As MasterAdminContext = LoginAs("admin", "admin")
        Dim viewer As New ucDeviceViewer With {.SelectionMode = 2}
        Dim seen As New List(Of String)
        AddHandler viewer.ServerChanged, Sub() seen.Add("server " & viewer.mainservercontext)
        AddHandler viewer.ServerList, Sub() seen.Add("list")
        AddHandler viewer.DeviceSelected, Sub(value, isindex) seen.Add($"selected {value} {isindex}")
        AddHandler viewer.DragStarted, Sub(devices, shift) seen.Add($"drag {String.Join(",", devices)} {shift}")
        AddHandler viewer.DragDropped, Sub(screenpoint) seen.Add("dropped")
        Using form = Host(viewer)
            ' Opening the first server reports ServerChanged with context 0.
            viewer.AutoOpenServer(context)
            Dim devices As DrawControl = Find(Of DrawControl)(viewer, "devicecontrol")
            ' Two devices: their boxes sit side by side in the middle of the 400 wide viewer.
            Mouse(devices, "Move", 220, 16)
            ' x 220 lies right of the middle, in the second box, whose label names Parking with
            ' its address and port.
            Assert.Equal("Parking (127.0.0.1 - port 554)", Find(Of Label)(viewer, "devicelabel").Text)
            ' A right press and release on Parking starts a drag reporting device 2 with shift
            ' True, then reports 1 as selected with the index flag True, then the drop.
            Mouse(devices, "Down", 220, 16, MouseButtons.Right)
            Mouse(devices, "Up", 220, 16, MouseButtons.Right)
            ' The next button moves to the second server. ServerChanged reports 1, the server
            ' label reads "Recorder 2", and the viewer's devices 0 and 1 read 1 and 0.
            Find(Of atsskin.SkinButton)(viewer, "nextbutton").PerformClick()
            Assert.Equal({1S, 0S}, {viewer.GetDevice(0), viewer.GetDevice(1)})
            Assert.Equal("Recorder 2", Find(Of Label)(viewer, "serverlabel").Text)
            ' Clicking the server label asks for the server list; after LockServer(True) the same
            ' click reports nothing.
            Raise(Find(Of Label)(viewer, "serverlabel"), "Click", EventArgs.Empty)
            viewer.LockServer(True)
            Raise(Find(Of Label)(viewer, "serverlabel"), "Click", EventArgs.Empty)
        End Using
        Assert.Equal({"server 0", "drag 2 True", "selected 1 True", "dropped", "server 1", "list"}, seen)
    End Sub

    <Fact>
    Public Sub DiskExplorerShowsAPieOfUsedAndFreeSpacePerDrive()
        Address()
        Const GB As Long = 1024L * 1024 * 1024
        Dim disks As New ucDiskExplorer With {.Size = New Size(700, 240)}
        Using form = Host(disks)
            disks.LoadTexts()
            ' Drive D has no total, so its chart stays hidden while C and E show.
            disks.ShowDisks(New List(Of atscommon.cDrive) From {New atscommon.cDrive With {.letter = "C", .total = 400 * GB, .free = 100 * GB}, New atscommon.cDrive With {.letter = "D"}, New atscommon.cDrive With {.letter = "E", .total = 2000 * GB, .free = 1500 * GB}})
            Dim charts As ucPieChart() = {Find(Of ucPieChart)(disks, "chart0"), Find(Of ucPieChart)(disks, "chart1"), Find(Of ucPieChart)(disks, "chart2")}
            Assert.Equal({True, False, True}, charts.Select(Function(chart) chart.Visible))
            Assert.Equal(galvefen.GetText("ucDiskExplorer", 1) & " C", Find(Of Label)(charts(0), "headerlabel").Text)
            ' The footer shows free space, then the total in brackets: for C, 100 GB of 400 GB.
            Assert.Equal(Format(100, "0.00") & " GB [ " & Format(400, "0.00") & " GB ]", Find(Of Label)(charts(0), "footerlabel").Text)
            ' E's sizes are shown in TB, the gigabytes divided by 1024: 1500 / 1024 ≈ 1.46 free
            ' and 2000 / 1024 ≈ 1.95 total. Format builds the expected text, so the decimal
            ' separator follows the current culture.
            Assert.Equal(Format(1.46, "0.00") & " TB [ " & Format(1.95, "0.00") & " TB ]", Find(Of Label)(charts(2), "footerlabel").Text)
            ' Three quarters used, drawn clockwise from the left: only the lower left quarter is free.
            Using bitmap As Bitmap = Pixels(charts(0))
                Dim middle As New Point(bitmap.Width \ 2, bitmap.Height \ 2)
                Assert.Equal(atsskin.Skin.KNOWNCOLORS.SKINSELECTCOLORMODERNHIGH.ToArgb, bitmap.GetPixel(middle.X + 30, middle.Y - 30).ToArgb)
                Assert.Equal(atsskin.Skin.KNOWNCOLORS.SKINTEXTBACKCOLOR.ToArgb, bitmap.GetPixel(middle.X - 30, middle.Y + 30).ToArgb)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub LineChartDrawsTheSampledValueAndTheThreshold()
        Dim chart As New ucDynamicLineChart With {.MinValue = 0, .MaxValue = 100, .Size = New Size(200, 100)}
        Using form = Host(chart)
            ' Run(20) starts the chart, and the condition passed to Pump turns true only 500 ms
            ' after started. The pixel checks below find the line at the height of 50 even though
            ' ChangeValue(150), above MaxValue, came later.
            chart.Run(20)
            chart.TresholdValue = 25
            chart.ChangeValue(50)
            chart.ChangeValue(150)
            Dim started As Date = Now
            Pump(Function() (Now - started).TotalMilliseconds > 500)
            ' Height 100 leaves 92 pixels from y 4: value 50 is drawn at y 50, the threshold 25 at y 73.
            Using bitmap As Bitmap = Pixels(chart)
                ' The drawn y is 4 + 92 × (100 − value) / 100, so 50 gives 4 + 46 = 50 and the
                ' threshold 25 gives 4 + 69 = 73. The line shows at x 197, while at x 10, y 50
                ' there is only background.
                Assert.Equal(atsskin.Skin.KNOWNCOLORS.SKINTEXTCOLOR.ToArgb, bitmap.GetPixel(197, 50).ToArgb)
                Assert.Equal(atsskin.Skin.KNOWNCOLORS.SKINSELECTCOLORMODERN.ToArgb, bitmap.GetPixel(10, 73).ToArgb)
                Assert.Equal(atsskin.Skin.KNOWNCOLORS.SKINFACEDARKERCOLOR.ToArgb, bitmap.GetPixel(10, 50).ToArgb)
            End Using
            ' Height 50 leaves 42 pixels: value 50 is drawn at y 25.
            chart.Height = 50
            started = Now
            Pump(Function() (Now - started).TotalMilliseconds > 500)
            Using bitmap As Bitmap = Pixels(chart)
                ' With 42 pixels, 4 + 42 × 50 / 100 = 25.
                Assert.Equal(atsskin.Skin.KNOWNCOLORS.SKINTEXTCOLOR.ToArgb, bitmap.GetPixel(197, 25).ToArgb)
            End Using
            ' After Close, the same pixel shows only the background.
            chart.Close()
            Using bitmap As Bitmap = Pixels(chart)
                Assert.Equal(atsskin.Skin.KNOWNCOLORS.SKINFACEDARKERCOLOR.ToArgb, bitmap.GetPixel(197, 25).ToArgb)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub MessageTextShowsTheIconOfItsStyleAndPadsASingleLine()
        Dim message As New ucMsgTextBox With {.Size = New Size(200, 40)}
        Using form = Host(message)
            Dim icon As SkinImageBox = Find(Of SkinImageBox)(message, "IcImageBox1"), text As Label = Find(Of Label)(message, "Label1")
            ' The warning style gives the icon an image, and a text that fits one line gets a top
            ' padding of 4. Six repetitions of the sentence set the padding to 0. Clear removes
            ' the icon and the text and restores the padding of 4.
            message.Style = messagetypes.warning
            message.Text = "Disk full"
            Assert.NotNull(icon.SkinImage)
            Assert.Equal(4, text.Padding.Top)
            message.Text = String.Join(" ", Enumerable.Repeat("The recording has stopped", 6))
            Assert.Equal(0, text.Padding.Top)
            message.Clear()
            Assert.Null(icon.SkinImage)
            Assert.Equal("", message.Text)
            Assert.Equal(4, text.Padding.Top)
        End Using
    End Sub

    <Fact>
    Public Sub CaptionLabelDragsOnlyPastItsThreshold()
        Dim caption As New CaptionLabel With {.Size = New Size(200, 24)}
        Dim seen As New List(Of String)
        AddHandler caption.DragStarted, Sub() seen.Add("started")
        AddHandler caption.DragMoved, Sub(screenpoint) seen.Add("moved " & caption.PointToClient(screenpoint).X)
        AddHandler caption.DragDropped, Sub(screenpoint) seen.Add("dropped " & caption.PointToClient(screenpoint).X)
        Using form = Host(caption)
            ' Moving 4 right and 3 down from the press starts no drag, and the release reports
            ' nothing. A move 10 right does start one; each later move is reported, and the
            ' release drops. The handlers turn the screen points back into client x, which shows
            ' the reported points are the pointer's own.
            Mouse(caption, "Down", 10, 10)
            Mouse(caption, "Move", 14, 13)
            Mouse(caption, "Up", 14, 13)
            Mouse(caption, "Down", 10, 10)
            Mouse(caption, "Move", 20, 10)
            Mouse(caption, "Move", 30, 10)
            Mouse(caption, "Up", 31, 10)
        End Using
        Assert.Equal({"started", "moved 20", "moved 30", "dropped 31"}, seen)
    End Sub

    <Fact>
    Public Sub PanelsAndDrawingControlsPaintTheirParts()
        Dim panel As New CoreFixPanel With {.Size = New Size(120, 80), .BackColor = Color.Red, .RoundedCorners = 1}
        Dim painted As Integer
        AddHandler panel.CustomPaint, Sub(sender, e) painted += 1
        ' ConformWidth makes the control fit its text: its width is the text measured in a 16
        ' pixel font of the same family, plus 10.
        Dim text As New icDrawText With {.Location = New Point(0, 90), .Size = New Size(10, 20), .ConformWidth = True}
        Dim drawing As New DrawControl With {.Location = New Point(0, 120), .Size = New Size(100, 60), .BackColor = Color.Navy}
        Dim box As New DeviceBox With {.Location = New Point(10, 10), .Size = New Size(40, 30), .BackColor = Color.Yellow, .ForeColor = Color.Black, .Font = drawing.Font}
        ' The box is drawn by the DrawControl's own Paint handler, so it appears in the rendered
        ' bitmap.
        AddHandler drawing.Paint, Sub(sender, e) box.Paint(e.Graphics, New StringFormat)
        Dim scroller As New CoreScrollPanel With {.Location = New Point(200, 0), .Size = New Size(100, 100), .AutoScroll = True}
        Dim far As New TextBox With {.Location = New Point(0, 300)}
        scroller.Controls.Add(far)
        Using form = Host(panel, text, drawing, scroller)
            text.Text = "Recorder"
            Using g As Graphics = text.CreateGraphics, measure As New Font(text.Font.FontFamily, 16.0F, FontStyle.Regular, GraphicsUnit.Pixel)
                Assert.Equal(CInt(g.MeasureString("Recorder", measure).Width) + 10, text.Width)
            End Using
            Using bitmap As Bitmap = Pixels(panel)
                ' With RoundedCorners 1, the top left pixel is left unpainted and the host form's
                ' green shows there, while the bottom left pixel at y 79 is still the panel's red.
                Assert.Equal(Color.Green.ToArgb, bitmap.GetPixel(0, 0).ToArgb)
                Assert.Equal(Color.Red.ToArgb, bitmap.GetPixel(0, 79).ToArgb)
            End Using
            Assert.True(painted > 0)
            Using bitmap As Bitmap = Pixels(drawing)
                ' The box starts at x 10, yet pixel (10, 10) is still navy while (11, 11) is
                ' yellow, so the yellow fill leaves the box's first pixel uncovered. Contains
                ' includes the left edge and excludes the right: x 10 is inside, x 50 = 10 + 40 is
                ' not.
                Assert.Equal(Color.Navy.ToArgb, bitmap.GetPixel(10, 10).ToArgb)
                Assert.Equal(Color.Yellow.ToArgb, bitmap.GetPixel(11, 11).ToArgb)
            End Using
            Assert.True(box.Contains(New Point(10, 10)) AndAlso Not box.Contains(New Point(50, 10)))
            ' Where focus would scroll the panel to a child, it stays where it is.
            Assert.Equal(Point.Empty, scroller.GetType.GetMethod("ScrollToControl", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(scroller, {far}))
        End Using
    End Sub

    <Fact>
    Public Sub OverRectangleEdgeResizesItInRangeUnits()
        Dim area As New Panel With {.Size = New Size(200, 100)}
        Dim frame As New OverRectangle(Color.Blue, True) With {.Tag = 7}
        Dim resized As New List(Of Integer)
        AddHandler frame.Resize, Sub(tag) resized.Add(tag)
        Using form = Host(area)
            frame.AddToControl(area)
            ' With a range of 100 units over the 200 by 100 area, one unit is 2 pixels across and
            ' 1 pixel down. So x 10 and width 50 span pixels 20 to 120, and the 2 pixel right line
            ' sits at 120 − 2 = 118.
            frame.SetRelativeRange(100)
            frame.Enabled = True
            frame.Visible = True
            frame.SetRectangle(New Rectangle(10, 20, 50, 40))
            Dim right As OverLine = Find(Of OverLine)(area, "line3")
            Assert.Equal(New Rectangle(118, 20, 2, 40), right.Bounds)
            Mouse(right, "Down", 1, 5)
            Mouse(right, "Move", 21, 5)
            Mouse(right, "Up", 21, 5)
            Assert.Equal(New Rectangle(138, 20, 2, 40), right.Bounds)
            Assert.Equal(New Rectangle(10, 20, 60, 40), frame.GetRectangle)
            ' Contains works in pixels: x 130 lies within 20 to 140, and y 30 within 20 to 60.
            Assert.True(frame.Contains(130, 30))
        End Using
        ' The one drag raised Resize once, carrying the frame's Tag 7.
        Assert.Equal({7}, resized)
    End Sub

    <Fact>
    Public Sub SelectionRectangleFramesTheSelectedChild()
        Dim panel As New CoreFixPanel With {.Size = New Size(200, 100), .BackColor = Color.Black}
        panel.Controls.Add(New Label With {.Location = New Point(50, 30), .Size = New Size(40, 20)})
        Dim selection As New SelectionRectangle(2, Color.Lime)
        Using form = Host(panel)
            selection.AddToContainer(panel)
            ' A 2 pixel frame drawn 3 pixels outside the label at x 50 covers x 45 and 46, since
            ' 50 − 3 − 2 = 45; pixel 47 is still the panel's black. After DeselectControl the
            ' frame is gone.
            selection.SelectControl(panel.Controls(0), 3)
            Using bitmap As Bitmap = Pixels(panel)
                Assert.Equal({Color.Lime.ToArgb, Color.Black.ToArgb}, {bitmap.GetPixel(45, 30).ToArgb, bitmap.GetPixel(47, 30).ToArgb})
            End Using
            selection.DeselectControl()
            Using bitmap As Bitmap = Pixels(panel)
                Assert.Equal(Color.Black.ToArgb, bitmap.GetPixel(45, 30).ToArgb)
            End Using
        End Using
    End Sub
End Class
