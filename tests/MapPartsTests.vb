Imports System.Globalization
Imports System.Threading

Public Class MapPartsTests
    <Fact>
    Public Sub IDStringSplitsAtFirstDelimiter()
        ' The text is split at the first " - " only, so "5 - A - B" gives ID 5 and the name "A -
        ' B", and ToString joins them back into the same text.
        Dim item As New IDString("5 - A - B")
        Assert.Equal(5S, item.ID)
        Assert.Equal("A - B", item.Name)
        Assert.Equal("5 - A - B", item.ToString)
        Assert.Equal(12S, IDString.ParseID("12 - x"))
        Assert.Throws(Of ArgumentException)(Function() New IDString("no delimiter"))
        Assert.Throws(Of ArgumentException)(Function() New IDString("x - not a number"))
        ' By name, "z" would sort after "a", so a negative result shows that the numeric IDs
        ' decide: 2 comes before 10.
        Assert.True(New IDString(2, "z").CompareTo(New IDString(10, "a")) < 0)
    End Sub

    <Fact>
    Public Sub PointsAndRectanglesUseInvariantText()
        Dim saved As CultureInfo = Thread.CurrentThread.CurrentCulture
        ' German culture writes decimals with a comma, so the expected "1.5" and 4.25 show that
        ' parsing and formatting ignore the thread culture. The lone trailing 9 has no partner and
        ' is dropped, which leaves two points.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Try
            Dim list As DoublePointList = DoublePointList.FromString("1.5 2 -3 4.25 9")
            Assert.Equal(2, list.Count)
            Assert.Equal(4.25, list(1).Y)
            Assert.Equal("1.5 2 -3 4.25", list.ToString)
            Assert.Equal("", DoublePointList.FromString("").ToString)
        Finally
            Thread.CurrentThread.CurrentCulture = saved
        End Try
        Dim rect As New DoubleRectangle(1, 1, 2, 3)
        ' Both far edges count as inside: X 1 plus width 2 gives 3, and Y 1 plus height 3 gives 4.
        ' So (3, 4) is contained, while 3.01 lies past the right edge.
        Assert.True(rect.Contains(3, 4) AndAlso rect.Contains(1, 1))
        Assert.False(rect.Contains(3.01, 2))
        ' Setting Location moves the rectangle and keeps its width and height.
        rect.Location = New DoublePoint(-1, 0)
        Assert.Equal({-1.0, 0, 2, 3}, {rect.X, rect.Y, rect.Width, rect.Height})
    End Sub

    <Fact>
    Public Sub MapSourceContextBuildsZoneDomId()
        Dim context As New MapSourceContext(2, 3, 1, "Gate")
        ' The expected id takes the first two arguments as they are and adds 200 to the third, so
        ' 1 gives 201 and 5 gives 205. The name has no effect.
        Assert.Equal("auto-zone-2-3-201", context.contextdomid)
        Assert.Equal("auto-zone-12-7-205", New MapSourceContext(12, 7, 5, "").contextdomid)
    End Sub
End Class
