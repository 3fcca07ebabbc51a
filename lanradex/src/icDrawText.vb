''' <summary>
''' A control that paints its Text in bold, sized from its height and placed according to TextAlign,
''' and that can resize its own width to fit that text. When ConformWidth is on, setting Text or
''' changing size calls conformwidthcore, which sets Width and so re-enters OnSizeChanged. The
''' second measurement gives the same width, so the chain stops. Only the family of the inherited
''' Font is used; size and style come from the height.
''' </summary>
Public Class icDrawText
    Inherits Control

    'Constants
    Private Const SPACERX As Integer = 10
    'Private variables
    Private fontproperty As Font
    ''' <summary>
    ''' Starts empty so painting and measuring never see Nothing.
    ''' </summary>
    Private textproperty As String = ""
    Private textalignproperty As ContentAlignment
    Private _ConformWidth As Boolean

    'Constructor
    Public Sub New()
        'Set the control style
        SetStyle(ControlStyles.UserPaint, True)
        ' Background erasing is left to OnPaint, which fills the whole area itself.
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
    End Sub

    'Properties
    Public Overrides Property Text() As String
        Get
            Return textproperty
        End Get
        Set(ByVal Value As String)
            textproperty = Value
            If _ConformWidth Then
                conformwidthcore()
            End If
            Refresh()
        End Set
    End Property
    Public Property TextAlign() As ContentAlignment
        Get
            Return textalignproperty
        End Get
        Set(ByVal Value As ContentAlignment)
            textalignproperty = Value
            Refresh()
        End Set
    End Property
    Public Property ConformWidth() As Boolean
        Get
            Return _ConformWidth
        End Get
        Set(ByVal Value As Boolean)
            ' Turning this on does not resize the control at once; the next Text or size change
            ' does.
            _ConformWidth = Value
        End Set
    End Property

    'Protected Overrides methods
    Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
        MyBase.OnSizeChanged(e)
        If _ConformWidth Then
            conformwidthcore()
        End If
        Invalidate()
    End Sub
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim backbrush As New SolidBrush(BackColor)
        Dim forebrush As New SolidBrush(ForeColor)
        Dim format As New StringFormat
        Dim rect As Rectangle
        Dim styledfont As Font
        rect = New Rectangle(0, 0, Width, Height)
        e.Graphics.FillRectangle(backbrush, rect)
        If textproperty <> "" Then
            setupformat(format, textalignproperty)
            ' Font height is 70% of the control's height in pixels, at least 2: a control 20
            ' pixels high draws with a 14-pixel bold font.
            styledfont = New Font( _
                            Font.FontFamily, _
                            Math.Max(0.7F * Height, 2), _
                            FontStyle.Bold, _
                            GraphicsUnit.Pixel)
            ' The text is laid out within the full client rectangle using the alignment chosen by
            ' setupformat.
            e.Graphics.DrawString(textproperty, styledfont, forebrush, CType(rect, RectangleF), format)
            styledfont.Dispose()
        End If
        format.Dispose()
        forebrush.Dispose()
        backbrush.Dispose()
    End Sub

    'Private methods
    Private Sub conformwidthcore()
        Dim superfluouspixels As Single
        Dim controlwidth As Integer
        Dim measurefont As Font
        Dim graphics As Graphics
        ' Empty text leaves the width unchanged.
        If textproperty <> "" Then
            graphics = CreateGraphics()
            graphics.PageUnit = GraphicsUnit.Pixel
            ' Measurement uses a regular font at 80% of the height, larger than the 70% bold font
            ' used for painting. It then adds SPACERX scaled by the horizontal DPI factor and
            ' rounded. With height 20 and a factor of 1.5, text is measured at 16 pixels and 15
            ' pixels are added.
            measurefont = _
                New Font( _
                    Font.FontFamily, _
                    Math.Max(0.8F * Height, 2), _
                    FontStyle.Regular, _
                    GraphicsUnit.Pixel)
            superfluouspixels = CInt(SPACERX * atsskin.Skin.monitordpixfactor)
            controlwidth = _
                CInt(graphics.MeasureString(textproperty, measurefont).Width) + _
                CInt(superfluouspixels)
            measurefont.Dispose()
            graphics.Dispose()
            Width = controlwidth
        End If
    End Sub
    ''' <summary>
    ''' Splits a ContentAlignment into its horizontal part, Alignment, and its vertical part,
    ''' LineAlignment; Near means left or top and Far means right or bottom.
    ''' </summary>
    Private Sub setupformat(ByVal format As StringFormat, _
                            ByVal align As ContentAlignment)
        Select Case align
            Case ContentAlignment.BottomCenter
                format.Alignment = StringAlignment.Center
                format.LineAlignment = StringAlignment.Far
            Case ContentAlignment.BottomLeft
                format.Alignment = StringAlignment.Near
                format.LineAlignment = StringAlignment.Far
            Case ContentAlignment.BottomRight
                format.Alignment = StringAlignment.Far
                format.LineAlignment = StringAlignment.Far
            Case ContentAlignment.MiddleCenter
                format.Alignment = StringAlignment.Center
                format.LineAlignment = StringAlignment.Center
            Case ContentAlignment.MiddleLeft
                format.Alignment = StringAlignment.Near
                format.LineAlignment = StringAlignment.Center
            Case ContentAlignment.MiddleRight
                format.Alignment = StringAlignment.Far
                format.LineAlignment = StringAlignment.Center
            Case ContentAlignment.TopCenter
                format.Alignment = StringAlignment.Center
                format.LineAlignment = StringAlignment.Near
            Case ContentAlignment.TopLeft
                format.Alignment = StringAlignment.Near
                format.LineAlignment = StringAlignment.Near
            Case ContentAlignment.TopRight
                format.Alignment = StringAlignment.Far
                format.LineAlignment = StringAlignment.Near
        End Select
    End Sub

End Class
