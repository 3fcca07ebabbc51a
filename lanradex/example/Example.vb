''' <summary>
''' Shows every lanradex control in one window. It logs in like the program does, from the command
''' line (-l u:USER p:PASSWORD a:ADDRESS) or through its ucLogin at the address of the settings,
''' feeds each control from the logged-in system and writes every event a control raises to its
''' standard output, one line each.
''' </summary>
Public Class fExample
    Inherits atsskin.fSkin

    ''' <summary>
    ''' All controls are created with the form; the constructor adds them to the window.
    ''' </summary>
    Private WithEvents login As New ucLogin With {.Location = New Point(8, 8)}
    Private WithEvents ptz As New PTZControl With {.Location = New Point(8, 228)}
    Private WithEvents presets As New PresetControl With {.Location = New Point(196, 8)}
    Private WithEvents outputs As New OutputsControl With {.Location = New Point(196, 76)}
    Private message As New ucMsgTextBox With {.Location = New Point(196, 112), .Size = New Size(300, 24)}
    Private WithEvents caption As New CaptionLabel With {.Location = New Point(196, 144), .Size = New Size(300, 24), .BackColor = atsskin.Skin.KNOWNCOLORS.SKINFACEDARKERCOLOR}
    Private drawtext As New icDrawText With {.Location = New Point(196, 176), .Size = New Size(100, 28), .ConformWidth = True}
    Private WithEvents drawing As New DrawControl With {.Location = New Point(196, 216), .Size = New Size(300, 128), .BackColor = atsskin.Skin.KNOWNCOLORS.SKINFACEPRESSCOLOR}
    ''' <summary>
    ''' Never added to Controls; drawing_Paint paints it into the drawing's graphics.
    ''' </summary>
    Private device As New DeviceBox With {.Location = New Point(8, 8), .Size = New Size(120, 32), .BackColor = atsskin.Skin.KNOWNCOLORS.SKINFACECHECKCOLOR, .ForeColor = atsskin.Skin.KNOWNCOLORS.SKINTEXTCOLOR}
    ''' <summary>
    ''' Added to drawing in the constructor and shown there as a rectangle.
    ''' </summary>
    Private WithEvents frame As New OverRectangle(atsskin.Skin.KNOWNCOLORS.SKINSELECTCOLORMODERNHIGH, True)
    Private WithEvents viewer As New ucDeviceViewer With {.Location = New Point(520, 8), .SelectionMode = 2, .EnableAutoFill = True}
    ''' <summary>
    ''' ptz_PanTiltChanged feeds pan values into the chart, which is bounded to -20 through 20.
    ''' </summary>
    Private chart As New ucDynamicLineChart With {.Location = New Point(520, 132), .MinValue = -20, .MaxValue = 20}
    Private disks As New ucDiskExplorer With {.Location = New Point(940, 8), .Size = New Size(340, 190)}
    Private scroller As New CoreScrollPanel With {.Location = New Point(940, 212), .Size = New Size(340, 132), .AutoScroll = True}
    ''' <summary>
    ''' Placed inside scroller and filled with one label per weekday.
    ''' </summary>
    Private panel As New CoreFixPanel With {.Size = New Size(480, 112), .RoundedCorners = 1, .BackColor = atsskin.Skin.KNOWNCOLORS.SKINFACEDARKERCOLOR}
    Private selection As New SelectionRectangle(2, atsskin.Skin.KNOWNCOLORS.SKINSELECTCOLORMODERNHIGH)
    Private WithEvents scheduler As New ucScheduler With {.Location = New Point(8, 356)}

    ''' <summary>
    ''' Settings must be loaded first: Login needs the texts, and ucLogin's history uses
    ''' atslocal.administrator.
    ''' </summary>
    Public Shared Sub Main()
        galvefen.LoadSettings()
        Dim window As New fExample
        Dim auto As Automation = Automation.FromString(Environment.CommandLine)
        ' A command-line login runs before the window is visible, so trylogin skips feed and
        ' fExample_Shown does it.
        If auto IsNot Nothing Then window.trylogin(auto.login.administrator, auto.login.user, auto.login.password)
        Application.Run(window)
    End Sub

    Public Sub New()
        Name = "fExample"
        ClientSize = New Size(1288, 704)
        Controls.AddRange({login, ptz, presets, outputs, message, caption, drawtext, drawing, viewer, chart, disks, scroller, scheduler})
        scroller.Controls.Add(panel)
        For Each text As String In {"Mo", "Tu", "We", "Th", "Fr", "Sa", "Su"}
            ' Each label's x is taken before it is added, at 16 plus 64 times the count: Mo at 16,
            ' Tu at 80, and Su at 400.
            panel.Controls.Add(New Label With {.Text = text, .Size = New Size(32, 24), .Location = New Point(16 + 64 * panel.Controls.Count, 40), .TextAlign = ContentAlignment.MiddleCenter})
            ' Attaches the handler to the label just added, the last one in the collection;
            ' clicking a label moves the selection to it.
            AddHandler panel.Controls(panel.Controls.Count - 1).Click, Sub(sender, e) selection.SelectControl(CType(sender, Control), 2)
        Next
        afterinitialize()
        SkinText = "lanradex example"
        Text = SkinText
        login.LoadTexts()
        ' The history offers only the address from the settings.
        login.LoadHistory(New List(Of String) From {galvefen.atslocal.administrator})
        disks.LoadTexts()
        frame.AddToControl(drawing)
        frame.SetRelativeRange(100)
        frame.Enabled = True
        frame.Visible = True
        frame.SetRectangle(New Rectangle(50, 40, 40, 45))
        selection.AddToContainer(panel)
        ' The first label, Mo, is selected from the start.
        selection.SelectControl(panel.Controls(0), 2)
        scheduler.Setup({"Mo", "Tu", "We", "Th", "Fr", "Sa", "Su"}, {New List(Of String) From {"Off"}, New List(Of String) From {"Motion"}, New List(Of String) From {"Always"}}, scheduler.COLORSCHEME1, False)
        scheduler.Clear()
        scheduler.EnableScheduler(True)
        chart.Run(200)
        chart.TresholdValue = 0
    End Sub

    ''' <summary>
    ''' Logs in with the program's own login and, once the window is up, feeds the controls.
    ''' </summary>
    Private Sub trylogin(ByVal address As String, ByVal username As String, ByVal password As String)
        Dim errortext As String = galvefen.Login(address, username, password)
        report("login", address, username, If(errortext = "", "ok", errortext))
        message.Style = If(errortext = "", messagetypes.information, messagetypes.critical)
        message.Text = If(errortext = "", galvefen.maincontext.administratorservername & " - " & username, errortext)
        ' Feeds only when the window is already visible; otherwise fExample_Shown does it.
        If errortext = "" AndAlso Visible Then feed()
    End Sub

    Private Sub feed()
        Dim context As MasterAdminContext = galvefen.maincontext
        ' Needs at least one server in serverids and at least one DEVICES row on that first
        ' server; otherwise feed throws.
        Dim first As CameraServer = context.servers(context.serverids(0) - 1)
        viewer.AutoOpenServer(context)
        presets.Open(first.serverdataset.PRESETS.Select())
        outputs.Open({"Relay", "Siren", "Light"}, Nothing, 5)
        ' The drives of all servers are shown together.
        disks.ShowDisks(context.serverids.SelectMany(Function(id) context.servers(id - 1).drives).ToList)
        caption.CaptionText = "Server|" & first.name
        caption.CaptionTextRight = context.version
        caption.SetIndicator(0, If(first.online, Color.LimeGreen, Color.Red))
        drawtext.Text = context.administratorservername
        Dim row As atscommon.MainServerDataSet.DEVICESRow = first.serverdataset.DEVICES(0)
        device.Text = atscomm.Converter.ToString(row.id) & " " & row.name
        drawing.Refresh()
    End Sub

    Private Shared Sub report(ByVal name As String, ByVal ParamArray values() As Object)
        ' Values are joined with spaces: report("PTZControl.ZoomChanged", 3, 1) prints
        ' "PTZControl.ZoomChanged 3 1".
        Console.WriteLine(name & " " & String.Join(" ", values))
    End Sub

    Private Sub fExample_Shown(sender As atsskin.fSkin) Handles MyBase.Shown
        ' The legend under the grid is anchored to the bottom; it follows the height once the handles exist.
        scheduler.Height = 340
        ' Covers the case where the command-line login succeeded before the window was shown.
        If galvefen.maincontext IsNot Nothing Then feed()
    End Sub

    Private Sub drawing_Paint(sender As Object, e As PaintEventArgs) Handles drawing.Paint
        Using format As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
            ' The device box takes the drawing's font on every paint.
            device.Font = drawing.Font
            device.Paint(e.Graphics, format)
        End Using
    End Sub

    Private Sub login_Login(username As String, password As String, servername As String, forced As Boolean) Handles login.Login
        report("ucLogin.Login", username, servername, forced)
        trylogin(servername, username, password)
        ' Login is re-enabled after each attempt, whether it succeeded or failed.
        login.LoginEnabled = True
    End Sub

    Private Sub login_Password(password As String) Handles login.Password
        ' Only the length of the password is printed.
        report("ucLogin.Password", password.Length)
    End Sub

    Private Sub ptz_PanTiltChanged(panvalue As Integer, tiltvalue As Integer, source As Integer) Handles ptz.PanTiltChanged
        report("PTZControl.PanTiltChanged", panvalue, tiltvalue, source)
        ' The pan value becomes the chart's next point.
        chart.ChangeValue(panvalue)
    End Sub

    Private Sub ptz_ZoomChanged(zoomvalue As Integer, source As Integer) Handles ptz.ZoomChanged
        report("PTZControl.ZoomChanged", zoomvalue, source)
    End Sub

    Private Sub presets_Preset(presetid As Integer, editmode As Boolean, button As MouseButtons) Handles presets.Preset
        report("PresetControl.Preset", presetid, editmode, button)
    End Sub

    Private Sub outputs_Activate(output As Integer, pulsetime As Integer, persistflag As Boolean) Handles outputs.Activate
        report("OutputsControl.Activate", output, pulsetime, persistflag)
    End Sub

    Private Sub scheduler_Changed() Handles scheduler.Changed
        report("ucScheduler.Changed")
    End Sub

    Private Sub viewer_DeviceSelected(value As Integer, isindex As Boolean) Handles viewer.DeviceSelected
        ' Adds the device that viewer.GetDevice returns for the selected value.
        report("ucDeviceViewer.DeviceSelected", value, isindex, "device", viewer.GetDevice(value))
    End Sub

    Private Sub viewer_DeviceFill(index As Integer) Handles viewer.DeviceFill
        report("ucDeviceViewer.DeviceFill", index)
    End Sub

    Private Sub viewer_ServerChanged() Handles viewer.ServerChanged
        report("ucDeviceViewer.ServerChanged", viewer.mainservercontext)
    End Sub

    Private Sub viewer_ServerList() Handles viewer.ServerList
        report("ucDeviceViewer.ServerList")
    End Sub

    Private Sub viewer_DragStarted(devicelist As List(Of Short), shift As Boolean) Handles viewer.DragStarted
        ' The dragged device ids are printed comma-separated.
        report("ucDeviceViewer.DragStarted", String.Join(",", devicelist), shift)
    End Sub

    Private Sub viewer_DragMoved(screenpoint As Point) Handles viewer.DragMoved
        report("ucDeviceViewer.DragMoved", screenpoint)
    End Sub

    Private Sub viewer_DragDropped(screenpoint As Point) Handles viewer.DragDropped
        report("ucDeviceViewer.DragDropped", screenpoint)
    End Sub

    Private Sub caption_DragStarted() Handles caption.DragStarted
        report("CaptionLabel.DragStarted")
    End Sub

    Private Sub caption_DragMoved(screenpoint As Point) Handles caption.DragMoved
        report("CaptionLabel.DragMoved", screenpoint)
    End Sub

    Private Sub caption_DragDropped(screenpoint As Point) Handles caption.DragDropped
        report("CaptionLabel.DragDropped", screenpoint)
    End Sub

    Private Sub frame_Resize(tag As Integer) Handles frame.Resize
        ' Prints the tag and the frame's current rectangle after each resize.
        report("OverRectangle.Resize", tag, frame.GetRectangle)
    End Sub
End Class
