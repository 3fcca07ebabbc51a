' Displays one Image in a self-painted control, scaled and centered in the client area by one of
' three modes. Setting Image, ImageMode or ImageRatio stores the value and repaints at once.
' OnPaint clears to BackColor, gets the drawn size and top-left offset from getimageareaf, draws
' the image there, then raises CustomPaint so handlers can draw over it.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D

Public Class icImageBox

    Private imageproperty As Image
    Private imagemodeproperty As ImageModeEnum
    ''' <summary>
    ''' Used only in ASPECTNOUPSAMPLING mode, where the client area is divided by it; 1 means the
    ''' whole client area.
    ''' </summary>
    Private imageratioproperty As Single = 1.0F

    ''' <summary>
    ''' Raised at the end of every paint, after the image, with the same Graphics.
    ''' </summary>
    Public Event CustomPaint(ByVal e As PaintEventArgs)

    Public Sub New()
        MyBase.New()

        'This call is required by the Control Designer.
        InitializeComponent()

        userinitialize()

    End Sub

    Public Property Image() As Image
        Get
            Return imageproperty
        End Get
        Set(ByVal value As Image)
            imageproperty = value
            Me.Refresh()
        End Set
    End Property

    Public Property [ImageMode]() As ImageModeEnum
        Get
            Return imagemodeproperty
        End Get
        Set(ByVal value As ImageModeEnum)
            imagemodeproperty = value
            Me.Refresh()
        End Set
    End Property

    Public Property ImageRatio() As Single
        Get
            Return imageratioproperty
        End Get
        Set(ByVal value As Single)
            imageratioproperty = value
            Me.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Always reads as empty and stores empty in the base, so the control keeps no text.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Return ""
        End Get
        Set(ByVal value As String)
            MyBase.Text = ""
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim brush As SolidBrush
        Dim targetpoint As PointF
        Dim imageattribute As ImageAttributes
        Dim sourcesize, targetsize As SizeF

        brush = New SolidBrush(Me.BackColor)
        e.Graphics.FillRectangle(brush, e.ClipRectangle)
        brush.Dispose()
        e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic

        If Not imageproperty Is Nothing Then
            ' Here sourcesize is the client area and targetsize the image size; getimageareaf
            ' takes them in the opposite roles and overwrites targetsize with the drawn size.
            sourcesize = ClientSize
            targetsize = imageproperty.Size
            Select Case imagemodeproperty
                Case ImageModeEnum.ASPECTNOUPSAMPLING
                    Dim tempsourcesize As SizeF
                    tempsourcesize = sourcesize
                    ' A client area of 200x100 with ratio 2 gives a 100x50 box to fit the image
                    ' into.
                    tempsourcesize.Width = tempsourcesize.Width / imageratioproperty
                    tempsourcesize.Height = tempsourcesize.Height / imageratioproperty
                    Me.getimageareaf(tempsourcesize, False, True, targetsize, targetpoint)
                    ' Moves the offset by half the size difference so the image is centered in the
                    ' full client area; a 50x50 image in that box gets (25,0)+(50,25)=(75,25).
                    targetpoint.X =
                      CSng(targetpoint.X + (sourcesize.Width - tempsourcesize.Width) / 2)
                    targetpoint.Y =
                      CSng(targetpoint.Y + (sourcesize.Height - tempsourcesize.Height) / 2)
                Case ImageModeEnum.NOASPECTWITHUPSAMPLING
                    Me.getimageareaf(sourcesize, True, False, targetsize, targetpoint)
                Case ImageModeEnum.ASPECTWITHUPSAMPLING
                    Me.getimageareaf(sourcesize, True, True, targetsize, targetpoint)
            End Select

            ' A mode value not matched above leaves the offset at (0,0) and the image at its own
            ' size.
            imageattribute = New ImageAttributes
            ' Mirrored wrapping makes bicubic filtering at the border sample mirrored pixels
            ' instead of blending in the empty space around the image.
            imageattribute.SetWrapMode(WrapMode.TileFlipXY)
            e.Graphics.DrawImage(imageproperty, _
              New System.Drawing.Rectangle(CInt(targetpoint.X), CInt(targetpoint.Y), _
              CInt(targetsize.Width), CInt(targetsize.Height)), _
              0, 0, imageproperty.Width, imageproperty.Height, _
              GraphicsUnit.Pixel, imageattribute)
            imageattribute.Dispose()
        End If

        RaiseEvent CustomPaint(e)

    End Sub

    Private Sub userinitialize()

        ' OnPaint draws everything, including its own background, and ResizeRedraw repaints on
        ' resize because the centering depends on ClientSize.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)

    End Sub

    ''' <summary>
    ''' Fits an image of size sourcesize into the area targetsize, returning the drawn size in
    ''' sourcesize and the centering offset in shift. Area 200x100 and image 400x100 with aspect
    ''' give factors 2 and 1, best 2, size 200x50, shift (0,25).
    ''' </summary>
    Private Sub getimageareaf(ByVal targetsize As SizeF, _
      ByVal upsample As Boolean, ByVal aspectratio As Boolean, _
      ByRef sourcesize As SizeF, ByRef shift As PointF)

        Dim sizefactorx, sizefactory, bestsizefactor As Single
        Dim origsourcesize As SizeF

        'determine the zoom size

        sizefactorx = sourcesize.Width / targetsize.Width
        sizefactory = sourcesize.Height / targetsize.Height
        bestsizefactor = Math.Max(sizefactorx, sizefactory)
        origsourcesize = sourcesize

        ' An image that already fits keeps its own size and is only centered, unless upsampling is
        ' asked for.
        If (sourcesize.Width <= targetsize.Width) AndAlso _
          (sourcesize.Height <= targetsize.Height) AndAlso _
          upsample = False Then
            shift.X = CSng((targetsize.Width - sourcesize.Width) / 2)
            shift.Y = CSng((targetsize.Height - sourcesize.Height) / 2)
            Exit Sub
        End If

        If aspectratio = True Then
            sourcesize.Width = sourcesize.Width / bestsizefactor
            sourcesize.Height = sourcesize.Height / bestsizefactor
            shift.X = CSng((targetsize.Width - sourcesize.Width) / 2)
            shift.Y = CSng((targetsize.Height - sourcesize.Height) / 2)
        Else
            ' Without aspect, each axis scales to fill the area; with upsample off, an axis never
            ' grows past its original size.
            sourcesize.Width = sourcesize.Width / sizefactorx
            sourcesize.Height = sourcesize.Height / sizefactory
            If upsample = False Then
                If sourcesize.Width > origsourcesize.Width Then
                    sourcesize.Width = origsourcesize.Width
                End If
                If sourcesize.Height > origsourcesize.Height Then
                    sourcesize.Height = origsourcesize.Height
                End If
            End If
            shift.X = CSng((targetsize.Width - sourcesize.Width) / 2)
            shift.Y = CSng((targetsize.Height - sourcesize.Height) / 2)
        End If

        If shift.X < 0 Then shift.X = 0
        If shift.Y < 0 Then shift.Y = 0
        If sourcesize.Width > targetsize.Width Then sourcesize.Width = targetsize.Width
        If sourcesize.Height > targetsize.Height Then sourcesize.Height = targetsize.Height

    End Sub

    ''' <summary>
    ''' ASPECTNOUPSAMPLING is the default because the backing field starts at zero.
    ''' </summary>
    Public Enum ImageModeEnum As Integer
        ASPECTNOUPSAMPLING = 0
        NOASPECTWITHUPSAMPLING = 1
        ASPECTWITHUPSAMPLING = 2
    End Enum

End Class
