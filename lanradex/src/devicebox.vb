''' <summary>
''' A lightweight box, not itself a control, that an owner draws onto its own Graphics and hit-tests
''' by point; its bounds, colors, font and text sit in auto-implemented properties. Paint fills the
''' bounds with a small inset and draws any text at the box's midpoint, with the caller's
''' StringFormat deciding alignment around that point.
''' </summary>
Public Class DeviceBox

    'Constructor
    Public Sub New()
        ' New boxes are visible, and SearchText starts empty rather than Nothing.
        Visible = True
        SearchText = ""
    End Sub

    'Properties
    Public Property Location() As Point
    Public Property Size() As Size
    Public Property BackColor() As Color
    Public Property ForeColor() As Color
    Public Property Text() As String
    Public Property Font() As Font
    Public Property Visible() As Boolean
    Public Property SearchText() As String

    ''' <summary>
    ''' Exclusive right edge: X plus width.
    ''' </summary>
    Public ReadOnly Property Right() As Integer
        Get
            Return Location.X + Size.Width
        End Get
    End Property

    Public Function GetRectangle() As Rectangle
        Return New Rectangle(_Location, _Size)
    End Function

    Public Sub Paint(ByVal g As Graphics, ByVal format As StringFormat)
        Dim backbrush As SolidBrush
        Dim forebrush As SolidBrush
        Dim rect As Rectangle
        backbrush = New SolidBrush(_BackColor)
        forebrush = New SolidBrush(_ForeColor)
        rect = New Rectangle(_Location, _Size)
        ' The fill is inset on each side by the DPI factors rounded to whole pixels, leaving a gap
        ' between adjacent boxes; Contains still tests the full bounds.
        rect.Inflate(-CInt(atsskin.Skin.monitordpixfactor), -CInt(atsskin.Skin.monitordpiyfactor))
        g.FillRectangle(backbrush, rect)
        If _Text <> "" Then
            g.DrawString(_Text, _Font, forebrush, Location.X + _Size.Width / 2.0F, Location.Y + _Size.Height / 2.0F, format)
        End If
        backbrush.Dispose()
        forebrush.Dispose()
    End Sub

    Public Function Contains(ByVal p As Point) As Boolean
        Dim rect As New Rectangle(_Location, _Size)
        Return rect.Contains(p)
    End Function

End Class
