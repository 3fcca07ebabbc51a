' Drives a strip of four clickable labels that page through eight output slots and report clicks
' to the owner through the Activate event. Open fills the per-slot name and flag arrays, Close
' clears them, and refreshoutputs repaints the visible page from those arrays and statusoffset.
' The mouse handlers read the same state to show tooltips and raise Activate, and the
' previous/next buttons move statusoffset between 0 and 4. Close and the hover handlers rely on
' host, which is assigned only in OnHandleCreated.
Imports atscomm.Converter
Imports atsskin.Skin

Public Class OutputsControl
    Inherits atsskin.SkinUserControl

#Region " Private data "
Private Const OUTPUTPAGE As Integer = 4
Private Const DEFAULTPULSETIME As Integer = 5
''' <summary>
''' Filled in userinitialize, so position j here matches Tag-derived index j in the mouse handlers.
''' </summary>
Private outputlabels() As System.Windows.Forms.Label

''' <summary>
''' Slots 0 to 7 hold outputs 1 to 8, and outputflags marks which slots were configured by Open.
''' </summary>
Private outputnames(7) As String
Private outputflags(7) As Boolean
Private statusopen As Boolean
''' <summary>
''' Index of the first slot shown, kept within 0 to 4 so the four-label page never passes slot 7.
''' </summary>
Private statusoffset As Integer

Private host As atsskin.fSkin
#End Region

#Region " Class Code "

#Region " Constructor "
Public Sub New()
    InitializeComponent()
    userinitialize()
End Sub
#End Region

#Region " Class Events "
Public Event Activate(output As Integer, pulsetime As Integer, persistflag As Boolean)
#End Region

#Region " Public Methods "
''' <summary>
''' Reopening first calls Close, so slots left over from a previous Open never linger.
''' </summary>
Public Sub Open(names() As String, ids() As Integer, time As Integer)
    If statusopen Then
        Close()
    End If

    If ids Is Nothing Then
        ' Without ids, names fill slots in order, so names(0) becomes output 1.
        For j As Integer = 0 To names.Length - 1
            outputnames(j) = names(j)
            outputflags(j) = True
        Next
    Else
        For j As Integer = 0 To names.Length - 1
            ' Ids are 1-based, so id 3 lands in slot 2, and ids outside 1 to 8 are ignored.
            Dim k As Integer = ids(j) - 1

            If k >= 0 AndAlso k < 8 Then
                outputnames(k) = names(j)
                outputflags(k) = True
            End If
        Next
    End If

    timespinedit.Value = time
    statusopen = True
    refreshoutputs()
End Sub

Public Sub Close()
    ' Tooltip 1 may still be showing from a hover, so it is hidden before the slots are wiped.
    host.HideToolTip(1)

    outputnames = New String(7) {}
    outputflags = New Boolean(7) {}
    statusoffset = 0

    statusopen = False
    refreshoutputs()
    ' Restores the pulse time that Open overwrote.
    timespinedit.Value = DEFAULTPULSETIME
End Sub
#End Region

#Region " Protected Methods "
Protected Overrides Sub OnHandleCreated(e As EventArgs)
    MyBase.OnHandleCreated(e)
    host = CType(FindForm(), atsskin.fSkin)
    ' Lays the labels side by side with a one-pixel gap, each starting after the previous one's
    ' right edge.
    outputlabel2.Left = outputlabel1.Left + outputlabel1.Width + 1
    outputlabel3.Left = outputlabel2.Left + outputlabel2.Width + 1
    outputlabel4.Left = outputlabel3.Left + outputlabel3.Width + 1
End Sub
#End Region

#Region " Private Methods "
Private Sub refreshoutputs()
    For j As Integer = 0 To OUTPUTPAGE - 1
        ' Labels show 1-based numbers, so with statusoffset 2 the first label reads 3 and reflects
        ' slot 2.
        outputlabels(j).Text = atscomm.Converter.ToString(statusoffset + j + 1)

        If outputflags(statusoffset + j) Then
            ' Configured slots use the check colours, and mouseleavehandler restores this same
            ' back colour.
            outputlabels(j).BackColor = KNOWNCOLORS.SKINFACECHECKCOLOR
            outputlabels(j).ForeColor = KNOWNCOLORS.SKINTEXTCOLOR
        Else
            outputlabels(j).BackColor = KNOWNCOLORS.SKINFACEDARKERCOLOR
            outputlabels(j).ForeColor = KNOWNCOLORS.SKINFACELIGHTCOLOR
        End If
    Next
End Sub

Private Sub mouseenterhandler(sender As Object, e As System.EventArgs)
    Dim index As Integer = CInt(CType(sender, Label).Tag)

    If statusopen Then
        If outputflags(statusoffset + index) Then
            outputlabels(index).BackColor = KNOWNCOLORS.SKINFACELIGHTCOLOR
            ' Offset by minus its own Y, so the point ends 10 scaled pixels above the control's
            ' top at the mouse's X, which is -15 at a factor of 1.5.
            Dim mouselocation As Point = PointToClient(MousePosition)
            mouselocation.Offset(0, -mouselocation.Y - CInt(10 * monitordpiyfactor))
            host.ShowToolTip(1, PointToScreen(mouselocation), ToolTipLeft.ToolTipIcon.Info, outputnames(statusoffset + index), "", "", Nothing, Nothing)
        End If
    End If
End Sub

Private Sub mouseleavehandler(sender As Object, e As System.EventArgs)
    Dim index As Integer = CInt(CType(sender, Label).Tag)

    If statusopen Then
        If outputflags(statusoffset + index) Then
            outputlabels(index).BackColor = KNOWNCOLORS.SKINFACECHECKCOLOR
            host.HideToolTip(1)
        End If
    End If
End Sub

Private Sub mousedownhandler(sender As Object, e As System.Windows.Forms.MouseEventArgs)
    Dim index As Integer = CInt(CType(sender, Label).Tag)

    If statusopen Then
        If outputflags(statusoffset + index) Then
            If e.Button = Windows.Forms.MouseButtons.Left Then
                ' A left click reports the 1-based output, so offset 1 with label 2 gives output
                ' 4, along with the spin-edit pulse time.
                RaiseEvent Activate(statusoffset + index + 1, CInt(timespinedit.Value), True)
            End If

            If e.Button = Windows.Forms.MouseButtons.Right Then
                ' A right click sends -1 and False in place of a pulse time.
                RaiseEvent Activate(statusoffset + index + 1, -1, False)
            End If
        End If
    End If
End Sub


Private Sub userinitialize()
    outputlabels = {outputlabel1, outputlabel2, outputlabel3, outputlabel4}

    ' Every label shares one handler per event, and the sender's Tag tells them apart.
    For j As Integer = 0 To OUTPUTPAGE - 1
        AddHandler outputlabels(j).MouseEnter, AddressOf mouseenterhandler
        AddHandler outputlabels(j).MouseLeave, AddressOf mouseleavehandler
        AddHandler outputlabels(j).MouseDown, AddressOf mousedownhandler
    Next
End Sub

Private Sub userdispose()
    For j As Integer = 0 To OUTPUTPAGE - 1
        ' Mirrors userinitialize, detaching the same three handlers from each label.
        RemoveHandler outputlabels(j).MouseEnter, AddressOf mouseenterhandler
        RemoveHandler outputlabels(j).MouseLeave, AddressOf mouseleavehandler
        RemoveHandler outputlabels(j).MouseDown, AddressOf mousedownhandler
    Next
End Sub
#End Region

#Region " Event Handlers "
Private Sub previousbutton_Click(sender As Object, e As System.EventArgs) Handles previousbutton.Click
    If statusopen Then
        ' The Integer converts to Boolean here, so any nonzero offset counts as true and paging
        ' stops at 0.
        If statusoffset Then
            statusoffset -= 1
            refreshoutputs()
        End If
    End If
End Sub

Private Sub nextbutton_Click(sender As Object, e As System.EventArgs) Handles nextbutton.Click
    If statusopen Then
        ' Offset 4 shows outputs 5 to 8, the last full page.
        If statusoffset <> 4 Then
            statusoffset += 1
            refreshoutputs()
        End If
    End If
End Sub
#End Region

#End Region

End Class
