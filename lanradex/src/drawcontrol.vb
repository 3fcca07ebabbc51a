''' <summary>
''' A control that paints its own background on a double-buffered surface. OnPaint fills the client
''' area with BackColor, then lets base handling raise Paint so subscribers draw over it.
''' </summary>
Public Class DrawControl

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetStyle(ControlStyles.UserPaint, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.OptimizedDoubleBuffer, True)

    End Sub

    ''' <summary>
    ''' Makes the inherited, protected ResizeRedraw setting reachable from outside the class.
    ''' </summary>
    Public Overloads Property ResizeRedraw() As Boolean
        Get
            Return MyBase.ResizeRedraw
        End Get
        Set(ByVal Value As Boolean)
            MyBase.ResizeRedraw = Value
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim brush As SolidBrush
        brush = New SolidBrush(BackColor)
        e.Graphics.FillRectangle(brush, ClientRectangle)
        brush.Dispose()
        MyBase.OnPaint(e)
    End Sub

End Class
