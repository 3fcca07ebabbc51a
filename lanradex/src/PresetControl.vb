''' <summary>
''' Shows a page of twelve numbered preset labels over a hundred preset slots and raises Preset when
''' one is picked. Open records which ids exist and their names in the slot arrays. refreshpresets
''' paints the current page from statusoffset, and the previous and next buttons move that offset
''' one page at a time. Mouse handlers highlight existing presets, show their name in the host
''' form's tooltip, and turn clicks into 1-based preset ids. Edit mode is set by Setup and cleared
''' by Close, and it also lets empty slots be clicked.
''' </summary>
Public Class PresetControl
    Inherits atsskin.SkinUserControl

    ''' <summary>
    ''' presetid is 1-based, the slot index plus one. editmode tells whether edit mode was on when
    ''' the event was raised.
    ''' </summary>
    Public Event Preset(ByVal presetid As Integer, ByVal editmode As Boolean, ByVal button As System.Windows.Forms.MouseButtons)

    Private Const PRESETPAGE As Integer = 12

    Private statusedit As Boolean
    Private statusopen As Boolean

    ''' <summary>
    ''' Zero-based slot index shown on the first label. It is always a multiple of PRESETPAGE, from
    ''' 0 up to 96.
    ''' </summary>
    Private statusoffset As Integer

    Private presetlabels() As Label
    ''' <summary>
    ''' Slot i describes preset id i+1. Close ReDims both arrays back to all-False and all-Nothing.
    ''' </summary>
    Private presetflags(99) As Boolean
    Private presetnames(99) As String

    Private host As atsskin.fSkin

    Public Sub New()
        InitializeComponent()
        Call installhandlers()

    End Sub

    ''' <summary>
    ''' Open on an already open control calls Close, which clears statusedit, so Setup must come
    ''' after Open for edit mode to stay on.
    ''' </summary>
    Public Sub Setup(ByVal edit As Boolean)
        statusedit = edit
        ' host is assigned only in OnHandleCreated, so this needs the control's handle to exist
        ' first.
        host.HideToolTip(2)

    End Sub

    Public Sub Open(ByVal presetrows() As atscommon.MainServerDataSet.PRESETSRow)
        ' Reopening starts from empty arrays and returns to the first page.
        If statusopen Then Call Close(True)
        For Each r As atscommon.MainServerDataSet.PRESETSRow In presetrows
            Dim presetid As Integer = r.id
            ' Row ids must lie between 1 and 100, or the index falls outside the arrays.
            presetflags(presetid - 1) = True
            presetnames(presetid - 1) = r.name
        Next
        statusopen = True
        Call refreshpresets()

    End Sub

    Public Sub Close(ByVal resetpage As Boolean)
        If statusopen Then
            host.HideToolTip(2)
            statusedit = False
            ReDim presetflags(99)
            ReDim presetnames(99)
            If resetpage Then Me.statusoffset = 0
            statusopen = False
            Call refreshpresets()
        End If

    End Sub

    Public Sub TrySelectPreset(ByVal presetid As Integer)
        If statusopen Then
            ' In edit mode any id is accepted, even an empty slot; otherwise only existing presets
            ' are. The event reports the call as a left click.
            If statusedit OrElse presetflags(presetid - 1) Then RaiseEvent Preset(presetid, statusedit, Windows.Forms.MouseButtons.Left)
        End If

    End Sub

    Public Function IsOpen() As Boolean
        Return statusopen

    End Function

    Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
        MyBase.OnHandleCreated(e)
        ' Later tooltip calls go through this form.
        host = Me.FindForm
        ' Labels are chained one pixel apart from presetlabel1, the second row one pixel below the
        ' first, so they stay tiled after scaling.
        presetlabel2.Left = presetlabel1.Left + presetlabel1.Width + 1
        presetlabel3.Left = presetlabel2.Left + presetlabel2.Width + 1
        presetlabel4.Left = presetlabel3.Left + presetlabel3.Width + 1
        presetlabel5.Left = presetlabel4.Left + presetlabel4.Width + 1
        presetlabel6.Left = presetlabel5.Left + presetlabel5.Width + 1
        presetlabel8.Left = presetlabel2.Left
        presetlabel9.Left = presetlabel3.Left
        presetlabel10.Left = presetlabel4.Left
        presetlabel11.Left = presetlabel5.Left
        presetlabel12.Left = presetlabel6.Left
        presetlabel8.Top = presetlabel1.Top + presetlabel1.Height + 1
        presetlabel7.Top = presetlabel8.Top
        presetlabel9.Top = presetlabel8.Top
        presetlabel10.Top = presetlabel8.Top
        presetlabel11.Top = presetlabel8.Top
        presetlabel12.Top = presetlabel8.Top

    End Sub

    Private Sub installhandlers()
        ' The handlers read each label's Tag as its position in this array, so the tags must run
        ' from 0 to 11 in this order.
        presetlabels = New Label() {presetlabel1, presetlabel2, presetlabel3, presetlabel4, presetlabel5, presetlabel6, presetlabel7, presetlabel8, presetlabel9, presetlabel10, presetlabel11, presetlabel12}
        For i As Integer = 0 To PRESETPAGE - 1
            AddHandler presetlabels(i).MouseEnter, AddressOf mouseenterhandler
            AddHandler presetlabels(i).MouseLeave, AddressOf mouseleavehandler
            AddHandler presetlabels(i).MouseDown, AddressOf mousedownhandler
        Next

    End Sub

    Private Sub removehandlers()
        For i As Integer = 0 To PRESETPAGE - 1
            RemoveHandler presetlabels(i).MouseEnter, AddressOf mouseenterhandler
            RemoveHandler presetlabels(i).MouseLeave, AddressOf mouseleavehandler
            RemoveHandler presetlabels(i).MouseDown, AddressOf mousedownhandler
        Next

    End Sub

    Private Sub mouseenterhandler(ByVal sender As Object, ByVal e As System.EventArgs)
        If statusopen Then
            Dim presetindex As Integer = DirectCast(sender, Label).Tag
            If presetflags(statusoffset + presetindex) Then
                presetlabels(presetindex).BackColor = atsskin.Skin.KNOWNCOLORS.SKINFACELIGHTCOLOR
                Dim hp As Point = PointToClient(MousePosition)
                ' Offsetting by -Y moves the point to the control's top edge, then 10 more scaled
                ' pixels up. For example, Y=25 with a factor of 1 ends at -10, just above the
                ' control.
                hp.Offset(0, -hp.Y - CInt(10 * atsskin.Skin.monitordpiyfactor))
                host.ShowToolTip(2, PointToScreen(hp), 1, presetnames(statusoffset + presetindex), "", "", Nothing, Nothing)
            End If
        End If

    End Sub

    Private Sub mouseleavehandler(ByVal sender As Object, ByVal e As System.EventArgs)
        If statusopen Then
            Dim presetindex As Integer = DirectCast(sender, Label).Tag
            If presetflags(statusoffset + presetindex) Then
                presetlabels(presetindex).BackColor = atsskin.Skin.KNOWNCOLORS.SKINFACECHECKCOLOR
                host.HideToolTip(2)
            End If
        End If

    End Sub

    Private Sub mousedownhandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If statusopen Then
            Dim presetindex As Integer = DirectCast(sender, Label).Tag
            If statusedit Then
                ' In edit mode a left click on an empty slot still passes through so a preset can
                ' be created there; a right click needs an existing preset.
                If e.Button = Windows.Forms.MouseButtons.Right AndAlso Not presetflags(statusoffset + presetindex) Then Exit Sub
            ElseIf Not presetflags(statusoffset + presetindex) Then
                Exit Sub
            End If
            RaiseEvent Preset(statusoffset + presetindex + 1, statusedit, e.Button)
        End If

    End Sub

    Private Sub refreshpresets()
        For i As Integer = 0 To PRESETPAGE - 1
            Dim presetid As Integer = statusoffset + i + 1
            ' At offset 96, labels 0 to 3 show 97 to 100, and labels 4 to 11 are blanked and
            ' disabled.
            presetlabels(i).Text = If(presetid <= 100, atscomm.Converter.ToString(presetid), "")
            presetlabels(i).Enabled = presetlabels(i).Text <> ""
            ' AndAlso skips the flag lookup for disabled labels, whose index, up to 107, would
            ' fall past slot 99.
            If presetlabels(i).Enabled AndAlso presetflags(statusoffset + i) Then
                presetlabels(i).BackColor = atsskin.Skin.KNOWNCOLORS.SKINFACECHECKCOLOR
                presetlabels(i).ForeColor = atsskin.Skin.KNOWNCOLORS.SKINTEXTCOLOR
            Else
                presetlabels(i).BackColor = atsskin.Skin.KNOWNCOLORS.SKINFACEDARKERCOLOR
                presetlabels(i).ForeColor = atsskin.Skin.KNOWNCOLORS.SKINFACELIGHTCOLOR
            End If
        Next

    End Sub

    Private Sub previousbutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles previousbutton.Click
        ' Stepping back from 12 or more always lands on a valid page because offsets stay
        ' multiples of 12.
        If statusopen AndAlso Me.statusoffset <> 0 Then
            Me.statusoffset -= PRESETPAGE
            Call refreshpresets()
        End If

    End Sub

    Private Sub nextbutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nextbutton.Click
        ' From 84 this moves to 96. From 96, 108 exceeds 100, so 96 is the last page.
        If statusopen AndAlso Me.statusoffset + PRESETPAGE <= 100 Then
            Me.statusoffset += PRESETPAGE
            Call refreshpresets()
        End If

    End Sub

End Class
