Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

''' <summary>
''' The dark skin: its colours, brushes and the monitor figures that forms and controls scale by.
''' </summary>
Public Module Skin

    ''' <summary>
    ''' The private constructor leaves only the shared colours for use; all are opaque greys except
    ''' the three blue select colours.
    ''' </summary>
    Public NotInheritable Class KNOWNCOLORS
        Private Sub New()
        End Sub
        ''' <summary>
        ''' The face colours grow lighter in this order, from 39 per channel when pressed to 81 for
        ''' the light face.
        ''' </summary>
        Public Shared ReadOnly SKINFACEPRESSCOLOR As Color = Color.FromArgb(39, 39, 39)
        Public Shared ReadOnly SKINFACEDARKERCOLOR As Color = Color.FromArgb(46, 46, 46)
        Public Shared ReadOnly SKINFACEDARKCOLOR As Color = Color.FromArgb(51, 51, 51)
        Public Shared ReadOnly SKINFACEDARKALTCOLOR As Color = Color.FromArgb(56, 56, 56)
        Public Shared ReadOnly SKINFACECHECKCOLOR As Color = Color.FromArgb(66, 66, 66)
        Public Shared ReadOnly SKINFACELIGHTCOLOR As Color = Color.FromArgb(81, 81, 81)
        Public Shared ReadOnly SKINTEXTBACKCOLOR As Color = Color.FromArgb(32, 32, 32)
        Public Shared ReadOnly SKINTEXTLOWCOLOR As Color = Color.FromArgb(150, 150, 150)
        Public Shared ReadOnly SKINTEXTCOLOR As Color = Color.FromArgb(227, 227, 227)
        Public Shared ReadOnly SKINSELECTCOLORMODERN As Color = Color.FromArgb(21, 125, 192)
        Public Shared ReadOnly SKINSELECTCOLORMODERNHIGH As Color = Color.FromArgb(51, 163, 235)
        Public Shared ReadOnly SKINSELECTLIGHTCOLOR As Color = Color.FromArgb(125, 178, 214)
    End Class

    ''' <summary>
    ''' Module-level brushes are created once and shared by every control that paints with them;
    ''' callers use them without disposing them, since a later paint would then meet a disposed
    ''' brush.
    ''' </summary>
    Public ReadOnly skinfacepressbrush As New SolidBrush(KNOWNCOLORS.SKINFACEPRESSCOLOR)
    Public ReadOnly skinfacedarkerbrush As New SolidBrush(KNOWNCOLORS.SKINFACEDARKERCOLOR)
    Public ReadOnly skinfacedarkbrush As New SolidBrush(KNOWNCOLORS.SKINFACEDARKCOLOR)
    Public ReadOnly skinfacedarkaltbrush As New SolidBrush(KNOWNCOLORS.SKINFACEDARKALTCOLOR)
    Public ReadOnly skinfacecheckbrush As New SolidBrush(KNOWNCOLORS.SKINFACECHECKCOLOR)
    ''' <summary>
    ''' The lighter face and the modern grey have no entry in KNOWNCOLORS and exist only as brushes.
    ''' </summary>
    Public ReadOnly skinfacelighterbrush As New SolidBrush(Color.FromArgb(112, 112, 112))
    Public ReadOnly skintextbrush As New SolidBrush(KNOWNCOLORS.SKINTEXTCOLOR)
    Public ReadOnly skinmoderngreybrush As New SolidBrush(Color.FromArgb(128, 128, 128))
    Public ReadOnly skinselectbrushmodernhigh As New SolidBrush(KNOWNCOLORS.SKINSELECTCOLORMODERNHIGH)

    ''' <summary>Screen dots per inch over 96; every designer size is multiplied by these.</summary>
    Public monitordpixfactor As Single = dpifactor(True)
    ''' <summary>
    ''' The vertical counterpart; both factors and both resolutions are read once, when the module
    ''' is first used, so later screen changes are not picked up.
    ''' </summary>
    Public monitordpiyfactor As Single = dpifactor(False)
    ''' <summary>
    ''' Only the primary screen is measured, in pixels.
    ''' </summary>
    Public monitorhresolution As Integer = Screen.PrimaryScreen.Bounds.Width
    Public monitorvresolution As Integer = Screen.PrimaryScreen.Bounds.Height

    ''' <summary>Set when the program is closing, so that forms no longer refuse to close.</summary>
    Public mastercloseflag As Boolean

    ''' <summary>
    ''' Asks a screen Graphics for its DPI: at 144 dpi the factor is 144 / 96 = 1.5; if the screen
    ''' cannot be queried the factor is 1, so sizes stay as designed.
    ''' </summary>
    Private Function dpifactor(horizontal As Boolean) As Single
        Try
            Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                Return If(horizontal, g.DpiX, g.DpiY) / 96.0F
            End Using
        Catch ex As Exception
            Return 1.0F
        End Try
    End Function

    ''' <summary>Outline of the rectangle with its corners rounded off by the given radius.</summary>
    Public Function CreateRoundedRectangle(rect As Rectangle, radius As Integer) As GraphicsPath
        Dim path As New GraphicsPath
        ' The arc diameter is twice the radius, but no larger than the shorter side and at least
        ' 1: a 100 by 20 rectangle with radius 3 gets 6; with radius 20 it gets 20, so the short
        ' ends become half circles.
        Dim d As Integer = Math.Max(1, Math.Min(radius * 2, Math.Min(rect.Width, rect.Height)))
        ' The arcs go clockwise from the top-left corner; GraphicsPath joins consecutive arcs with
        ' straight edges and CloseFigure adds the last one, from bottom-left back to top-left.
        path.AddArc(rect.X, rect.Y, d, d, 180, 90)
        path.AddArc(rect.Right - d, rect.Y, d, d, 270, 90)
        path.AddArc(rect.Right - d, rect.Bottom - d, d, d, 0, 90)
        path.AddArc(rect.X, rect.Bottom - d, d, d, 90, 90)
        path.CloseFigure()
        Return path
    End Function

    ''' <summary>Scales a designer length by the horizontal factor.</summary>
    Friend Function sx(value As Integer) As Integer
        ' CInt rounds to the nearest integer, halves to even: 3 at factor 1.25 is 3.75, so 4.
        Return CInt(value * monitordpixfactor)
    End Function

    ''' <summary>
    ''' Same rounding for heights and Y offsets, by the vertical factor.
    ''' </summary>
    Friend Function sy(value As Integer) As Integer
        Return CInt(value * monitordpiyfactor)
    End Function

End Module
