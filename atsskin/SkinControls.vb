Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

''' <summary>Base of every user control: skin colours, double buffered.</summary>
Public Class SkinUserControl
    Inherits UserControl

    Public Sub New()
        ' Drawing goes to an off-screen buffer and the separate background erase is skipped, so
        ' repaints do not flicker.
        SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint, True)
        ' Not through an override: a derived control's BackColor may reach its own designer fields.
        MyClass.BackColor = KNOWNCOLORS.SKINFACEDARKCOLOR
        ' ForeColor is an ambient property, so children that keep the default take the skin's text
        ' colour.
        ForeColor = KNOWNCOLORS.SKINTEXTCOLOR
    End Sub

End Class

''' <summary>Panel in the skin colours, with its place in a designed grid of panels.</summary>
Public Class SkinPanel
    Inherits Panel

    Public Property DesignRow As Integer
    Public Property DesignColumn As Integer
    Public Property DesignRowCount As Integer
    Public Property DesignColumnCount As Integer
    Public Property DesignStartOffset As Size
    Public Property DesignEndOffset As Size

    Public Sub New()
        SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint, True)
        ' Same skin colours as SkinUserControl, with double buffering against flicker.
        BackColor = KNOWNCOLORS.SKINFACEDARKCOLOR
        ForeColor = KNOWNCOLORS.SKINTEXTCOLOR
    End Sub

End Class

''' <summary>Panel of a scaled form; Buffered draws it double buffered.</summary>
Public Class DPIPanel
    Inherits Panel

    ''' <summary>
    ''' Exposes the protected DoubleBuffered, so a form or the designer can switch buffering panel
    ''' by panel.
    ''' </summary>
    Public Property Buffered As Boolean
        Get
            Return DoubleBuffered
        End Get
        Set(value As Boolean)
            DoubleBuffered = value
        End Set
    End Property

End Class

''' <summary>Scrolling panel of a scaled form.</summary>
Public Class DPIScrollPanel
    Inherits DevExpress.XtraEditors.XtraScrollableControl
End Class

''' <summary>
''' Push button drawn by the skin, with images for its states; with CheckBoxStyle CHECKBOX a click
''' toggles Checked. With AllowSkin off it is drawn flat on DefaultBackColor.
''' </summary>
Public Class SkinButton
    Inherits Button

    ''' <summary>
    ''' CHECKBOX makes the button a toggle: each click flips Checked before Click handlers run.
    ''' </summary>
    Public Enum CHECKBOXSTYLES
        NONE
        CHECKBOX
    End Enum

    ''' <summary>Where the image sits: NONE beside the text in the middle, or at one side.</summary>
    Public Enum IMAGEALIGNMENTS
        NONE
        LEFT
        TOP
        FLOOR
    End Enum

    ''' <summary>
    ''' Backs both CheckStatus and Checked; Indeterminate can be set only through CheckStatus and
    ''' paints like Checked.
    ''' </summary>
    Private checkstatusproperty As CheckState = CheckState.Unchecked
    Private defaultbackcolorproperty As Color = KNOWNCOLORS.SKINFACEDARKCOLOR
    ''' <summary>
    ''' Color.Empty means OnPaint uses the parent's colour for the corners instead.
    ''' </summary>
    Private alternativeparentcolor As Color = Color.Empty
    ''' <summary>
    ''' Mouse state drawn by OnPaint; cleared when the mouse leaves and when Enabled changes.
    ''' </summary>
    Private hover, pressed As Boolean
    ''' <summary>
    ''' Starts at 400 ms and the first tick drops it to 100 ms, so a held right button clicks after
    ''' 0.4 s and then ten times a second.
    ''' </summary>
    Private WithEvents repeattimer As New Timer With {.Interval = 400}

    ''' <summary>A second click in quick succession raises DoubleClick.</summary>
    Public Property AllowDoubleClick As Boolean
    Public Property AllowEllipsis As Boolean
    ''' <summary>The right button clicks too.</summary>
    Public Property AllowRightClick As Boolean
    ''' <summary>Clicks repeat while the right button is held.</summary>
    Public Property AllowRightRepeat As Boolean
    ''' <summary>Keeps the face as it is while the mouse moves over or presses it.</summary>
    Public Property Frozen As Boolean
    Public Property Index As Integer
    ''' <summary>
    ''' With AllowSkin off the idle face is DefaultBackColor, a checked face is the check grey
    ''' instead of the select blue, and no border is drawn.
    ''' </summary>
    Public Property AllowSkin As Boolean = True
    Public Property CheckBoxStyle As CHECKBOXSTYLES
    Public Property PixelAlign As IMAGEALIGNMENTS
    ''' <summary>Image of a CHECKBOX button that is not checked.</summary>
    Public Property ImageOff As Image
    Public Property HoverImage As Image
    Public Property DisabledImage As Image
    ''' <summary>Pixels taken off each side of the button for an image without text.</summary>
    Public Property ImageDeflate As Integer

    Public Sub New()
        ' UserPaint hands all drawing to OnPaint; ResizeRedraw repaints the whole button on resize
        ' because image and text are laid out from the full size.
        SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
        ForeColor = KNOWNCOLORS.SKINTEXTCOLOR
    End Sub

    Public Property CheckStatus As CheckState
        Get
            Return checkstatusproperty
        End Get
        Set(value As CheckState)
            checkstatusproperty = value
            ' Invalidate repaints the face at once; Checked and the toggle in OnClick both pass
            ' through this setter.
            Invalidate()
        End Set
    End Property

    Public Property Checked As Boolean
        Get
            Return checkstatusproperty = CheckState.Checked
        End Get
        Set(value As Boolean)
            ' Only CheckState.Checked reads back as True, so Indeterminate gives False here.
            CheckStatus = If(value, CheckState.Checked, CheckState.Unchecked)
        End Set
    End Property

    ''' <summary>Face colour while AllowSkin is off.</summary>
    Public Shadows Property DefaultBackColor As Color
        Get
            Return defaultbackcolorproperty
        End Get
        Set(value As Color)
            defaultbackcolorproperty = value
            Invalidate()
        End Set
    End Property

    Public Sub SetAlternativeParentColor(color As Color)
        ' Takes the place of the parent's BackColor for the area outside the rounded face, for a
        ' button that sits on a surface painted in a colour other than its parent's BackColor.
        alternativeparentcolor = color
        Invalidate()
    End Sub

    Protected Overrides Sub OnClick(e As EventArgs)
        ' The toggle comes before MyBase.OnClick so Click handlers already see the new state; it
        ' also happens for clicks raised by a right-button release and by each repeat.
        If CheckBoxStyle = CHECKBOXSTYLES.CHECKBOX Then Checked = Not Checked
        MyBase.OnClick(e)
    End Sub

    Protected Overrides Sub OnMouseEnter(e As EventArgs)
        hover = True
        Invalidate()
        MyBase.OnMouseEnter(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        hover = False
        pressed = False
        ' Stops repeating if the pointer leaves while the right button is still held.
        repeattimer.Stop()
        Invalidate()
        MyBase.OnMouseLeave(e)
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        pressed = True
        Invalidate()
        ' A second press with e.Clicks = 2 raises DoubleClick with the mouse arguments; the first
        ' press has already gone through the normal click path.
        If AllowDoubleClick AndAlso e.Clicks = 2 Then OnDoubleClick(e)
        If e.Button = MouseButtons.Right AndAlso AllowRightRepeat Then
            ' Reset to 400 because a previous hold left the interval at 100.
            repeattimer.Interval = 400
            repeattimer.Start()
        End If
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        pressed = False
        repeattimer.Stop()
        Invalidate()
        MyBase.OnMouseUp(e)
        ' Button clicks only on the left button, so a right release inside the client area raises
        ' Click here after the base handling; releasing outside cancels it, and after repeats this
        ' adds one last click.
        If e.Button = MouseButtons.Right AndAlso AllowRightClick AndAlso ClientRectangle.Contains(e.Location) Then OnClick(e)
    End Sub

    Private Sub repeattimer_Tick(sender As Object, e As EventArgs) Handles repeattimer.Tick
        repeattimer.Interval = 100
        ' Right-button arguments let a handler that casts e to MouseEventArgs tell a repeat from a
        ' left click; in CHECKBOX style every repeat toggles as well.
        OnClick(New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0))
    End Sub

    Protected Overrides Sub OnEnabledChanged(e As EventArgs)
        ' Clears hover and pressed so a button enabled again does not show a stale state before
        ' the mouse moves.
        hover = False
        pressed = False
        MyBase.OnEnabledChanged(e)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        ' Frozen or disabled buttons ignore the mouse state when drawn.
        Dim showhover As Boolean = hover AndAlso Enabled AndAlso Not Frozen
        Dim showpressed As Boolean = pressed AndAlso Enabled AndAlso Not Frozen
        ' The whole client area is filled first so the corners cut off by rounding show the
        ' surface behind: the alternative colour if set, else the parent's BackColor, else the
        ' dark face when there is no parent.
        Using parentback As New SolidBrush(If(Not alternativeparentcolor.IsEmpty, alternativeparentcolor, If(Parent Is Nothing, KNOWNCOLORS.SKINFACEDARKCOLOR, Parent.BackColor)))
            g.FillRectangle(parentback, ClientRectangle)
        End Using
        Dim face As Color
        ' Priority is pressed, then checked or indeterminate, then hover, then idle: a checked
        ' button under the pointer stays blue, and pressing it shows the press colour.
        If showpressed Then
            face = KNOWNCOLORS.SKINFACEPRESSCOLOR
        ElseIf checkstatusproperty <> CheckState.Unchecked Then
            face = If(AllowSkin, KNOWNCOLORS.SKINSELECTCOLORMODERN, KNOWNCOLORS.SKINFACECHECKCOLOR)
        ElseIf showhover Then
            face = KNOWNCOLORS.SKINFACELIGHTCOLOR
        ElseIf Not AllowSkin Then
            face = defaultbackcolorproperty
        Else
            face = If(Enabled, KNOWNCOLORS.SKINFACECHECKCOLOR, KNOWNCOLORS.SKINFACEDARKERCOLOR)
        End If
        ' One pixel less on each side, so the right and bottom border lines fall inside the client
        ' area.
        Dim r As New Rectangle(0, 0, Width - 1, Height - 1)
        g.SmoothingMode = SmoothingMode.AntiAlias
        ' Corner radius of 3 design pixels; in skin mode the border turns blue when the button has
        ' focus and focus cues are shown.
        Using path As GraphicsPath = CreateRoundedRectangle(r, sx(3)), brush As New SolidBrush(face)
            g.FillPath(brush, path)
            If AllowSkin Then
                Using border As New Pen(If(Focused AndAlso ShowFocusCues, KNOWNCOLORS.SKINSELECTCOLORMODERNHIGH, KNOWNCOLORS.SKINFACELIGHTCOLOR))
                    g.DrawPath(border, path)
                End Using
            End If
        End Using
        ' Antialiasing is switched back off before the image is drawn.
        g.SmoothingMode = SmoothingMode.Default
        Dim picture As Image = Image
        ' Image priority: the disabled image when disabled, the hover image under the pointer,
        ' ImageOff for an unchecked CHECKBOX, else Image.
        If Not Enabled AndAlso DisabledImage IsNot Nothing Then
            picture = DisabledImage
        ElseIf showhover AndAlso HoverImage IsNot Nothing Then
            picture = HoverImage
        ElseIf CheckBoxStyle = CHECKBOXSTYLES.CHECKBOX AndAlso Not Checked AndAlso ImageOff IsNot Nothing Then
            picture = ImageOff
        End If
        Dim area As Rectangle = ClientRectangle
        ' Padding of 4 design pixels left and right and 2 top and bottom.
        area.Inflate(-sx(4), -sy(2))
        Dim textarea As Rectangle = area
        If picture IsNot Nothing Then
            Dim box As Rectangle = ClientRectangle
            ' An image-only button uses the whole client area less ImageDeflate on each side; with
            ' text the image shares the padded area.
            If Text = "" Then
                box.Inflate(-ImageDeflate, -ImageDeflate)
            Else
                box = area
            End If
            ' The image is scaled by the DPI factors, then shrunk evenly to fit: a 32 by 32 image
            ' at factor 1.5 is 48 by 48, and in a 40 by 30 box f = min(40/48, 30/48) = 0.625,
            ' giving 30 by 30.
            Dim w As Integer = sx(picture.Width), h As Integer = sy(picture.Height)
            If w > box.Width OrElse h > box.Height Then
                Dim f As Double = Math.Min(box.Width / w, box.Height / h)
                w = CInt(w * f)
                h = CInt(h * f)
            End If
            Dim textsize As Size = If(Text = "", Size.Empty, TextRenderer.MeasureText(Text, Font))
            ' This start point centres the image in the box; each alignment case below moves one
            ' coordinate.
            Dim p As New Point(box.X + (box.Width - w) \ 2, box.Y + (box.Height - h) \ 2)
            ' Without text the alignment is treated as NONE, so the image stays centred.
            Select Case If(Text = "", IMAGEALIGNMENTS.NONE, PixelAlign)
                Case IMAGEALIGNMENTS.LEFT
                    p.X = box.X
                    ' LEFT: the image touches the box's left edge and the text starts 4 design
                    ' pixels past it, its width clamped at 0.
                    textarea = New Rectangle(box.X + w + sx(4), area.Y, Math.Max(0, area.Right - box.X - w - sx(4)), area.Height)
                Case IMAGEALIGNMENTS.TOP
                    p.Y = box.Y
                    ' TOP: the image sits at the top and the text takes the area below it.
                    textarea = New Rectangle(area.X, box.Y + h, area.Width, Math.Max(0, area.Bottom - box.Y - h))
                Case IMAGEALIGNMENTS.FLOOR
                    p.Y = box.Bottom - h
                    ' FLOOR: the image sits at the bottom and the text takes the area above it.
                    textarea = New Rectangle(area.X, area.Y, area.Width, Math.Max(0, box.Bottom - h - area.Y))
                Case Else
                    If Text <> "" Then
                        ' NONE with text centres image, gap and text as one group: box width 100,
                        ' image 20, gap 4 and text 40 give an offset of (100 - 64) \ 2 = 18.
                        p.X = box.X + Math.Max(0, (box.Width - w - sx(4) - textsize.Width) \ 2)
                        textarea = New Rectangle(p.X + w + sx(4), area.Y, Math.Max(0, area.Right - p.X - w - sx(4)), area.Height)
                    End If
            End Select
            Dim target As New Rectangle(p, New Size(w, h))
            ' A disabled button without DisabledImage gets a greyed copy instead of the plain
            ' image.
            If Enabled OrElse picture Is DisabledImage Then
                g.DrawImage(picture, target)
            Else
                ' The copy is made at the target size because DrawImageDisabled draws an image at
                ' its own size; the face colour is its background.
                Using faded As New Bitmap(picture, w, h)
                    ControlPaint.DrawImageDisabled(g, faded, target.X, target.Y, face)
                End Using
            End If
        End If
        If Text <> "" Then
            Dim flags As TextFormatFlags = TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine
            If AllowEllipsis Then flags = flags Or TextFormatFlags.EndEllipsis
            ' With an image beside the text, the text is left-aligned since textarea already
            ' starts past the image; TOP and FLOOR keep it centred.
            If picture IsNot Nothing AndAlso PixelAlign <> IMAGEALIGNMENTS.TOP AndAlso PixelAlign <> IMAGEALIGNMENTS.FLOOR Then flags = (flags And Not TextFormatFlags.HorizontalCenter) Or TextFormatFlags.Left
            TextRenderer.DrawText(g, Text, Font, textarea, If(Enabled, ForeColor, KNOWNCOLORS.SKINTEXTLOWCOLOR), flags)
        End If
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' The repeat timer belongs to the button and is disposed with it.
        If disposing Then repeattimer.Dispose()
        MyBase.Dispose(disposing)
    End Sub

End Class

''' <summary>Check box drawn by the skin.</summary>
Public Class SkinCheckBox
    Inherits CheckBox

    Private hover As Boolean

    Public Sub New()
        SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
        ForeColor = KNOWNCOLORS.SKINTEXTCOLOR
    End Sub

    Protected Overrides Sub OnMouseEnter(e As EventArgs)
        hover = True
        Invalidate()
        MyBase.OnMouseEnter(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        hover = False
        Invalidate()
        MyBase.OnMouseLeave(e)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        ' The parent's colour is used whenever there is a parent, not the check box's own
        ' BackColor.
        Using back As New SolidBrush(If(Parent Is Nothing, BackColor, Parent.BackColor))
            g.FillRectangle(back, ClientRectangle)
        End Using
        ' The box is 13 design pixels, but at most Height - 1 so its border fits, and it is
        ' centred vertically.
        Dim s As Integer = Math.Min(sy(13), Height - 1)
        Dim box As New Rectangle(0, (Height - s) \ 2, s, s)
        ' The box is filled with the press shade when enabled and the darker face when disabled.
        g.FillRectangle(If(Enabled, skinfacepressbrush, skinfacedarkerbrush), box)
        Using border As New Pen(If(hover AndAlso Enabled, KNOWNCOLORS.SKINSELECTCOLORMODERNHIGH, KNOWNCOLORS.SKINFACELIGHTCOLOR))
            g.DrawRectangle(border, box)
        End Using
        ' Indeterminate is tested first because CheckBox.Checked is also True in that state; the
        ' square is inset by s \ 4 per side, so s = 13 gives a 7 by 7 fill.
        If CheckState = CheckState.Indeterminate Then
            Dim inner As Rectangle = box
            inner.Inflate(-s \ 4, -s \ 4)
            g.FillRectangle(skinselectbrushmodernhigh, inner)
        ElseIf Checked Then
            g.SmoothingMode = SmoothingMode.AntiAlias
            ' The mark's pen scales with DPI but is never thinner than 2.
            Using mark As New Pen(If(Enabled, KNOWNCOLORS.SKINSELECTCOLORMODERNHIGH, KNOWNCOLORS.SKINTEXTLOWCOLOR), Math.Max(2.0F, 2 * monitordpixfactor))
                ' The tick's points are fractions of the box: for s = 13 they are (2.6, 6.5),
                ' (5.46, 9.75) and (10.66, 3.25) from the box's corner.
                g.DrawLines(mark, New PointF() {New PointF(box.X + s * 0.2F, box.Y + s * 0.5F), New PointF(box.X + s * 0.42F, box.Y + s * 0.75F), New PointF(box.X + s * 0.82F, box.Y + s * 0.25F)})
            End Using
        End If
        ' The text starts 5 design pixels past the box and takes the rest of the width, clamped at
        ' 0.
        Dim textarea As New Rectangle(s + sx(5), 0, Math.Max(0, Width - s - sx(5)), Height)
        TextRenderer.DrawText(g, Text, Font, textarea, If(Enabled, ForeColor, KNOWNCOLORS.SKINTEXTLOWCOLOR), TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.SingleLine)
    End Sub

End Class

''' <summary>Radio button drawn by the skin; with AllowSkin its text takes the skin's colour.</summary>
Public Class SkinRadioButton
    Inherits RadioButton

    Public Property AllowSkin As Boolean = True
    Private hover As Boolean

    Public Sub New()
        SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
        ForeColor = KNOWNCOLORS.SKINTEXTCOLOR
    End Sub

    Protected Overrides Sub OnMouseEnter(e As EventArgs)
        hover = True
        Invalidate()
        MyBase.OnMouseEnter(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        hover = False
        Invalidate()
        MyBase.OnMouseLeave(e)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        Using back As New SolidBrush(If(Parent Is Nothing, BackColor, Parent.BackColor))
            g.FillRectangle(back, ClientRectangle)
        End Using
        ' Same sizing as the check box: 13 design pixels, at most Height - 1, centred vertically.
        Dim s As Integer = Math.Min(sy(13), Height - 1)
        Dim circle As New Rectangle(0, (Height - s) \ 2, s, s)
        g.SmoothingMode = SmoothingMode.AntiAlias
        g.FillEllipse(If(Enabled, skinfacepressbrush, skinfacedarkerbrush), circle)
        Using border As New Pen(If(hover AndAlso Enabled, KNOWNCOLORS.SKINSELECTCOLORMODERNHIGH, KNOWNCOLORS.SKINFACELIGHTCOLOR))
            g.DrawEllipse(border, circle)
        End Using
        If Checked Then
            Dim dot As Rectangle = circle
            ' The dot is inset by s \ 4 but at least 2 per side: s = 13 gives 3 and a 7 pixel dot.
            dot.Inflate(-Math.Max(2, s \ 4), -Math.Max(2, s \ 4))
            g.FillEllipse(If(Enabled, skinselectbrushmodernhigh, skinfacelighterbrush), dot)
        End If
        g.SmoothingMode = SmoothingMode.Default
        ' Disabled text is always the low colour; otherwise AllowSkin forces the skin text colour
        ' and ignores ForeColor.
        Dim color As Color = If(Not Enabled, KNOWNCOLORS.SKINTEXTLOWCOLOR, If(AllowSkin, KNOWNCOLORS.SKINTEXTCOLOR, ForeColor))
        TextRenderer.DrawText(g, Text, Font, New Rectangle(s + sx(5), 0, Math.Max(0, Width - s - sx(5)), Height), color, TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.SingleLine)
    End Sub

End Class

''' <summary>
''' Flat progress bar: Value between Minimum and Maximum, or with Active a block that runs to and
''' fro while the length of the work is unknown.
''' </summary>
Public Class SkinProgressBar
    Inherits Control

    Public Property Minimum As Integer
    ''' <summary>
    ''' Value is clamped to the Minimum and Maximum in force when it is set.
    ''' </summary>
    Public Property Maximum As Integer = 100
    Private valueproperty As Integer
    ''' <summary>
    ''' Left edge, in pixels, of the running block; rundirection is +1 or -1.
    ''' </summary>
    Private runposition As Integer
    Private rundirection As Integer = 1
    Private WithEvents runtimer As New Timer With {.Interval = 40}

    Public Sub New()
        SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
    End Sub

    ''' <summary>Kept within Minimum and Maximum.</summary>
    Public Property Value As Integer
        Get
            Return valueproperty
        End Get
        Set(value As Integer)
            ' With Minimum 0 and Maximum 100, 150 is stored as 100 and -5 as 0; if Minimum exceeds
            ' Maximum, the result is always Minimum.
            valueproperty = Math.Max(Minimum, Math.Min(Maximum, value))
            Invalidate()
        End Set
    End Property

    Public Property Active As Boolean
        Get
            ' Active is the timer's own state, so starting or stopping the run needs no separate
            ' field.
            Return runtimer.Enabled
        End Get
        Set(value As Boolean)
            runtimer.Enabled = value
            Invalidate()
        End Set
    End Property

    Private Sub runtimer_Tick(sender As Object, e As EventArgs) Handles runtimer.Tick
        ' Each tick moves the block by a fiftieth of the width, at least 1 pixel: a 200-pixel bar
        ' moves 4 pixels per 40 ms tick.
        runposition += rundirection * Math.Max(1, Width \ 50)
        ' The direction flips on reaching either end; the clamp after it keeps the block, Width \
        ' 4 wide, inside the bar, 0 to 150 for a width of 200.
        If runposition <= 0 OrElse runposition >= Width - Width \ 4 Then rundirection = -rundirection
        runposition = Math.Max(0, Math.Min(Width - Width \ 4, runposition))
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        g.FillRectangle(skinfacepressbrush, ClientRectangle)
        Dim bar As Rectangle
        If runtimer.Enabled Then
            ' While running, the block is drawn wherever the timer has moved it and Value is
            ' ignored.
            bar = New Rectangle(runposition, 0, Width \ 4, Height)
        Else
            Dim range As Integer = Maximum - Minimum
            ' The width is Width * (Value - Minimum) / range: 200 pixels at Value 37 of 0 to 100
            ' gives 74; CLng keeps the product in Long, and a zero range gives an empty bar
            ' instead of a division by zero.
            bar = New Rectangle(0, 0, If(range = 0, 0, CInt(CLng(Width) * (valueproperty - Minimum) / range)), Height)
        End If
        g.FillRectangle(skinselectbrushmodernhigh, bar)
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' The run timer belongs to the bar and is disposed with it.
        If disposing Then runtimer.Dispose()
        MyBase.Dispose(disposing)
    End Sub

End Class
