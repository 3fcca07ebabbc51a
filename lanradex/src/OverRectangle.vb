''' <summary>
''' Draws a rectangle outline over a host control using four thin OverLine child controls, one per
''' edge, and lets the user drag those edges to resize it. Two rectangles are kept in step:
''' sourcerectangle is in the caller's range units and memoryrectangle is in pixels relative to the
''' clipping rectangle. rectangletransform converts between them according to rangetype: 1 uses
''' separate x and y ranges, 2 uses one range for both axes, and 0 means no range is set.
''' AddToControl should come before SetRectangle, because the host size it captures is what range
''' units are scaled against. Edge drags, MoveRelative and host resizes all change memoryrectangle
''' and call drawrectangle to reposition the lines. Drags and MoveRelative also convert the result
''' back into sourcerectangle, and only drags raise Resize with the Tag value.
''' </summary>
Public Class OverRectangle

    'Events 
    Public Event Resize(ByVal tag As Integer)

    'Constants
    Private Const MINSIZE As Integer = 2

    'Public variables
    Public rangetype As Integer

    'Private variables
    Private tagproperty As Integer
    Private visibleproperty As Boolean
    Private enabledproperty As Boolean
    Private forecolorproperty As Color
    'Graphic lines
    Private line0 As OverLine
    Private line1 As OverLine
    Private line2 As OverLine
    Private line3 As OverLine
    ''' <summary>
    ''' Holds the same four OverLine objects as line0 to line3, indexed by edge so that loops and
    ''' the Tag set in setcommonproperties agree: 0 is top, 1 bottom, 2 left and 3 right.
    ''' </summary>
    Private lines(3) As OverLine
    'Others
    Private container As Control
    ''' <summary>
    ''' Pixel area the outline lives in: its X and Y offset the lines inside the host, and its Width
    ''' and Height are what range units are scaled to; AddToControl and every host resize reset it
    ''' to the host's full client size at origin 0,0.
    ''' </summary>
    Private cliprectangle As Rectangle
    Private clipenforce As Boolean
    ''' <summary>
    ''' Current outline in pixels, relative to the clipping rectangle's origin; drawing, hit
    ''' testing, clamping and GetArea all work from it.
    ''' </summary>
    Private memoryrectangle As Rectangle
    ''' <summary>
    ''' Outline in caller range units, as last passed to SetRectangle or recomputed after a move or
    ''' drag; host resizes rebuild memoryrectangle from it, so the outline keeps its proportions.
    ''' </summary>
    Private sourcerectangle As Rectangle
    Private absoluterangex As Integer
    Private absoluterangey As Integer
    Private relativerange As Integer
    Private isresizable As Boolean
    ''' <summary>
    ''' Set between mouse down and mouse up on an edge; resizex and resizey hold the grab point in
    ''' the pressed line's own coordinates.
    ''' </summary>
    Private isresizing As Boolean
    Private resizex As Integer
    Private resizey As Integer

    'Constructor
    Public Sub New(ByVal color As Color, _
                   ByVal resizable As Boolean)
        forecolorproperty = color
        isresizable = resizable
        'Create the lines
        line0 = New OverLine
        line1 = New OverLine
        line2 = New OverLine
        line3 = New OverLine
        lines(0) = line0
        lines(1) = line1
        lines(2) = line2
        lines(3) = line3
        'Set common props
        setcommonproperties(line0, 0, resizable)
        setcommonproperties(line1, 1, resizable)
        setcommonproperties(line2, 2, resizable)
        setcommonproperties(line3, 3, resizable)
    End Sub

    'Properties
    Public Property Tag() As Integer
        Get
            Return tagproperty
        End Get
        Set(ByVal Value As Integer)
            tagproperty = Value
        End Set
    End Property
    Public Property Visible() As Boolean
        Get
            Return visibleproperty
        End Get
        Set(ByVal Value As Boolean)
            Dim index As Integer
            visibleproperty = Value
            For index = 0 To 3
                lines(index).Visible = Value
            Next
        End Set
    End Property
    Public Property ForeColor() As Color
        Get
            Return forecolorproperty
        End Get
        Set(ByVal Value As Color)
            Dim index As Integer
            forecolorproperty = Value
            For index = 0 To 3
                ' The lines are solid filled controls, so the outline color is their BackColor.
                lines(index).BackColor = Value
            Next
        End Set
    End Property
    Public Property Enabled() As Boolean
        Get
            Return enabledproperty
        End Get
        Set(ByVal Value As Boolean)
            Dim index As Integer
            enabledproperty = Value
            For index = 0 To 3
                lines(index).Enabled = Value
            Next
        End Set
    End Property

    'Public methods
    Public Sub Dispose()
        Dim index As Integer
        ' Detaches from the host's resize notification first, so a later host resize cannot try to
        ' redraw lines that have been disposed.
        If Not container Is Nothing Then RemoveHandler container.SizeChanged, AddressOf sizechangedhandler
        For index = 0 To 3
            lines(index).Dispose()
        Next
    End Sub
    Public Sub AddToControl(ByVal control As Control)
        Dim index As Integer
        container = control
        ' Clipping starts as the host's whole client area; SetClippingRectangle can narrow or
        ' offset it until the next host resize resets it.
        cliprectangle = New Rectangle(0, 0, control.Width, control.Height)
        For index = 0 To 3
            AddHandler lines(index).MouseDown, AddressOf Me.mousedownhandler
            AddHandler lines(index).MouseUp, AddressOf Me.mouseuphandler
            AddHandler lines(index).MouseMove, AddressOf Me.mousemovehandler
            control.Controls.Add(lines(index))
            ' Brought to front so the outline is drawn above the host's other child controls.
            lines(index).BringToFront()
        Next
        AddHandler container.SizeChanged, AddressOf sizechangedhandler
    End Sub
    Public Sub SetClippingRectangle(ByVal rectangle As Rectangle, ByVal enforce As Boolean)
        cliprectangle = rectangle
        clipenforce = enforce
    End Sub
    Public Sub SetAbsoluteRange(ByVal rangex As Integer, _
                                     ByVal rangey As Integer, _
                                     ByVal update As Boolean)
        rangetype = 1
        absoluterangex = rangex
        absoluterangey = rangey
        ' With update set, memoryrectangle is rebuilt from the stored source rectangle under the
        ' new ranges, but the lines do not move until the next drawrectangle call, made by
        ' SetRectangle, MoveRelative, a drag or a host resize.
        If update Then
            'Update rectangles using stored source rectangle
            memoryrectangle = rectangletransform(sourcerectangle, 0, absoluterangex, absoluterangey)
        End If
    End Sub
    Public Sub SetRelativeRange(ByVal range As Integer)
        ' One range scales both axes; unlike SetAbsoluteRange, nothing is recomputed here until
        ' the next SetRectangle or host resize.
        rangetype = 2
        relativerange = range
    End Sub
    Public Sub RemoveFromControl()
        Dim index As Integer
        If Not container Is Nothing Then
            RemoveHandler container.SizeChanged, AddressOf sizechangedhandler
            For index = 0 To 3
                RemoveHandler lines(index).MouseDown, AddressOf Me.mousedownhandler
                RemoveHandler lines(index).MouseUp, AddressOf Me.mouseuphandler
                RemoveHandler lines(index).MouseMove, AddressOf Me.mousemovehandler
                container.Controls.Remove(lines(index))
            Next
        End If
    End Sub
    Public Sub SetRectangle(ByVal rectangle As Rectangle)
        sourcerectangle = rectangle
        ' With no range chosen yet, the rectangle is only stored and nothing is drawn. Example
        ' with rangetype 2, a range of 1000 and a clip 500 pixels wide: X 200 and Width 100 become
        ' 100 and 50 pixels.
        If rangetype <> 0 Then
            Select Case rangetype
                Case 1
                    memoryrectangle = rectangletransform(rectangle, 0, absoluterangex, absoluterangey)
                Case 2
                    memoryrectangle = rectangletransform(rectangle, 0, relativerange, relativerange)
            End Select
            drawrectangle()
        End If
    End Sub
    Public Function GetRectangle() As Rectangle
        ' Returns range units, not pixels; after a drag this is the pixel result converted back,
        ' so rounding can make it differ slightly from what was last set.
        Return sourcerectangle
    End Function
    Private Sub updatesourcerectangle()
        ' Inverse of the conversion done in SetRectangle; with rangetype 0, sourcerectangle is
        ' left unchanged.
        Select Case rangetype
            Case 1
                sourcerectangle = rectangletransform(memoryrectangle, 1, absoluterangex, absoluterangey)
            Case 2
                sourcerectangle = rectangletransform(memoryrectangle, 1, relativerange, relativerange)
        End Select
    End Sub
    Public Function Contains(ByVal x As Integer, _
                             ByVal y As Integer) As Boolean
        ' A hidden or disabled outline never reports a hit; otherwise x and y are tested in pixels
        ' relative to the clipping rectangle's origin, not in host coordinates.
        If Not visibleproperty Then
            Contains = False
        Else
            If Not enabledproperty Then
                Contains = False
            Else
                Contains = memoryrectangle.Contains(x, y)
            End If
        End If
    End Function
    Public Sub MoveRelative(ByVal dx As Integer, _
                            ByVal dy As Integer)
        Dim x As Integer
        Dim y As Integer
        x = memoryrectangle.X + dx
        y = memoryrectangle.Y + dy
        ' Clamping keeps the whole rectangle inside 0 to the clip width and 0 to the clip height.
        ' For example, X 75, Width 20, clip width 100 and dx 10 give x 85; that runs to 105, so x
        ' becomes 80.
        If clipenforce Then
            If x < 0 Then
                x = 0
            End If
            If x + memoryrectangle.Width > cliprectangle.Width Then
                x = cliprectangle.Width - memoryrectangle.Width
            End If
            If y < 0 Then
                y = 0
            End If
            If y + memoryrectangle.Height > cliprectangle.Height Then
                y = cliprectangle.Height - memoryrectangle.Height
            End If
        End If
        ' Redraws and converts back only when the position really changed; unlike a drag, a move
        ' does not raise Resize.
        If x <> memoryrectangle.X OrElse y <> memoryrectangle.Y Then
            memoryrectangle.X = x
            memoryrectangle.Y = y
            drawrectangle()
            updatesourcerectangle()
        End If
    End Sub
    Public Sub BringToFront()
        Dim index As Integer
        For index = 0 To 3
            lines(index).BringToFront()
        Next
    End Sub
    Public Sub Refresh()
        Dim index As Integer
        If visibleproperty Then
            For index = 0 To 3
                lines(index).Refresh()
            Next
        End If
    End Sub
    Public Function GetArea() As Long
        ' Multiplied as Long so that large pixel sizes cannot overflow Integer.
        Return CLng(memoryrectangle.Width) * CLng(memoryrectangle.Height)
    End Function

    'Private methods
    Private Sub setcommonproperties(ByVal line As OverLine, _
                                    ByVal index As Integer, _
                                    ByVal resizable As Boolean)
        line.Name = "line" & atscomm.Converter.ToString(index)
        ' Tag carries the edge index that mousemovehandler reads to know which side is being
        ' dragged.
        line.Tag = index
        line.Location = New Point(0, 0)
        line.Size = New Size(2, 2)
        line.BackColor = forecolorproperty
        line.Text = ""
        line.Visible = False
        ' Top and bottom edges get a vertical resize cursor and left and right edges a horizontal
        ' one; outlines that are not resizable keep the default cursor.
        If resizable Then
            Select Case index
                Case 0, 1
                    line.Cursor = Cursors.SizeNS
                Case 2, 3
                    line.Cursor = Cursors.SizeWE
            End Select
        End If
    End Sub
    Private Sub mousedownhandler(ByVal sender As Object, _
                                 ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Drags start only on enabled, resizable outlines.
        If enabledproperty = False Or isresizable = False Then
            Exit Sub
        End If
        isresizing = True
        resizex = e.X
        resizey = e.Y
    End Sub
    Private Sub mouseuphandler(ByVal sender As Object, _
                               ByVal e As System.Windows.Forms.MouseEventArgs)
        isresizing = False
    End Sub
    Private Sub mousemovehandler(ByVal sender As Object, _
                                 ByVal e As System.Windows.Forms.MouseEventArgs)
        'Handler called when mouse is moved over element
        Dim location As Point
        Dim w As Integer
        Dim h As Integer
        ' Each redraw moves the dragged line under the pointer, so e.X - resizex and e.Y - resizey
        ' are the movement since the previous event, not since the press. For example, grabbing
        ' the top line at e.Y 1 and moving 5 pixels down gives e.Y 6, a 5-pixel shift, after which
        ' the line sits under the pointer again.
        If isresizing Then
            ' The sender's Tag, set in setcommonproperties, selects which edge moves; the opposite
            ' edge stays fixed.
            Select Case CInt(CType(sender, OverLine).Tag)
                Case 0 'Top line
                    location.X = memoryrectangle.X
                    location.Y = memoryrectangle.Y + e.Y - resizey
                    If clipenforce Then
                        If location.Y < 0 Then
                            location.Y = 0
                        End If
                    End If
                    w = memoryrectangle.Width
                    ' Height is recomputed so that the bottom edge stays put. If it would drop
                    ' below MINSIZE, the top stops MINSIZE above the bottom: Y 10 and Height 20
                    ' dragged to Y 29 give height 1, so Y becomes 28 and height 2.
                    h = memoryrectangle.Height + memoryrectangle.Top - location.Y
                    If h < MINSIZE Then
                        location.Y = memoryrectangle.Y + memoryrectangle.Height - MINSIZE
                        h = MINSIZE
                    End If
                Case 1 'Bottom line
                    location.X = memoryrectangle.X
                    location.Y = memoryrectangle.Y
                    w = memoryrectangle.Width
                    h = memoryrectangle.Height + e.Y - resizey
                    If clipenforce Then
                        ' The bottom edge may not pass the clip height; the top edge case only
                        ' guards against going above 0.
                        If location.Y + h > cliprectangle.Height Then
                            h = cliprectangle.Height - location.Y
                        End If
                    End If
                    If h < MINSIZE Then
                        h = MINSIZE
                    End If
                Case 2 'Left line
                    location.X = memoryrectangle.X + e.X - resizex
                    location.Y = memoryrectangle.Y
                    If clipenforce Then
                        If location.X < 0 Then
                            location.X = 0
                        End If
                    End If
                    ' Mirrors the top edge: the right side stays fixed and the left side stops
                    ' MINSIZE short of it.
                    w = memoryrectangle.Width + memoryrectangle.X - location.X
                    h = memoryrectangle.Height
                    If w < MINSIZE Then
                        location.X = memoryrectangle.X + memoryrectangle.Width - MINSIZE
                        w = MINSIZE
                    End If
                Case 3 'Right line
                    location.X = memoryrectangle.X
                    location.Y = memoryrectangle.Y
                    w = memoryrectangle.Width + e.X - resizex
                    h = memoryrectangle.Height
                    If clipenforce Then
                        If location.X + w > cliprectangle.Width Then
                            w = cliprectangle.Width - location.X
                        End If
                    End If
                    If w < MINSIZE Then
                        w = MINSIZE
                    End If
            End Select
            ' Only a real change redraws, converts back to range units and raises Resize with this
            ' outline's Tag, so mouse moves that are fully clamped produce no event.
            If location.X <> memoryrectangle.X OrElse _
               location.Y <> memoryrectangle.Y OrElse _
               w <> memoryrectangle.Width OrElse _
               h <> memoryrectangle.Height Then
                memoryrectangle.X = location.X
                memoryrectangle.Y = location.Y
                memoryrectangle.Width = w
                memoryrectangle.Height = h
                drawrectangle()
                updatesourcerectangle()
                RaiseEvent Resize(tagproperty)
            End If
        End If
    End Sub
    Private Sub drawrectangle()
        Dim index As Integer
        ' Lines are hidden while they are moved and resized, then restored to the current Visible
        ' state.
        For index = 0 To 3
            lines(index).Visible = False
        Next
        ' Positions add the clipping rectangle's offset to the pixel rectangle. With
        ' memoryrectangle at 10,20 sized 100x50 and a clip origin of 5,5, the right line lands at
        ' Left 113 and the bottom line at Top 73.
        line0.Left = memoryrectangle.X + cliprectangle.X
        line0.Top = memoryrectangle.Y + cliprectangle.Y
        line0.Width = memoryrectangle.Width
        line1.Left = memoryrectangle.X + cliprectangle.X
        line1.Top = memoryrectangle.Y + memoryrectangle.Height - 2 + cliprectangle.Y
        line1.Width = memoryrectangle.Width
        line2.Left = memoryrectangle.X + cliprectangle.X
        line2.Top = memoryrectangle.Y + cliprectangle.Y
        line2.Height = memoryrectangle.Height
        line3.Left = memoryrectangle.X + memoryrectangle.Width - 2 + cliprectangle.X
        line3.Top = memoryrectangle.Y + cliprectangle.Y
        line3.Height = memoryrectangle.Height
        For index = 0 To 3
            lines(index).Visible = visibleproperty
        Next
        ' Refresh repaints each line immediately, so the outline follows a drag as it happens.
        If visibleproperty Then
            For index = 0 To 3
                lines(index).Refresh()
            Next
        End If
    End Sub
    Private Function rectangletransform(ByVal source As Rectangle, _
                                        ByVal targetmode As Integer, _
                                        ByVal rangex As Integer, _
                                        ByVal rangey As Integer) As Rectangle
        'Convert from screen coordinates to absolute, or viceversa, 
        'based on the clipping rectangle
        rectangletransform = Nothing
        ' Division is done in floating point, and results are rounded when stored in the Integer
        ' fields. A zero range or a zero clip size cannot be converted, so both must be nonzero
        ' before any conversion runs. Any other targetmode returns an empty rectangle.
        Select Case targetmode
            Case 0
                'From absolute to screen coordinates
                rectangletransform.X = source.X / rangex * cliprectangle.Width
                rectangletransform.Width = source.Width / rangex * cliprectangle.Width
                rectangletransform.Y = source.Y / rangey * cliprectangle.Height
                rectangletransform.Height = source.Height / rangey * cliprectangle.Height
                ' With clipenforce, a rectangle starting exactly on the right or bottom border is
                ' pulled back one pixel, and one running past the border is trimmed until Right -
                ' 1 equals the clip width or height.
                If clipenforce Then
                    'Prevent border adjustments
                    If rectangletransform.X = cliprectangle.Width Then
                        rectangletransform.X = rectangletransform.X - 1
                    End If
                    If rectangletransform.Y = cliprectangle.Height Then
                        rectangletransform.Y = rectangletransform.Y - 1
                    End If
                    If rectangletransform.Right - 1 > cliprectangle.Width Then
                        rectangletransform.Width = rectangletransform.Width - (rectangletransform.Right - 1 - cliprectangle.Width)
                    End If
                    If rectangletransform.Bottom - 1 > cliprectangle.Height Then
                        rectangletransform.Height = rectangletransform.Height - (rectangletransform.Bottom - 1 - cliprectangle.Height)
                    End If
                End If
                'Adjust for minimum size
                If rectangletransform.Width < MINSIZE Then
                    rectangletransform.Width = MINSIZE
                    If clipenforce Then
                        If rectangletransform.Right - 1 > cliprectangle.Width Then
                            rectangletransform.X = rectangletransform.X - (rectangletransform.Right - 1 - cliprectangle.Width)
                            rectangletransform.Width = rectangletransform.Width - (rectangletransform.Right - 1 - cliprectangle.Width)
                        End If
                    End If
                End If
                If rectangletransform.Height < MINSIZE Then
                    rectangletransform.Height = MINSIZE
                    If clipenforce Then
                        If rectangletransform.Bottom - 1 > cliprectangle.Height Then
                            rectangletransform.Y = rectangletransform.Y - (rectangletransform.Bottom - 1 - cliprectangle.Height)
                            rectangletransform.Height = rectangletransform.Height - (rectangletransform.Bottom - 1 - cliprectangle.Height)
                        End If
                    End If
                End If
            ' Inverse of mode 0, converting pixels back to range units. The border pull-back and
            ' trimming here always apply, measured against the range rather than the clip size,
            ' and no minimum size is enforced.
            Case 1
                'From screen coordinates to absolute
                rectangletransform.X = source.X / cliprectangle.Width * rangex
                rectangletransform.Width = source.Width / cliprectangle.Width * rangex
                rectangletransform.Y = source.Y / cliprectangle.Height * rangey
                rectangletransform.Height = source.Height / cliprectangle.Height * rangey
                'Prevent border adjustments
                If rectangletransform.X = rangex Then
                    rectangletransform.X = rectangletransform.X - 1
                End If
                If rectangletransform.Y = rangey Then
                    rectangletransform.Y = rectangletransform.Y - 1
                End If
                If rectangletransform.Right - 1 > rangex Then
                    rectangletransform.Width = rectangletransform.Width - (rectangletransform.Right - 1 - rangex)
                End If
                If rectangletransform.Bottom - 1 > rangey - 1 Then
                    rectangletransform.Height = rectangletransform.Height - (rectangletransform.Bottom - 1 - rangey)
                End If
        End Select
    End Function
    Private Sub sizechangedhandler(ByVal sender As Object, _
                                   ByVal e As EventArgs)
        'Readjust display based on control clipping rectangle
        cliprectangle = New Rectangle(0, 0, container.Width, container.Height)
        ' The clipping rectangle resets to the host's full client area, dropping any offset set
        ' through SetClippingRectangle. The pixel rectangle is then rebuilt from the range-unit
        ' one so the outline keeps its proportions; with rangetype 0 it is redrawn unchanged.
        Select Case rangetype
            Case 1
                memoryrectangle = rectangletransform( _
                                    sourcerectangle, _
                                    0, _
                                    absoluterangex, _
                                    absoluterangey)
            Case 2
                memoryrectangle = rectangletransform( _
                                    sourcerectangle, _
                                    0, _
                                    relativerange, _
                                    relativerange)
        End Select
        drawrectangle()
    End Sub
End Class
