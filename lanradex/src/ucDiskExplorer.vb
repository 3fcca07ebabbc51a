' Shows each disk drive as a half-pie chart, one per drive, in a row inside a scrolling panel. The
' Load handler fills the fixed array of 24 chart controls, so ShowDisks and OnSizeChanged do
' nothing to the charts until it has run. OnSizeChanged gives each chart the control's height and
' a DPI-scaled width of 200 and places them side by side. ShowDisks hides every chart, then shows
' and fills the slot of each drive that has a positive total, with used and free slices and a
' "free [ total ]" footer.
Imports atscommon
Imports ixleza
Public Class ucDiskExplorer
    Inherits atsskin.SkinUserControl
    Const MAXDRIVES As Integer = 24
    Const DRAWANGLE As Integer = 180
    Dim drivetext As String
    Dim chartcolors() As Color = {atsskin.Skin.KNOWNCOLORS.SKINSELECTCOLORMODERNHIGH, atsskin.Skin.KNOWNCOLORS.SKINTEXTBACKCOLOR}
    Dim piecharts(MAXDRIVES - 1) As ucPieChart
    Public Sub LoadTexts()
        drivetext = galvefen.GetText("ucDiskExplorer", 1)
    End Sub
    Public Sub ShowDisks(drives As List(Of cDrive))
        Panel1.AutoScrollPosition = Point.Empty
        ' Charts are only put into the array in Load, so before that there is nothing to hide or
        ' fill.
        If piecharts(0) Is Nothing Then Exit Sub
        For i = 0 To MAXDRIVES - 1
            piecharts(i).Visible = False
        Next
        Dim values() As Long
        Dim txtheader, txtfooter As String
        If drives Is Nothing Then Exit Sub
        For i = 0 To drives.Count - 1
            ' Chart i stays tied to drive index i, so a skipped drive leaves its slot hidden and a
            ' gap in the row.
            If drives(i).total <= 0 Then Continue For
            ReDim values(1)
            ' The first slice is used space and the second is free space.
            values(0) = drives(i).total - drives(i).free
            values(1) = drives(i).free
            txtheader = drivetext & " " & drives(i).letter
            txtfooter = getfootertext(drives(i).total, drives(i).free)
            piecharts(i).ShowChart(txtheader, txtfooter, values, chartcolors, DRAWANGLE)
            piecharts(i).Visible = True
        Next
    End Sub

    Protected Overrides Sub OnSizeChanged(e As System.EventArgs)
        ' Size changes that arrive before the handle exists are ignored; OnHandleCreated runs this
        ' again once the handle is ready.
        If Not IsHandleCreated Then Return
        MyBase.OnSizeChanged(e)
        Panel1.Size = Me.Size
        If piecharts(0) Is Nothing Then Exit Sub
        ' The chart height leaves room for the panel's horizontal scrollbar plus a DPI-scaled
        ' margin of 8.
        Dim maxheight As Integer = Me.Height - SystemInformation.HorizontalScrollBarHeight - CInt(8 * atsskin.Skin.monitordpiyfactor)
        Dim maxwidth As Integer = atsskin.Skin.monitordpixfactor * 200
        For i = 0 To MAXDRIVES - 1
            piecharts(i).Height = maxheight
            piecharts(i).Width = maxwidth
            ' Charts sit edge to edge at multiples of the width, so a row wider than the control
            ' scrolls sideways.
            piecharts(i).Left = maxwidth * i
        Next
    End Sub
    Protected Overrides Sub OnHandleCreated(e As System.EventArgs)
        MyBase.OnHandleCreated(e)
        OnSizeChanged(e)
    End Sub
    Private Sub ucDiskExplorer_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        piecharts = {chart0, chart1, chart2, chart3, chart4, chart5, chart6, chart7, chart8, chart9, chart10, chart11, chart12, chart13, chart14, chart15, chart16, chart17, chart18, chart19, chart20, chart21, chart22, chart23}
        OnSizeChanged(e)
    End Sub
    Private Function getfootertext(total As Long, free As Long) As String
        Return getsizestring(free) & " [ " & getsizestring(total) & " ]"
    End Function
    Private Function getsizestring(size As Long) As String
        ' A negative size gives an empty string, so the footer keeps only its brackets.
        If size < 0 Then
            Return ""
        End If
        Dim unit As String = "GB"
        ' Example: 2,000,000,000,000 bytes / 1,073,741,824 = 1862.65 GB, which is at least 1000,
        ' so it becomes 1862.65 / 1024 = 1.82 TB.
        Dim usesize As Double = size / (1024 * 1024 * 1024)
        If usesize >= 1000 Then
            usesize = usesize / 1024
            unit = "TB"
        End If
        Return Format(usesize, "0.00") & " " & unit
    End Function
End Class
