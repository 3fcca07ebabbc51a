' Draws a single-line caption bar that also works as a drag handle. Mouse handlers turn a press
' followed by a move past a small threshold into DragStarted, then DragMoved and DragDropped, all
' with screen coordinates. OnPaint lays the bar out from both ends: an optional leading dot, a
' bold name and a regular value split from CaptionText, right-aligned CaptionTextRight, optional
' centred text, and up to three coloured indicator dots at the far right. Each setter stores its
' value and calls Refresh, so the control repaints straight away.
Imports atsskin.Skin

Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

Public Class CaptionLabel
    Inherits Label

    Event DragStarted()
    Event DragMoved(ByVal screenpoint As Point)
    Event DragDropped(ByVal screenpoint As Point)

    Public Property CaptionText As String
        Set(ByVal value As String)
            captiontextproperty = value
            Me.Refresh()
        End Set
        Get
            Return captiontextproperty
        End Get
    End Property
    ''' <summary>
    ''' Paint splits this at the first "|": "Host|alpha" draws "Host" in bold and then "alpha". Text
    ''' without a pipe is drawn bold in full.
    ''' </summary>
    Private captiontextproperty As String = ""

    Public Property CaptionTextRight As String
        Set(ByVal value As String)
            captiontextrightproperty = value
            Me.Refresh()
        End Set
        Get
            Return captiontextrightproperty
        End Get
    End Property
    Private captiontextrightproperty As String = ""

    Public Property CaptionTextCenter As String
        Set(ByVal value As String)
            captiontextcenterproperty = value
            Me.Refresh()
        End Set
        Get
            Return captiontextcenterproperty
        End Get
    End Property
    Private captiontextcenterproperty As String = ""

    ''' <summary>
    ''' Only the value 1 draws a leading dot; any other value draws nothing there.
    ''' </summary>
    Public Property CaptionSymbol As Integer
        Set(ByVal value As Integer)
            captionsymbolproperty = value
            Me.Refresh()
        End Set
        Get
            Return captionsymbolproperty
        End Get
    End Property
    Private captionsymbolproperty As Integer

    ''' <summary>
    ''' The index must be 0 to 2, the bounds of indicatorcolors. The ARGB comparison skips the
    ''' repaint when the colour is unchanged.
    ''' </summary>
    Public Sub SetIndicator(ByVal index As Integer, ByVal color As Color)
        If indicatorcolors(index).ToArgb <> color.ToArgb Then
            indicatorcolors(index) = color
            Me.Refresh()
        End If
    End Sub

    Public Sub ResetIndicator(ByVal index As Integer)
        If indicatorcolors(index).ToArgb <> Color.Empty.ToArgb Then
            indicatorcolors(index) = Color.Empty
            Me.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Unlike SetIndicator and ResetIndicator, this always repaints, even if every slot is already
    ''' empty.
    ''' </summary>
    Public Sub ResetAllIndicators()
        For rowcount As Integer = 0 To indicatorcolors.Length - 1
            indicatorcolors(rowcount) = Color.Empty
        Next
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Index 0 is drawn rightmost. An Empty entry means the slot is hidden, but its position is
    ''' still reserved.
    ''' </summary>
    Private indicatorcolors() As Color = New Color() {Color.Empty, Color.Empty, Color.Empty}

    Private mousepoint As Point
    Private mouseflag As Boolean
    Private dragflag As Boolean
    ''' <summary>
    ''' These are pixel thresholds the pointer must exceed on either axis before a press becomes a
    ''' drag. OnHandleCreated rescales them, so a factor of 1.5 gives 6.
    ''' </summary>
    Private dragwidth As Integer = 4
    Private dragheight As Integer = 4

    Public Sub New()

        ' ********************************************************************************
        ' Set-up any initial options, and create any related control objects.
        ' ********************************************************************************

        MyBase.New()

        ' Call the after-initialize procedure.
        Call afterinitialize()

    End Sub

    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)

        MyBase.OnHandleCreated(e)

        dragwidth = 4 * monitordpixfactor
        dragheight = 4 * monitordpiyfactor

    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)

        MyBase.OnMouseDown(e)

        mousepoint = e.Location
        mouseflag = True

    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)

        MyBase.OnMouseMove(e)

        ' The move must be strictly greater than the threshold. DragStarted fires once per press
        ' because dragflag stays set until the mouse button is released.
        If mouseflag AndAlso Not dragflag _
           AndAlso (Math.Abs(e.Location.X - mousepoint.X) > dragwidth _
           OrElse Math.Abs(e.Location.Y - mousepoint.Y) > dragheight) Then
            dragflag = True
            RaiseEvent DragStarted()
        End If

        If dragflag Then RaiseEvent DragMoved(Me.PointToScreen(e.Location))

    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)

        MyBase.OnMouseUp(e)

        ' A press that never passed the threshold raises no drag events. Both flags are cleared
        ' either way.
        If dragflag Then RaiseEvent DragDropped(Me.PointToScreen(e.Location))

        mouseflag = False
        dragflag = False

    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)

        ' The background is filled by hand because UserPaint and AllPaintingInWmPaint are set in
        ' afterinitialize.
        Dim solidbrush As SolidBrush = New SolidBrush(Me.BackColor)
        e.Graphics.FillRectangle(solidbrush, Me.ClientRectangle)
        solidbrush.Dispose()

        e.Graphics.SmoothingMode = SmoothingMode.HighQuality

        Dim symbolsize As Size
        ' At factor 1 the dots are 7x7. Otherwise they are 6 scaled, so a factor of 1.5 gives 9x9
        ' with a 9-pixel pad.
        If monitordpixfactor = 1 Then
            symbolsize = New Size(7, 7)
        Else
            symbolsize = New Size(CInt(6 * monitordpixfactor), CInt(6 * monitordpiyfactor))
        End If
        Dim symbolpad As Integer = CInt(6 * monitordpixfactor)

        Dim stringformat As StringFormat = New StringFormat With {.LineAlignment = StringAlignment.Center, .Alignment = StringAlignment.Near, .Trimming = StringTrimming.EllipsisCharacter}
        stringformat.FormatFlags = stringformat.FormatFlags Or StringFormatFlags.NoWrap
        Dim rectangle As Rectangle

        ' Reserves room for the three indicator dots. At factor 1 this is 12 + 21 + 6 = 39 pixels.
        Dim rightsymbolswidth As Integer = 2 * symbolpad + 3 * symbolsize.Width + 2 * (symbolsize.Width \ 2)
        Dim rightpadwidth As Integer = symbolpad + CInt(e.Graphics.MeasureString(captiontextrightproperty, Me.Font).Width) + rightsymbolswidth
        Dim leftcurrentx As Integer = symbolpad

        If captionsymbolproperty = 1 Then
            rectangle = New Rectangle(leftcurrentx, CInt((Me.Height - symbolsize.Height) / 2), symbolsize.Width, symbolsize.Height)
            e.Graphics.FillEllipse(skinselectbrushmodernhigh, rectangle)
            leftcurrentx += symbolsize.Width + symbolpad
        End If

        Dim solidbrushmain As SolidBrush = New SolidBrush(Me.ForeColor)
        ' The right edge of this rectangle is Width minus rightpadwidth. Shifting X and Width
        ' together for the name keeps that edge fixed.
        rectangle = New Rectangle(leftcurrentx, 0, Me.Width - leftcurrentx - rightpadwidth, Me.Height)

        If rectangle.Width > 0 Then

            Dim name As String
            Dim value As String
            Dim pipeindex As Integer = captiontextproperty.IndexOf("|"c)
            If pipeindex > -1 Then
                name = captiontextproperty.Substring(0, pipeindex)
                value = captiontextproperty.Substring(pipeindex + 1)
            Else
                name = captiontextproperty
                value = ""
            End If

            If name <> "" Then
                Dim bold As Font = New Font(Me.Font, FontStyle.Bold)
                e.Graphics.DrawString(name, bold, solidbrushmain, rectangle, stringformat)
                Dim displaywidth As Integer = CInt(e.Graphics.MeasureString(name, bold).Width) + symbolpad
                rectangle.X += displaywidth
                rectangle.Width -= displaywidth
                bold.Dispose()
            End If

            If rectangle.Width > 0 AndAlso value <> "" Then
                e.Graphics.DrawString(value, Me.Font, solidbrushmain, rectangle, stringformat)
            End If

        End If

        ' Widening by the right text's share moves the right edge to Width minus
        ' rightsymbolswidth. Far alignment then puts CaptionTextRight just left of the indicators.
        ' If the left area had no width, the unshifted rectangle is used instead.
        rectangle.Width += (rightpadwidth - rightsymbolswidth)
        If rectangle.Width > 0 Then
            stringformat.Alignment = StringAlignment.Far
            e.Graphics.DrawString(captiontextrightproperty, Me.Font, solidbrushmain, rectangle, stringformat)
        End If

        If captiontextcenterproperty <> "" Then
            stringformat.Alignment = StringAlignment.Center
            ' This uses the whole client area, so it can overlap the left and right texts.
            e.Graphics.DrawString(captiontextcenterproperty, Me.Font, solidbrushmain, Me.ClientRectangle, stringformat)
        End If

        solidbrushmain.Dispose()
        stringformat.Dispose()

        ' Show indicators ... draw, right to left.
        Dim rightcurrentx As Integer = Me.Width - symbolpad - symbolsize.Width
        rectangle = New Rectangle(rightcurrentx, CInt((Me.Height - symbolsize.Height) / 2), symbolsize.Width, symbolsize.Height)
        Dim solidbrushindicator As SolidBrush = New SolidBrush(Color.Empty)
        For rowcount As Integer = 0 To indicatorcolors.Length - 1
            If Not indicatorcolors(rowcount).IsEmpty Then
                solidbrushindicator.Color = indicatorcolors(rowcount)
                e.Graphics.FillEllipse(solidbrushindicator, rectangle)
            End If
            ' The step is one dot width plus half a pad. It advances even for empty slots, so each
            ' index keeps a fixed position.
            rectangle.X -= symbolsize.Width + symbolpad \ 2
        Next
        solidbrushindicator.Dispose()

    End Sub

    Private Sub afterinitialize()

        ' Control Style
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        ' ResizeRedraw makes a resize repaint the whole bar, so the layout is recomputed from the
        ' new width.
        Me.SetStyle(ControlStyles.ResizeRedraw, True)

    End Sub

End Class
