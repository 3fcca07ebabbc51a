Imports DevExpress.XtraEditors


Public Class CoreScrollPanel
    Inherits XtraScrollableControl
    Sub New()

        SetStyle(ControlStyles.UserPaint, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.OptimizedDoubleBuffer, True)

    End Sub

    Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
        If Me.IsHandleCreated Then
            MyBase.OnSizeChanged(e)
        End If
    End Sub

    'These override ensure that the OnSizeChanged function runs once the 
    'Handle is created.  This fixes a problem when opening the form at 
    'maximized state.
    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        MyBase.OnHandleCreated(e)
        OnSizeChanged(e)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' With UserPaint and AllPaintingInWmPaint set, the background is not erased separately, so
        ' it is filled here before base painting.
        Dim b As New SolidBrush(BackColor)
        e.Graphics.FillRectangle(b, ClientRectangle)
        b.Dispose()
        MyBase.OnPaint(e)
    End Sub

    ''' <summary>
    ''' Returning the current position stops the panel from scrolling to a child control when that
    ''' control gains focus.
    ''' </summary>
    Protected Overrides Function ScrollToControl(activecontrol As Control) As Point
        'return current scroll position
        Return AutoScrollPosition
    End Function


End Class
