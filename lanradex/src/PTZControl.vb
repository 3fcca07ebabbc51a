' A skinned control that turns mouse drags on two labels, or calls from other code, into pan, tilt
' and zoom values from -20 to 20, and raises events when those values change. Mouse positions map
' onto a 41-cell axis, using step sizes computed on Load, and are centred and flipped so that up
' is positive. Releasing the button springs the value back to zero. Every change passes through
' updatepantilt or updatezoom, which store the value, repaint the matching label and raise the
' event. The Paint handlers redraw from the stored fields.
Imports atsskin


Public Class PTZControl
    Inherits SkinUserControl

    ''' <summary>
    ''' Source is 2 for mouse input and 0 for Reset; external calls pass through whatever number the
    ''' caller supplies.
    ''' </summary>
    Public Event PanTiltChanged(ByVal panvalue As Integer, ByVal tiltvalue As Integer, ByVal source As Integer)
    Public Event ZoomChanged(ByVal zoomvalue As Integer, ByVal source As Integer)

    Private ptzenabledproperty As Boolean
    ''' <summary>
    ''' Pixels per cell. They are set only in Load, so later size changes do not rescale them.
    ''' </summary>
    Private panstep As Single
    Private tiltstep As Single
    Private zoomstep As Single

    Private ptzpanvalue As Integer
    Private ptztiltvalue As Integer
    Private ptzzoomvalue As Integer

    ''' <summary>
    ''' Set only while a button is held after pressing on the label, so plain hovering changes
    ''' nothing.
    ''' </summary>
    Private mousepantilt As Boolean
    Private mousezoom As Boolean


    ''' <summary>
    ''' Ignored while the control is disabled. Out-of-range values are clamped but keep their sign,
    ''' so (-35, 7) becomes (-20, 7).
    ''' </summary>
    Public Sub ExternalPanTilt(ByVal panvalue As Integer, ByVal tiltvalue As Integer, ByVal source As Integer)

        If Not Enabled Then
            Return
        End If

        If Math.Abs(panvalue) > 20 Then
            panvalue = Math.Sign(panvalue) * 20
        End If
        If Math.Abs(tiltvalue) > 20 Then
            tiltvalue = Math.Sign(tiltvalue) * 20
        End If

        updatepantilt(panvalue, tiltvalue, source)

    End Sub

    Public Sub ExternalZoom(ByVal zoomvalue As Integer, ByVal source As Integer)

        If Not Enabled Then
            Return
        End If

        If Math.Abs(zoomvalue) > 20 Then
            zoomvalue = Math.Sign(zoomvalue) * 20
        End If

        updatezoom(zoomvalue, source)

    End Sub

    ''' <summary>
    ''' Skips the Enabled check. An event fires only when a value was not already zero.
    ''' </summary>
    Public Sub Reset()

        updatepantilt(0, 0, 0)
        updatezoom(0, 0)

    End Sub

    Private Sub updatepantilt(ByVal pan As Integer, ByVal tilt As Integer, ByVal source As Integer)

        ' An unchanged value neither repaints nor raises an event, so listeners see each distinct
        ' value once.
        If ptzpanvalue <> pan OrElse ptztiltvalue <> tilt Then

            ptzpanvalue = pan
            ptztiltvalue = tilt

            ' The repaint happens before the event is raised, so handlers run after the indicator
            ' already shows the new value.
            mainlabel.Refresh()

            RaiseEvent PanTiltChanged(ptzpanvalue, ptztiltvalue, source)

        End If

    End Sub

    Private Sub updatezoom(ByVal zoom As Integer, ByVal source As Integer)

        If ptzzoomvalue <> zoom Then

            ptzzoomvalue = zoom
            zoomlabel.Refresh()

            RaiseEvent ZoomChanged(ptzzoomvalue, source)

        End If

    End Sub

    Private Sub mainlabel_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mainlabel.MouseDown

        mousepantilt = True
        ' Calling MouseMove here means a click without any movement still sets a value.
        mainlabel_MouseMove(sender, e)

    End Sub

    Private Sub mainlabel_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mainlabel.MouseMove

        If mousepantilt Then

            ' Example with a width of 205, which gives panstep 5: X 103 gives Int(20.6) = 20,
            ' which centres to 0. Drags past the edges clamp to 0 or 40, which become -20 or 20.
            Dim panvalue As Integer = Int(e.X / panstep)
            Dim tiltvalue As Integer = Int(e.Y / tiltstep)

            If panvalue < 0 Then
                panvalue = 0
            End If
            If tiltvalue < 0 Then
                tiltvalue = 0
            End If
            If panvalue > 40 Then
                panvalue = 40
            End If
            If tiltvalue > 40 Then
                tiltvalue = 40
            End If

            panvalue = panvalue - 20
            tiltvalue = tiltvalue - 20

            ' Screen Y grows downward, so negating it makes the top of the label +20.
            tiltvalue = tiltvalue * -1

            updatepantilt(panvalue, tiltvalue, 2)

        End If


    End Sub

    Private Sub mainlabel_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mainlabel.MouseUp
        mousepantilt = False
        ' Release returns to centre like a spring-loaded joystick and reports (0, 0) with source
        ' 2.
        updatepantilt(0, 0, 2)
    End Sub

    Private Sub zoomlabel_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles zoomlabel.MouseDown
        mousezoom = True
        zoomlabel_MouseMove(sender, e)
    End Sub

    Private Sub zoomlabel_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles zoomlabel.MouseMove

        If mousezoom Then

            ' Uses the same vertical mapping as tilt: the top of the label gives +20 zoom and the
            ' bottom gives -20.
            Dim zoomvalue As Integer = Int(e.Y / zoomstep)

            If zoomvalue < 0 Then
                zoomvalue = 0
            End If
            If zoomvalue > 40 Then
                zoomvalue = 40
            End If

            zoomvalue = zoomvalue - 20

            zoomvalue = zoomvalue * -1

            updatezoom(zoomvalue, 2)

        End If


    End Sub

    Private Sub zoomlabel_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles zoomlabel.MouseUp
        mousezoom = False
        updatezoom(0, 2)
    End Sub

    Private Sub mainlabel_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles mainlabel.Paint

        If Not Enabled Then
            Return
        End If

        Const stepsize As Integer = 6
        ' The dot size is scaled by the skin's DPI factors so it looks the same on high-DPI
        ' monitors.
        Dim sx As Integer = stepsize * Skin.monitordpixfactor
        Dim sy As Integer = stepsize * Skin.monitordpiyfactor

        'draw plus sign
        Dim ptzx As Integer = (ptzpanvalue + 20) * panstep + (panstep / 2)
        ' This reverses the mouse mapping to reach the middle of the value's cell. Tilt is negated
        ' so that +20 is drawn near the top.
        Dim ptzy As Integer = -1 * (ptztiltvalue - 20) * tiltstep + (tiltstep / 2)

        Dim linepen As New Pen(BackColor)
        ' A cross is drawn in BackColor first. Lines from the centre to the point are then drawn
        ' in the skin's low text colour.
        e.Graphics.DrawLine(linepen, mainlabel.Width \ 2, 0, mainlabel.Width \ 2, mainlabel.Height)
        e.Graphics.DrawLine(linepen, 0, mainlabel.Height \ 2, mainlabel.Width, mainlabel.Height \ 2)
        linepen.Color = Skin.KNOWNCOLORS.SKINTEXTLOWCOLOR
        Dim center As New Point(mainlabel.Width \ 2, mainlabel.Height \ 2)
        e.Graphics.DrawLine(linepen, center.X, center.Y, ptzx, center.Y)
        e.Graphics.DrawLine(linepen, center.X, center.Y, center.X, ptzy)
        linepen.Dispose()

        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        e.Graphics.FillEllipse(Skin.skintextbrush, ptzx - sx \ 2, ptzy - sy \ 2, sx, sy)

    End Sub

    Private Sub zoomlabel_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles zoomlabel.Paint

        If Not Enabled Then
            Return
        End If

        Dim linepen As New Pen(BackColor)
        e.Graphics.DrawLine(linepen, 0, zoomlabel.Height \ 2, zoomlabel.Width, zoomlabel.Height \ 2)
        linepen.Color = Skin.KNOWNCOLORS.SKINTEXTLOWCOLOR

        ' Bars run down the left and right edges from the midline to the zoom position.
        Dim ptzy As Integer = -1 * (ptzzoomvalue - 20) * zoomstep + (zoomstep / 2)
        If ptzy <> 0 Then
            Dim center As Integer = zoomlabel.Height \ 2
            e.Graphics.DrawLine(linepen, 0, center, 0, ptzy)
            e.Graphics.DrawLine(linepen, zoomlabel.Width - 1, center, zoomlabel.Width - 1, ptzy)
            linepen.Dispose()
        End If

    End Sub

    Private Sub PTZControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' There are 41 cells because raw values 0 to 40 cover -20 to 20, with 0 at the centre.
        panstep = mainlabel.Width / 41
        tiltstep = mainlabel.Height / 41

        zoomstep = zoomlabel.Height / 41

    End Sub

End Class
