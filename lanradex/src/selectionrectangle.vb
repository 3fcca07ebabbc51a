''' <summary>
''' Draws a solid frame of a chosen color around a child control by painting onto the container,
''' rather than being a control itself. AddToContainer must run before any select or deselect call,
''' since those invalidate the container. It hooks the container's paint event (CustomPaint for
''' lanradex.CoreFixPanel, Paint otherwise) and its size changes. SelectControl stores the target
''' and spacing, marks the frame visible, invalidates the container and scrolls the target into
''' view; containerpaint then draws the frame on the next paint.
''' </summary>
Public Class SelectionRectangle

    Private visibleproperty As Boolean
    Private container As Control
    Private selectionw As Integer
    Private selectionh As Integer
    Private selectioncolor As Color
    Private selectedcontrol As Control
    Private selectionspacing As Integer

    Public Sub New(ByVal width As Integer, _
                   ByVal color As Color)
        ' Frame thickness in pixels is the given width scaled by each DPI factor and rounded down,
        ' so horizontal and vertical sides may differ.
        selectionw = CInt(Math.Floor(width * atsskin.Skin.monitordpixfactor))
        selectionh = CInt(Math.Floor(width * atsskin.Skin.monitordpiyfactor))
        selectioncolor = color
    End Sub
    Public Property Visible() As Boolean
        Get
            Return visibleproperty
        End Get
        Set(ByVal Value As Boolean)
            ' Refresh repaints the container at once, showing or hiding the frame.
            visibleproperty = Value
            If Not container Is Nothing Then
                container.Refresh()
            End If
        End Set
    End Property
    Public Sub AddToContainer(ByVal container As Control)
        Me.container = container
        If TypeOf container Is lanradex.CoreFixPanel Then
            AddHandler CType(container, lanradex.CoreFixPanel).CustomPaint, AddressOf containerpaint
        Else
            AddHandler container.Paint, AddressOf containerpaint
        End If
        AddHandler container.SizeChanged, AddressOf sizechangedhandler
    End Sub
    Public Sub RemoveFromContainer()
        If Not container Is Nothing Then
            If TypeOf container Is lanradex.CoreFixPanel Then
                RemoveHandler CType(container, lanradex.CoreFixPanel).CustomPaint, AddressOf containerpaint
            Else
                RemoveHandler container.Paint, AddressOf containerpaint
            End If
            RemoveHandler container.SizeChanged, AddressOf sizechangedhandler
        End If
    End Sub
    Public Sub SelectControl(ByVal control As Control)
        selectedcontrol = control
        selectionspacing = 0
        visibleproperty = True
        ' Invalidate(False) leaves child controls alone, because the frame is drawn on the
        ' container's own surface around the child.
        container.Invalidate(False)
        ' Scrolling applies only to Panel and DevExpress XtraScrollableControl containers; other
        ' containers are not scrolled.
        If TypeOf container Is Panel Then
            Dim cp As Panel = CType(container, Panel)
            cp.ScrollControlIntoView(control)
        ElseIf TypeOf container Is DevExpress.XtraEditors.XtraScrollableControl Then
            Dim cp As DevExpress.XtraEditors.XtraScrollableControl = CType(container, DevExpress.XtraEditors.XtraScrollableControl)
            cp.ScrollControlIntoView(control)
        End If
    End Sub
    ''' <summary>
    ''' Overload that adds a gap between the control and the frame, with options to skip the repaint
    ''' or the scroll.
    ''' </summary>
    Public Sub SelectControl(ByVal control As Control, _
                             ByVal spacing As Integer, _
                             Optional ByVal refresh As Boolean = True, _
                             Optional ByVal scroll As Boolean = True)
        selectedcontrol = control
        selectionspacing = spacing
        visibleproperty = True
        If refresh Then
            container.Invalidate(False)
        End If
        If scroll Then
            If TypeOf container Is Panel Then
                Dim cp As Panel = CType(container, Panel)
                cp.ScrollControlIntoView(control)
            ElseIf TypeOf container Is DevExpress.XtraEditors.XtraScrollableControl Then
                Dim cp As DevExpress.XtraEditors.XtraScrollableControl = CType(container, DevExpress.XtraEditors.XtraScrollableControl)
                cp.ScrollControlIntoView(control)
            End If
        End If
    End Sub
    Public Sub DeselectControl(Optional ByVal refresh As Boolean = True)
        ' Clears only the target; Visible keeps its value, and painting needs both a target and
        ' Visible.
        selectedcontrol = Nothing
        If refresh Then
            container.Invalidate(False)
        End If
    End Sub
    Public Sub Refresh()
        ' Re-runs the Visible setter only while the frame is visible, which repaints the
        ' container; a hidden frame triggers nothing.
        If visibleproperty Then
            Visible = True
        End If
    End Sub

    Private Sub containerpaint(ByVal sender As Object, _
                               ByVal e As PaintEventArgs)
        Dim borderx As Integer
        Dim bordery As Integer
        Dim borderw As Integer
        Dim borderh As Integer
        Dim brush As SolidBrush
        Dim region As Region
        Dim outerrect As Rectangle
        If visibleproperty AndAlso Not selectedcontrol Is Nothing Then
            ' Outer bounds grow the control's bounds by thickness plus spacing on every side, and
            ' the hole shrinks them back by the thickness, leaving a ring with a gap of spacing
            ' pixels. A control at 50,40 sized 100x30, with thickness 3 and spacing 2, gives outer
            ' 45,35,110,40 and hole 48,38,104,34. Left and Top are used as they are, so the
            ' control must share the container's coordinates, as a direct child does.
            borderx = selectedcontrol.Left - selectionw - selectionspacing
            bordery = selectedcontrol.Top - selectionh - selectionspacing
            borderw = selectedcontrol.Width + (selectionw * 2) + (selectionspacing * 2)
            borderh = selectedcontrol.Height + (selectionh * 2) + (selectionspacing * 2)
            outerrect = New Rectangle(borderx, bordery, borderw, borderh)
            brush = New SolidBrush(selectioncolor)
            region = New Region(outerrect)
            region.Exclude(Rectangle.Inflate(outerrect, -selectionw, -selectionh))
            e.Graphics.FillRegion(brush, region)
            region.Dispose()
            brush.Dispose()
        End If
    End Sub
    Private Sub sizechangedhandler(ByVal sender As Object, _
                                   ByVal e As EventArgs)
        ' On resize the whole container is repainted, excluding children, so the frame is redrawn
        ' around the selected control's current position.
        CType(sender, Control).Invalidate(False)
    End Sub

End Class
