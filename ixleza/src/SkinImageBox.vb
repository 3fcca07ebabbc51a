' Owner-drawn control that fills its background, draws an optional image scaled by ImageMode and
' ImageRatio, and can add a centred status dot before raising CustomPaint. The property setters
' store their value and repaint. SetStatus invalidates only when the status changes. OnPaint works
' out the drawn size and position through getimageareaf, which takes the image size ByRef and
' writes back both the drawn size and a top-left offset.
Imports System.Drawing.Imaging

Public Class SkinImageBox
    Inherits Control
    ''' <summary>
    ''' DEFAULT and TOP fit the image, keeping its aspect and never enlarging it, inside a box equal
    ''' to the client area divided by ImageRatio, and TOP then pins the image to the top edge. FILL
    ''' stretches each axis to the client area separately but does not enlarge; GROW keeps aspect
    ''' and may enlarge.
    ''' </summary>
    Enum SkinImageMode
        [DEFAULT] = 0
        FILL = 1
        GROW = 2
        TOP = 4
    End Enum

#Region "Declarations"

    ''' <summary>
    ''' This is raised last in OnPaint, so handlers draw on top of the image and the status dot.
    ''' </summary>
    Public Event CustomPaint(ByVal e As PaintEventArgs)

    Private imageproperty As Image
    Private imagemodeproperty As SkinImageMode
    Private imageratioproperty As Single = 1
    Private bufferedproperty As Boolean

    ''' <summary>
    ''' A value of 0 or less draws no dot, 1 draws it with the lighter face brush, and any other
    ''' positive value uses the select brush.
    ''' </summary>
    Private imagestatus As Integer

#End Region

#Region "Initialize"

    Public Sub New()
        userinitialize()
    End Sub

#End Region

#Region "Interface"

    Public Sub SetStatus(ByVal status As Integer)
        Dim refresh As Boolean = status <> imagestatus
        imagestatus = status
        If refresh Then
            Invalidate()
        End If
    End Sub
#End Region

#Region "Properties"

    Public Property SkinImage() As Image
        Get
            Return imageproperty
        End Get
        Set(ByVal value As Image)
            imageproperty = value
            Refresh()
        End Set
    End Property

    Public Property ImageMode() As SkinImageMode
        Get
            Return imagemodeproperty
        End Get
        Set(ByVal value As SkinImageMode)
            imagemodeproperty = value
            Refresh()
        End Set
    End Property

    ''' <summary>
    ''' The divisor for the DEFAULT and TOP modes: a ratio of 2 on a 200x100 client area gives a
    ''' 100x50 fitting box.
    ''' </summary>
    Public Property ImageRatio() As Single
        Get
            Return imageratioproperty
        End Get
        Set(ByVal value As Single)
            imageratioproperty = value
            Refresh()
        End Set
    End Property

    Public Property Buffered() As Boolean
        Get
            Return bufferedproperty
        End Get
        Set(ByVal value As Boolean)
            bufferedproperty = value
            If value Then
                SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
            Else
                SetStyle(ControlStyles.OptimizedDoubleBuffer, False)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Text always reads as empty, and any value set is discarded.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Return ""
        End Get
        Set(ByVal value As String)
            MyBase.Text = ""
        End Set
    End Property

#End Region

#Region "Drawing"

    Protected Overrides Sub onpaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        Dim brushback As New SolidBrush(BackColor)
        e.Graphics.FillRectangle(brushback, e.ClipRectangle)
        brushback.Dispose()

        e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality

        If imageproperty IsNot Nothing Then

            Dim target As SizeF
            Dim source As SizeF
            Dim offset As New PointF

            target = ClientSize
            source = imageproperty.Size

            Select Case imagemodeproperty
                Case SkinImageMode.TOP, SkinImageMode.DEFAULT
                    Dim realimagesize As SizeF = target
                    realimagesize.Width = realimagesize.Width / imageratioproperty
                    realimagesize.Height = realimagesize.Height / imageratioproperty
                    getimageareaf(realimagesize, False, True, source, offset)
                    ' getimageareaf centres the image only within the reduced box, so half of the
                    ' leftover client space is added here. For a 200x100 client, ratio 2 and a
                    ' 40x20 image, the shift is (30,15) plus (50,25), giving (80,40).
                    offset.X = offset.X + (target.Width - realimagesize.Width) / 2
                    offset.Y = offset.Y + (target.Height - realimagesize.Height) / 2
                    If imagemodeproperty = SkinImageMode.TOP Then
                        offset.Y = 0
                    End If
                Case SkinImageMode.FILL
                    getimageareaf(target, True, False, source, offset)
                Case SkinImageMode.GROW
                    getimageareaf(target, True, True, source, offset)
            End Select

            Dim attr As New ImageAttributes
            ' TileFlipXY stops high-quality interpolation from blending the image's border pixels
            ' with empty space outside it.
            attr.SetWrapMode(Drawing2D.WrapMode.TileFlipXY)

            ' By this point source holds the drawn size, and the whole image is scaled into that
            ' rectangle.
            e.Graphics.DrawImage(imageproperty, New Rectangle(CInt(offset.X), CInt(offset.Y), CInt(source.Width), CInt(source.Height)), 0, 0, imageproperty.Width, imageproperty.Height, GraphicsUnit.Pixel, attr)
            attr.Dispose()

        End If

        If imagestatus > 0 Then
            ' The 7-pixel dot is scaled by the monitor DPI factors and centred in the control.
            Dim ellipsesize As New Size(CInt(7 * atsskin.Skin.monitordpixfactor), CInt(7 * atsskin.Skin.monitordpiyfactor))
            Dim rectangle1 As Rectangle = New Rectangle((Width - ellipsesize.Width) \ 2, (Height - ellipsesize.Height) \ 2, ellipsesize.Width, ellipsesize.Height)
            Dim brush1 As Brush = If(imagestatus = 1, atsskin.Skin.skinfacelighterbrush, atsskin.Skin.skinselectbrushmodernhigh)
            e.Graphics.FillEllipse(brush1, rectangle1)
        End If

        RaiseEvent CustomPaint(e)

    End Sub

    Private Sub userinitialize()

        ' With these styles all painting happens in OnPaint, and a resize repaints the control, so
        ' the offsets are recomputed.
        SetStyle(ControlStyles.UserPaint, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.ResizeRedraw, True)

    End Sub

    ''' <summary>
    ''' On entry sourcesize is the image size; on exit it is the drawn size, clamped to targetsize,
    ''' and shift is the top-left offset, never negative.
    ''' </summary>
    Private Sub getimageareaf(ByVal targetsize As SizeF, ByVal upsample As Boolean, ByVal aspectratio As Boolean, ByRef sourcesize As SizeF, ByRef shift As PointF)

        Dim ratiox As Single = sourcesize.Width / targetsize.Width
        Dim ratioy As Single = sourcesize.Height / targetsize.Height
        ' The larger ratio marks the axis that limits an aspect-preserving fit.
        Dim ratiomax As Single = Math.Max(ratiox, ratioy)
        Dim original As SizeF = sourcesize

        ' An image that already fits is drawn at its natural size and centred when upsampling is
        ' off.
        If sourcesize.Width <= targetsize.Width AndAlso sourcesize.Height <= targetsize.Height AndAlso upsample = False Then
            shift.X = (targetsize.Width - sourcesize.Width) / 2
            shift.Y = (targetsize.Height - sourcesize.Height) / 2
        Else
            If aspectratio Then
                ' Example: a 400x100 image in a 200x200 target gives ratios 2 and 0.5, a maximum
                ' of 2, a drawn size of 200x50 and a shift of (0,75).
                sourcesize.Width = sourcesize.Width / ratiomax
                sourcesize.Height = sourcesize.Height / ratiomax
                shift.X = (targetsize.Width - sourcesize.Width) / 2
                shift.Y = (targetsize.Height - sourcesize.Height) / 2
            Else
                ' Each axis is scaled on its own, and without upsampling neither axis grows past
                ' the original size.
                sourcesize.Width = sourcesize.Width / ratiox
                sourcesize.Height = sourcesize.Height / ratioy
                If upsample = False Then
                    If sourcesize.Width > original.Width Then
                        sourcesize.Width = original.Width
                    End If
                    If sourcesize.Height > original.Height Then
                        sourcesize.Height = original.Height
                    End If
                End If
                shift.X = (targetsize.Width - sourcesize.Width) / 2
                shift.Y = (targetsize.Height - sourcesize.Height) / 2
            End If
        End If

        ' These clamps keep the drawn rectangle inside the target area.
        If shift.X < 0 Then
            shift.X = 0
        End If

        If shift.Y < 0 Then
            shift.Y = 0
        End If

        If sourcesize.Width > targetsize.Width Then
            sourcesize.Width = targetsize.Width
        End If

        If sourcesize.Height > targetsize.Height Then
            sourcesize.Height = targetsize.Height
        End If

    End Sub

#End Region

End Class
