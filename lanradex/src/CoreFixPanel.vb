' Panel that paints its own background, either as a plain fill of BackColor or as a rounded shape,
' and then raises CustomPaint so handlers can draw on top. Size-change handling waits for the
' window handle and is replayed once the handle is created.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Drawing.Design
Public Class CoreFixPanel
    Inherits atsskin.SkinPanel
    ''' <summary>
    ''' Raised at the end of OnPaint with the same PaintEventArgs, after the background is drawn.
    ''' Shadows hides any base member with this name.
    ''' </summary>
    Public Shadows Event CustomPaint(ByVal sender As Object, ByVal e As PaintEventArgs)
    Private _DesignIndex As Integer
    Private _DesignCollapsed As Boolean
    Property DesignIndex() As Integer
        Get
            Return _DesignIndex
        End Get
        Set(ByVal value As Integer)
            _DesignIndex = value
        End Set
    End Property

    Property DesignCollapsed() As Boolean
        Get
            Return _DesignCollapsed
        End Get
        Set(ByVal value As Boolean)
            _DesignCollapsed = value
        End Set
    End Property

    Sub New()
        SetStyle(ControlStyles.UserPaint, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        SetStyle(ControlStyles.ResizeRedraw, True)
    End Sub

    Private roundedcornersproperty As Integer
    Property RoundedCorners() As Integer
        'value 0 = normal
        'value 1 = round off top corners
        'value 2 = round off bottom corners
        Get
            Return roundedcornersproperty
        End Get
        Set(value As Integer)
            roundedcornersproperty = value
            ' Refresh repaints at once, so a new corner mode shows right away.
            Refresh()
        End Set
    End Property



    Protected Overrides Sub OnSizeChanged(e As EventArgs)
        ' Before the handle exists, the base handler is skipped. OnHandleCreated calls this again
        ' afterwards.
        If IsHandleCreated Then
            MyBase.OnSizeChanged(e)
        End If
    End Sub

    Protected Overrides Sub OnHandleCreated(e As EventArgs)
        MyBase.OnHandleCreated(e)
        OnSizeChanged(e)
    End Sub
    Protected Overrides Sub OnPaint(e As PaintEventArgs)

        Dim c As Rectangle = Me.ClientRectangle
        Dim solid As New SolidBrush(BackColor)

        e.Graphics.SmoothingMode = SmoothingMode.HighSpeed

        If roundedcornersproperty = 0 Then
            e.Graphics.FillRectangle(solid, c)
            solid.Dispose()
            RaiseEvent CustomPaint(Me, e)
        Else

            ' Any nonzero mode first fills with the parent's colour, so the cut-off corners blend
            ' with what lies behind. Parent must be set here.
            Dim semisolid As New SolidBrush(Me.Parent.BackColor)
            e.Graphics.FillRectangle(semisolid, c)
            Dim path As GraphicsPath = atsskin.Skin.CreateRoundedRectangle(c, 20)
            e.Graphics.SmoothingMode = SmoothingMode.HighQuality
            e.Graphics.FillPath(solid, path)
            path.Dispose()
            e.Graphics.SmoothingMode = SmoothingMode.HighSpeed
            ' The path rounds all four corners, and a plain rectangle over the bottom half squares
            ' them again. For example, at height 101 the offset is 50, so the fill starts at y 50
            ' with height 51.
            If roundedcornersproperty = 1 Then
                Dim offset As Integer = c.Height \ 2
                c.Y += offset
                c.Height -= offset
                e.Graphics.FillRectangle(solid, c)
            ElseIf roundedcornersproperty = 2 Then
                ' Mode 2 squares the top half instead. Any other nonzero value leaves all four
                ' corners rounded.
                c.Height = c.Height \ 2
                e.Graphics.FillRectangle(solid, c)
            End If
            semisolid.Dispose()
            solid.Dispose()
            RaiseEvent CustomPaint(Me, e)

        End If

    End Sub

End Class
