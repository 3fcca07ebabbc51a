' Draws a scrolling line chart of an integer value that is sampled at a fixed interval. Callers
' set MinValue and MaxValue, call Run, and then feed readings through ChangeValue. Each timer tick
' copies the latest accepted reading into a ring buffer and repaints. Paint walks the buffer from
' the oldest slot to the newest, so fresh samples enter at the right edge and move left. Close
' stops the timer and clears the buffer.
Imports atsskin

Public Class ucDynamicLineChart

    Public Property MaxValue As Integer
    Public Property MinValue As Integer
    Public Property TresholdValue As Integer


    Private Const BORDERSPACER As Integer = 4
    Private drawpointspacer As Integer = 2
    Private drawlinedifference As Integer = 10
    Private maximalheight As Integer

    Private values() As Integer
    Private valuedifference As Integer
    Private valuecount As Integer
    Private valueindex As Integer
    ''' <summary>
    ''' Integer.MinValue marks an empty slot, and paint skips any segment that touches one.
    ''' </summary>
    Private valueactual As Integer = Integer.MinValue    ' last value will repeated as long as not changed

    Private running As Boolean
    Private normalpen As Pen = New Pen(Skin.KNOWNCOLORS.SKINTEXTCOLOR)
    Private linespen As Pen = New Pen(Skin.KNOWNCOLORS.SKINFACEPRESSCOLOR)
    Private thresholdpen As Pen = New Pen(Skin.KNOWNCOLORS.SKINSELECTCOLORMODERN)

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        SetStyle(ControlStyles.UserPaint, True)          ' control paints itself, (not the O/S) 
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)       '  no erase background just in case
        SetStyle(ControlStyles.OptimizedDoubleBuffer, True)      ' use double buffer
        SetStyle(ControlStyles.ResizeRedraw, True)        ' redraw on resize

    End Sub

    Public Sub Run(refreshinterval As Integer)

        ' This range is the divisor that maps values to pixel heights in paint.
        valuedifference = _MaxValue - _MinValue
        ' There is one slot per point, plus one. For example, a width of 200 with a spacer of 2
        ' gives 101 slots and 100 segments across the control.
        valuecount = CInt(Me.Width / drawpointspacer) + 1
        maximalheight = Me.Height - (BORDERSPACER * 2)
        ' Run clears the threshold, so TresholdValue must be set after Run for its line to be
        ' drawn.
        _TresholdValue = Integer.MinValue

        resetvalues()

        runtimer.Interval = refreshinterval
        runtimer.Enabled = True
        running = True

        Me.ChangeValue(0)
    End Sub
    Public Sub Close()
        running = False
        runtimer.Enabled = False
        _TresholdValue = Integer.MinValue
        resetvalues()
        Me.Refresh()
    End Sub

    Public Sub ChangeValue(newvalue As Integer)
        ' Out-of-range readings are ignored, and the previous value keeps being recorded on each
        ' tick.
        If newvalue >= _MinValue AndAlso newvalue <= _MaxValue Then
            valueactual = newvalue
        End If
    End Sub

    Protected Overrides Sub OnSizeChanged(e As EventArgs)
        ' Before the handle exists, sizing is deferred, because OnHandleCreated calls this method
        ' once the handle is created.
        If Me.IsHandleCreated Then
            MyBase.OnSizeChanged(e)

            valuecount = CInt(Me.Width / drawpointspacer) + 1
            maximalheight = Me.Height - (BORDERSPACER * 2)
            ' A resize rebuilds the buffer to match the new width, so all recorded history is
            ' discarded.
            resetvalues()
        End If
    End Sub
    Protected Overrides Sub OnHandleCreated(e As EventArgs)
        MyBase.OnHandleCreated(e)
        OnSizeChanged(e)

        ' (implicit if handle created) assume that we are on the correct monitor now, scale as necessary
        If Skin.monitordpixfactor > 0.0F Then
            drawpointspacer = CInt(2 * Skin.monitordpixfactor)
            drawlinedifference = CInt(10 * Skin.monitordpiyfactor)
        End If

    End Sub

    Private Sub resetvalues()

        ReDim values(0 To valuecount - 1)
        For v As Integer = 0 To valuecount - 1
            values(v) = Integer.MinValue
        Next
        valueindex = 0

    End Sub
    Private Sub runtimer_Tick(sender As Object, e As EventArgs) Handles runtimer.Tick

        ' A sample is stored on every tick even if the value has not changed, so the chart scrolls
        ' at a steady rate.
        values(valueindex) = valueactual

        valueindex += 1
        If valueindex = valuecount Then
            valueindex = 0
        End If

        Me.Refresh()
    End Sub

    Private Sub ucDynamicLineChart_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint

        e.Graphics.FillRectangle(Skin.skinfacedarkerbrush, e.ClipRectangle)

        If running Then

            Dim x1, x2, y1, y2 As Integer
            x2 = Me.Width

            If _TresholdValue > Integer.MinValue Then
                ' Values map linearly so that MaxValue sits at the top border. For example, with
                ' min 0, max 100, a height of 108 (giving maximalheight 100) and a value of 25, y
                ' is (1-0.25)*100+4, which is 79.
                y1 = CInt((1.0# - ((_TresholdValue - _MinValue) / valuedifference)) * maximalheight) + BORDERSPACER
                y2 = y1
                e.Graphics.DrawLine(thresholdpen, x1, y1, x2, y2)
            End If


            ' The valueindex slot is the next one to be overwritten, which makes it the oldest
            ' sample, so drawing starts there.
            Dim ind1 As Integer = valueindex
            Dim ind2 As Integer = valueindex + 1
            If ind2 = valuecount Then
                ind2 = 0
            End If

            For v As Integer = 0 To valuecount - 1
                ' Before the buffer fills, the slots from valueindex onward are empty, so only the
                ' newest samples at the right edge are drawn.
                If values(ind1) > Integer.MinValue AndAlso values(ind2) > Integer.MinValue Then
                    x1 = v * drawpointspacer
                    x2 = (v * drawpointspacer) + drawpointspacer
                    y1 = CInt((1.0# - ((values(ind1) - _MinValue) / valuedifference)) * maximalheight) + BORDERSPACER
                    y2 = CInt((1.0# - ((values(ind2) - _MinValue) / valuedifference)) * maximalheight) + BORDERSPACER
                    e.Graphics.DrawLine(normalpen, x1, y1, x2, y2)
                End If
                ind1 += 1
                If ind1 = valuecount Then ind1 = 0
                ind2 += 1
                If ind2 = valuecount Then ind2 = 0
            Next
        End If

    End Sub

End Class
