Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Base of every form: a borderless window that draws its own title strip (SkinIcon, SkinText and
''' a close button) and borders around the designer's client area, and that scales by the
''' monitor's dots per inch. Call afterinitialize right after InitializeComponent.
''' </summary>
Public Class fSkin
    Inherits Form

    ''' <summary>
    ''' Read by hitmode and OnMouseDoubleClick. STYLE_DIALOG also lets a double click on the title
    ''' strip maximize the form when MaximizeBox is set.
    ''' </summary>
    Public Enum FormStyle
        ''' <summary>Fixed size: the edges do not resize the form.</summary>
        STYLE_FIXED
        ''' <summary>Resizable dialog: the right and bottom edges resize the form.</summary>
        STYLE_DIALOG
    End Enum

    ''' <summary>Raised after the form is first shown.</summary>
    Public Shadows Event Shown(ByVal sender As fSkin)

    ''' <summary>
    ''' Widths of the side, title and bottom strips, fixed when the form is built. afterinitialize's
    ''' layout, the painting and the hit tests all use these three values.
    ''' </summary>
    Public ReadOnly drawskinsideborder As Integer = sx(4)
    Public ReadOnly drawskintopborder As Integer = sy(30)
    Public ReadOnly drawskinbottomborder As Integer = sy(4)

    Private skintextproperty As String = ""
    Private skintextcenterproperty As String = ""
    Private skiniconproperty As Image
    Private closehover As Boolean
    ''' <summary>
    ''' Holds bit flags: DRAGMOVE 1, DRAGWIDTH 2 and DRAGHEIGHT 4. A bottom right corner resize is
    ''' 6, and 0 means no drag is running.
    ''' </summary>
    Private dragmode As Integer
    ''' <summary>
    ''' Screen pointer position and form bounds at the press; each move is measured from these.
    ''' </summary>
    Private dragstart As Point
    Private dragbounds As Rectangle
    ''' <summary>
    ''' One tooltip window per index, created on the first ShowToolTip and disposed when the form
    ''' closes.
    ''' </summary>
    Private tooltips As New Dictionary(Of Integer, ToolTipLeft)
    Private innerpanel As Panel
    ''' <summary>
    ''' Client size set through ClientSize before afterinitialize, still unscaled; it stays empty if
    ''' none was set.
    ''' </summary>
    Private designedsize As Size

    Private Const DRAGMOVE As Integer = 1, DRAGWIDTH As Integer = 2, DRAGHEIGHT As Integer = 4

    Public Sub New()
        ' Double buffering with ResizeRedraw repaints the whole skin on every resize.
        SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint, True)
        BackColor = KNOWNCOLORS.SKINFACEDARKCOLOR
        ForeColor = KNOWNCOLORS.SKINTEXTCOLOR
    End Sub

    ''' <summary>Title drawn in the title strip.</summary>
    Public Property SkinText As String
        Get
            Return skintextproperty
        End Get
        Set(value As String)
            skintextproperty = If(value, "")
            ' Only the title strip is repainted.
            Invalidate(New Rectangle(0, 0, Width, drawskintopborder))
        End Set
    End Property

    ''' <summary>Title drawn in the middle of the title strip.</summary>
    Public Property SkinTextCenter As String
        Get
            Return skintextcenterproperty
        End Get
        Set(value As String)
            skintextcenterproperty = If(value, "")
            Invalidate(New Rectangle(0, 0, Width, drawskintopborder))
        End Set
    End Property

    ''' <summary>Image drawn at the left of the title strip.</summary>
    Public Property SkinIcon As Image
        Get
            Return skiniconproperty
        End Get
        Set(value As Image)
            skiniconproperty = value
            Invalidate(New Rectangle(0, 0, Width, drawskintopborder))
        End Set
    End Property

    Public Property FormBorderStyle2 As FormStyle = FormStyle.STYLE_FIXED

    ''' <summary>
    ''' Scales the designed form by the monitor factors, removes the system frame and puts the
    ''' skin borders around the designed client area. The controls move into an inner panel that
    ''' fills that area, so their Left and Top stay as designed; controls added later go there too.
    ''' </summary>
    Public Sub afterinitialize()
        SuspendLayout()
        ' Scale moves and sizes the form and its controls by the factors; it is skipped when both
        ' are 1.
        If monitordpixfactor <> 1.0F OrElse monitordpiyfactor <> 1.0F Then Scale(New SizeF(monitordpixfactor, monitordpiyfactor))
        ' Uses the scaled designed size, or the already scaled client size when ClientSize was
        ' never set. For example, 400 by 300 with factors 1.5 and 1.25 gives 600 by 375.
        Dim inner As Size = If(designedsize.IsEmpty, MyBase.ClientSize, New Size(CInt(designedsize.Width * monitordpixfactor), CInt(designedsize.Height * monitordpiyfactor)))
        FormBorderStyle = FormBorderStyle.None
        ' Padding keeps the docked inner panel off the skin strips on every later resize.
        Padding = New Padding(drawskinsideborder, drawskintopborder, drawskinsideborder, drawskinbottomborder)
        ' Without a frame the size is the client size; a MinimumSize may still make it larger.
        Size = New Size(inner.Width + 2 * drawskinsideborder, inner.Height + drawskintopborder + drawskinbottomborder)
        ' The panel starts exactly on the designed area, so the moved controls keep their designed
        ' Left and Top relative to it.
        Dim panel As New Panel With {.Bounds = New Rectangle(drawskinsideborder, drawskintopborder, inner.Width, inner.Height)}
        ' Copied to an array first, because adding a control to the panel removes it from the
        ' form's Controls and would change the collection during the loop.
        Dim children(Controls.Count - 1) As Control
        Controls.CopyTo(children, 0)
        For Each c As Control In children
            panel.Controls.Add(c)
        Next
        ' Sized from the actual Width and Height, which a MinimumSize may have made larger than
        ' inner.
        panel.Size = New Size(Width - 2 * drawskinsideborder, Height - drawskintopborder - drawskinbottomborder)
        ' innerpanel is still Nothing while the panel is added, so OnControlAdded leaves the panel
        ' on the form.
        Controls.Add(panel)
        ' Fill docking inside the form's Padding makes the panel follow later resizes.
        panel.Dock = DockStyle.Fill
        innerpanel = panel
        ResumeLayout()
    End Sub

    ''' <summary>
    ''' The designed client area: once afterinitialize has run, the form without the skin borders.
    ''' </summary>
    Public Shadows Property ClientSize As Size
        Get
            ' Returns the base client size before afterinitialize and the inner panel's size after
            ' it. Because this shadows Form.ClientSize, code holding the form as a plain Form
            ' still gets the base value.
            Return If(innerpanel Is Nothing, MyBase.ClientSize, innerpanel.Size)
        End Get
        Set(value As Size)
            If innerpanel IsNot Nothing Then
                ' After afterinitialize, the value is turned into an outer size. For example, 600
                ' by 375 becomes 600 plus two side widths by 375 plus the title and bottom
                ' heights.
                Size = New Size(value.Width + 2 * drawskinsideborder, value.Height + drawskintopborder + drawskinbottomborder)
                Return
            End If
            ' Before afterinitialize, the value is also remembered so afterinitialize can scale
            ' it.
            designedsize = value
            MyBase.ClientSize = value
        End Set
    End Property

    Protected Overrides Sub OnControlAdded(e As ControlEventArgs)
        MyBase.OnControlAdded(e)
        ' A control added to the form after afterinitialize moves on to the inner panel, which
        ' takes it off the form again. The check keeps the panel from being added to itself.
        If innerpanel IsNot Nothing AndAlso e.Control IsNot innerpanel Then innerpanel.Controls.Add(e.Control)
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        ' Raised after the base Shown event, with the form itself as sender.
        RaiseEvent Shown(Me)
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        ' Each tooltip window is disposed with the form. Clear makes a later ShowToolTip build a
        ' new window instead of reusing a disposed one.
        For Each tip As ToolTipLeft In tooltips.Values
            tip.Dispose()
        Next
        tooltips.Clear()
        MyBase.OnFormClosed(e)
    End Sub

    ''' <summary>
    ''' Shows tooltip number index with its lower left corner at location (screen coordinates);
    ''' showing the same index again replaces its content.
    ''' </summary>
    Public Sub ShowToolTip(index As Integer, location As Point, icon As ToolTipLeft.ToolTipIcon, title As String, text As String, footer As String, image As Image, footerimage As Image)
        Dim tip As ToolTipLeft = Nothing
        If Not tooltips.TryGetValue(index, tip) Then
            tip = New ToolTipLeft
            tooltips(index) = tip
        End If
        ' Setup runs first because it sets the window's Height, which the position below needs.
        tip.Setup(icon, title, text, footer, image, footerimage)
        ' Subtracting Height puts the lower left corner at location: a point of (100, 500) and a
        ' height of 60 give a Location of (100, 440).
        tip.Location = New Point(location.X, location.Y - tip.Height)
        ' Shown with this form as owner only when hidden; a tip that is already visible is just
        ' moved.
        If Not tip.Visible Then tip.Show(Me)
        ' Repaints content that changed while the tip stayed visible.
        tip.Invalidate()
    End Sub

    Public Sub HideToolTip(index As Integer)
        Dim tip As ToolTipLeft = Nothing
        ' Unknown indexes are ignored. The window is hidden, not disposed, and the next
        ' ShowToolTip for that index reuses it.
        If tooltips.TryGetValue(index, tip) Then tip.Hide()
    End Sub

    Private ReadOnly Property closerectangle As Rectangle
        Get
            ' A square as tall as the title strip at the top right, just inside the right border.
            Return New Rectangle(Width - drawskinsideborder - drawskintopborder, 0, drawskintopborder, drawskintopborder)
        End Get
    End Property

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        Using back As New SolidBrush(BackColor)
            g.FillRectangle(back, ClientRectangle)
        End Using
        ' Draws the title, left, right and bottom strips in the darker brush, then a one-pixel
        ' light outline over them.
        g.FillRectangle(skinfacedarkerbrush, 0, 0, Width, drawskintopborder)
        g.FillRectangle(skinfacedarkerbrush, 0, 0, drawskinsideborder, Height)
        g.FillRectangle(skinfacedarkerbrush, Width - drawskinsideborder, 0, drawskinsideborder, Height)
        g.FillRectangle(skinfacedarkerbrush, 0, Height - drawskinbottomborder, Width, drawskinbottomborder)
        Using border As New Pen(KNOWNCOLORS.SKINFACELIGHTCOLOR)
            g.DrawRectangle(border, 0, 0, Width - 1, Height - 1)
        End Using
        ' The title starts sx(6) right of the side border, or after the icon plus the same gap.
        Dim textx As Integer = drawskinsideborder + sx(6)
        If skiniconproperty IsNot Nothing Then
            ' Makes the icon square and limits it to the strip height, then centres it vertically:
            ' in a strip 30 pixels high, a 16 pixel icon has its top at 7.
            Dim iconsize As Integer = Math.Min(sy(16), drawskintopborder)
            g.DrawImage(skiniconproperty, New Rectangle(textx, (drawskintopborder - iconsize) \ 2, iconsize, iconsize))
            textx += iconsize + sx(6)
        End If
        ' With a close button, the title stops at the button; without one, it runs to the right
        ' border. Max(0, …) keeps a narrow form from producing a negative width, and EndEllipsis
        ' shortens a title that does not fit.
        Dim right As Integer = If(ControlBox, closerectangle.Left, Width - drawskinsideborder)
        TextRenderer.DrawText(g, skintextproperty, Font, New Rectangle(textx, 0, Math.Max(0, right - textx), drawskintopborder), KNOWNCOLORS.SKINTEXTCOLOR,
                              TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.EndEllipsis Or TextFormatFlags.SingleLine Or TextFormatFlags.NoPrefix)
        ' Centred on the full width, regardless of the icon, the left title or the close button.
        ' NoPrefix shows an ampersand as is.
        TextRenderer.DrawText(g, skintextcenterproperty, Font, New Rectangle(0, 0, Width, drawskintopborder), KNOWNCOLORS.SKINTEXTCOLOR,
                              TextFormatFlags.VerticalCenter Or TextFormatFlags.HorizontalCenter Or TextFormatFlags.SingleLine Or TextFormatFlags.NoPrefix)
        If ControlBox Then
            Dim r As Rectangle = closerectangle
            If closehover Then g.FillRectangle(skinselectbrushmodernhigh, r)
            ' The cross is inset a quarter of the button height plus one pixel: in a 30 pixel
            ' square, d is 7, so the lines run from 8 to 22 on each axis.
            Dim d As Integer = r.Height \ 4
            ' The pen width follows monitordpixfactor but is never below 1.
            Using cross As New Pen(KNOWNCOLORS.SKINTEXTCOLOR, Math.Max(1.0F, 1.5F * monitordpixfactor))
                g.DrawLine(cross, r.Left + d + 1, r.Top + d + 1, r.Right - d - 1, r.Bottom - d - 1)
                g.DrawLine(cross, r.Left + d + 1, r.Bottom - d - 1, r.Right - d - 1, r.Top + d + 1)
            End Using
        End If
        MyBase.OnPaint(e)
    End Sub

    ''' <summary>
    ''' Returns drag flags for a client point. Resize zones exist only for STYLE_DIALOG in the
    ''' Normal state: width within drawskinsideborder plus sx(4) of the right edge, height within
    ''' drawskinbottomborder plus sy(4) of the bottom, and both in the corner. Resize wins over move
    ''' at the top right, and outside the Normal state the result is 0.
    ''' </summary>
    Private Function hitmode(p As Point) As Integer
        If FormBorderStyle2 = FormStyle.STYLE_DIALOG AndAlso WindowState = FormWindowState.Normal Then
            Dim mode As Integer = 0
            If p.X >= Width - drawskinsideborder - sx(4) Then mode = DRAGWIDTH
            If p.Y >= Height - drawskinbottomborder - sy(4) Then mode = mode Or DRAGHEIGHT
            If mode <> 0 Then Return mode
        End If
        If p.Y < drawskintopborder AndAlso WindowState = FormWindowState.Normal Then Return DRAGMOVE
        Return 0
    End Function

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        ' A press on the close button starts no drag, so its release can close the form.
        If e.Button <> MouseButtons.Left OrElse (ControlBox AndAlso closerectangle.Contains(e.Location)) Then Return
        dragmode = hitmode(e.Location)
        ' Uses screen coordinates, because the form moves under the pointer and client coordinates
        ' would shift with it.
        dragstart = Control.MousePosition
        dragbounds = Bounds
        ' Capture keeps mouse moves arriving when a fast drag leaves the form.
        If dragmode <> 0 Then Capture = True
    End Sub

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        If dragmode <> 0 Then
            ' Offsets are taken from the press, not from the previous move. For example, a width
            ' of 500 at the press and the pointer now 40 pixels right gives a width of 540.
            Dim dx As Integer = Control.MousePosition.X - dragstart.X, dy As Integer = Control.MousePosition.Y - dragstart.Y
            If dragmode = DRAGMOVE Then
                Location = New Point(dragbounds.X + dx, dragbounds.Y + dy)
            Else
                ' Only the flagged dimensions change; the other keeps its current value.
                Size = New Size(If((dragmode And DRAGWIDTH) <> 0, dragbounds.Width + dx, Width), If((dragmode And DRAGHEIGHT) <> 0, dragbounds.Height + dy, Height))
            End If
            Return
        End If
        Dim mode As Integer = hitmode(e.Location)
        ' Sets the cursor for the zone under the pointer; the title strip, DRAGMOVE, keeps the
        ' default cursor.
        Cursor = If(mode = DRAGWIDTH, Cursors.SizeWE, If(mode = DRAGHEIGHT, Cursors.SizeNS, If(mode = (DRAGWIDTH Or DRAGHEIGHT), Cursors.SizeNWSE, Cursors.Default)))
        Dim hover As Boolean = ControlBox AndAlso closerectangle.Contains(e.Location)
        ' The button is repainted only when its hover state changes.
        If hover <> closehover Then
            closehover = hover
            Invalidate(closerectangle)
        End If
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        ' Ending a drag takes precedence over the close button.
        If dragmode <> 0 Then
            dragmode = 0
            Capture = False
        ElseIf e.Button = MouseButtons.Left AndAlso ControlBox AndAlso closerectangle.Contains(e.Location) Then
            Close()
        End If
    End Sub

    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        MyBase.OnMouseLeave(e)
        ' Leaving the form clears the close button highlight.
        If closehover Then
            closehover = False
            Invalidate(closerectangle)
        End If
    End Sub

    Protected Overrides Sub OnMouseDoubleClick(e As MouseEventArgs)
        MyBase.OnMouseDoubleClick(e)
        ' Toggles between maximized and normal only from the title strip. While maximized, hitmode
        ' allows no drag or resize.
        If FormBorderStyle2 = FormStyle.STYLE_DIALOG AndAlso MaximizeBox AndAlso e.Y < drawskintopborder Then
            WindowState = If(WindowState = FormWindowState.Maximized, FormWindowState.Normal, FormWindowState.Maximized)
        End If
    End Sub

End Class

Partial Public Module Skin

    ''' <summary>
    ''' Skinned tooltip window that fSkin.ShowToolTip places with its lower left corner at a point.
    ''' </summary>
    Public Class ToolTipLeft
        Inherits Form

        Public Enum ToolTipIcon
            None
            Info
        End Enum

        Private tipicon As ToolTipIcon
        Private tiptitle, tiptext, tipfooter As String
        Private tipimage, tipfooterimage As Image

        Public Sub New()
            FormBorderStyle = FormBorderStyle.None
            ShowInTaskbar = False
            ' Manual start position, so the Location set by ShowToolTip is used as given.
            StartPosition = FormStartPosition.Manual
            TopMost = True
            BackColor = KNOWNCOLORS.SKINFACEDARKERCOLOR
            ForeColor = KNOWNCOLORS.SKINTEXTCOLOR
            SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint, True)
        End Sub

        ''' <summary>
        ''' Showing the tip does not take activation away from the form it belongs to.
        ''' </summary>
        Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Bold font for the title and the "i", owned by this window and released in Dispose.
        ''' </summary>
        Private boldfont As New Font(DefaultFont, FontStyle.Bold)

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then boldfont.Dispose()
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>Sets the content and sizes the window to fit it.</summary>
        Friend Sub Setup(icon As ToolTipIcon, title As String, text As String, footer As String, image As Image, footerimage As Image)
            tipicon = icon
            tiptitle = If(title, "")
            tiptext = If(text, "")
            tipfooter = If(footer, "")
            tipimage = image
            tipfooterimage = footerimage
            ' The size follows the same rules as OnPaint, so a change to one needs the same change
            ' in the other. The title row height is the larger of the title text and sy(16) with
            ' an icon. Each non-empty text or footer, and the image, adds its height plus sy(4).
            ' The width is the widest row, with pad on each side.
            Dim pad As Integer = sx(6)
            Dim w As Integer = 0, h As Integer = 0
            Dim t As Size = TextRenderer.MeasureText(tiptitle, boldfont)
            ' Any icon other than None reserves sx(20) in front of the title.
            w = t.Width + If(tipicon = ToolTipIcon.None, 0, sx(20))
            h = Math.Max(t.Height, If(tipicon = ToolTipIcon.None, 0, sy(16)))
            ' Text and footer are measured in the regular Font, and empty parts add nothing. Is
            ' compares references and picks out the footer entry.
            For Each part As String In {tiptext, tipfooter}
                If part <> "" Then
                    t = TextRenderer.MeasureText(part, Font)
                    ' For example, a 120 pixel title with an icon and a 200 pixel text give w as
                    ' the larger of 120 plus sx(20) and 200.
                    w = Math.Max(w, t.Width + If(part Is tipfooter AndAlso tipfooterimage IsNot Nothing, sx(20), 0))
                    h += t.Height + sy(4)
                End If
            Next
            If tipimage IsNot Nothing Then
                w = Math.Max(w, tipimage.Width)
                h += tipimage.Height + sy(4)
            End If
            Size = New Size(w + 2 * pad, h + 2 * pad)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            Dim pad As Integer = sx(6)
            Dim x As Integer = pad, y As Integer = pad
            Using border As New Pen(KNOWNCOLORS.SKINSELECTCOLORMODERN)
                g.DrawRectangle(border, 0, 0, Width - 1, Height - 1)
            End Using
            ' Info, the only icon value besides None, draws an anti-aliased circle with a white
            ' bold "i" centred in it.
            If tipicon = ToolTipIcon.Info Then
                Dim r As New Rectangle(x, y, sx(16), sy(16))
                g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                g.FillEllipse(skinselectbrushmodernhigh, r)
                TextRenderer.DrawText(g, "i", boldfont, r, Color.White, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
                x += sx(20)
            End If
            TextRenderer.DrawText(g, tiptitle, boldfont, New Point(x, y), ForeColor)
            ' Advances by the title row height, computed as in Setup.
            y += Math.Max(TextRenderer.MeasureText(tiptitle, boldfont).Height, If(tipicon = ToolTipIcon.None, 0, sy(16)))
            If tiptext <> "" Then
                y += sy(4)
                ' The text starts at pad, below the icon, not beside the title.
                TextRenderer.DrawText(g, tiptext, Font, New Point(pad, y), ForeColor)
                y += TextRenderer.MeasureText(tiptext, Font).Height
            End If
            ' Painted between the text and the footer, while Setup measured the footer first; the
            ' total height is the same.
            If tipimage IsNot Nothing Then
                y += sy(4)
                g.DrawImage(tipimage, pad, y, tipimage.Width, tipimage.Height)
                y += tipimage.Height
            End If
            If tipfooter <> "" Then
                y += sy(4)
                x = pad
                ' The footer image is drawn sy(16) square, and the footer text follows sx(20)
                ' further right.
                If tipfooterimage IsNot Nothing Then
                    g.DrawImage(tipfooterimage, New Rectangle(x, y, sx(16), sy(16)))
                    x += sx(20)
                End If
                ' The footer is drawn in the low text colour, apart from the title and text.
                TextRenderer.DrawText(g, tipfooter, Font, New Point(x, y), KNOWNCOLORS.SKINTEXTLOWCOLOR)
            End If
        End Sub

    End Class

End Module
