''' <summary>
''' Draws a two-slice pie chart between a header and a footer label. ShowChart stores the values,
''' colors and start angle and repaints at once; OnPaint fits a centered square below the header and
''' fills both slices. OnHandleCreated reruns OnSizeChanged, which skips layout until the handle
''' exists, so the labels still get sized.
''' </summary>
Public Class ucPieChart
    Inherits atsskin.SkinUserControl

    Dim chartvalues As Long()
    Dim chartcolors As Color()
    Dim chartangle As Integer

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        SetStyle(ControlStyles.ResizeRedraw, True)

    End Sub

    Public Sub ShowChart(ByVal header As String, ByVal footer As String, ByVal values As Long(), ByVal colors As Color(), ByVal angle As Integer)

        headerlabel.Text = header
        footerlabel.Text = footer
        chartvalues = values
        chartcolors = colors
        chartangle = angle
        Me.Refresh()

    End Sub
    Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
        If Not IsHandleCreated Then Exit Sub
        MyBase.OnSizeChanged(e)
        headerlabel.Width = Me.Width
        footerlabel.Width = Me.Width
        footerlabel.Top = Me.Height - footerlabel.Height
    End Sub

    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        MyBase.OnHandleCreated(e)
        OnSizeChanged(e)
    End Sub
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        If Not chartvalues Is Nothing Then
            Dim margin As New Point(CInt(16.0! * atsskin.Skin.monitordpixfactor), CInt(16.0! * atsskin.Skin.monitordpiyfactor))
            Dim r As Rectangle = New Rectangle(margin.X, headerlabel.Height + margin.Y, Me.Width - 2 * margin.X, Me.Height - 2 * headerlabel.Height - 2 * margin.Y)
            ' Trims the longer side to make a centered square, e.g. 200 by 120 gives extra 80, so
            ' X moves 40 and the width becomes 120.
            If r.Width > r.Height Then
                Dim extra As Integer = r.Width - r.Height
                r.X += extra \ 2
                r.Width -= extra
            Else
                Dim extra As Integer = r.Height - r.Width
                r.Y += extra \ 2
                r.Height -= extra
            End If
            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            ' Only the first two values count; 3 and 1 give 270 degrees here and 90 for the second
            ' slice.
            Dim angle0 As Integer = CInt(chartvalues(0) / (chartvalues(0) + chartvalues(1)) * 360)
            Dim angle1 As Integer = 360 - angle0
            Dim drawbrush = New SolidBrush(chartcolors(0))

            e.Graphics.FillPie(drawbrush, r, chartangle, angle0)
            drawbrush.Color = chartcolors(1)
            ' A negative sweep draws the second slice the other way from the same start, so both
            ' slices together close the circle.
            e.Graphics.FillPie(drawbrush, r, chartangle, -angle1)
            drawbrush.Dispose()

        End If
    End Sub
End Class
