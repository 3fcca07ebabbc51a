Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes

Public Class PartsTests
    ''' <summary>
    ''' Renders the whole control into a bitmap so its pixels can be checked.
    ''' </summary>
    Private Shared Function paint(ByVal box As SkinImageBox) As Bitmap
        Dim shot As New Bitmap(box.Width, box.Height)
        box.DrawToBitmap(shot, New Rectangle(Point.Empty, box.Size))
        Return shot
    End Function

    ''' <summary>
    ''' Checks the bounds of the red pixels of a painted image box, give or take the pixel that
    ''' smoothing blends at each edge.
    ''' </summary>
    Private Shared Sub drawnat(ByVal expected As Rectangle, ByVal box As SkinImageBox)
        Dim found As Rectangle = red(paint(box))
        ' The red area must fit inside the expected rectangle grown by one pixel and must cover it
        ' shrunk by one pixel.
        Assert.True(Rectangle.Inflate(expected, 1, 1).Contains(found) AndAlso found.Contains(Rectangle.Inflate(expected, -1, -1)), found.ToString)
    End Sub

    Private Shared Function red(ByVal shot As Bitmap) As Rectangle
        Dim found As Rectangle = Rectangle.Empty
        For y As Integer = 0 To shot.Height - 1
            For x As Integer = 0 To shot.Width - 1
                Dim pixel As Color = shot.GetPixel(x, y)
                ' Only strong red counts, so edge pixels blended with the black background are
                ' left out. The result is the union of all matching pixels.
                If pixel.R > 200 AndAlso pixel.G < 60 AndAlso pixel.B < 60 Then found = If(found.IsEmpty, New Rectangle(x, y, 1, 1), Rectangle.Union(found, New Rectangle(x, y, 1, 1)))
            Next
        Next
        Return found
    End Function

    ''' <summary>
    ''' A solid red image, so the red bounds show exactly where the image was drawn.
    ''' </summary>
    Private Shared Function image(ByVal width As Integer, ByVal height As Integer) As Bitmap
        Dim result As New Bitmap(width, height)
        Using g As Graphics = Graphics.FromImage(result)
            g.Clear(Color.Red)
        End Using
        Return result
    End Function

    <Fact>
    Public Sub TheImageBoxScalesItsImageByModeAndRatioAndDrawsTheStatusDot()
        Using box As New SkinImageBox With {.Size = New Size(200, 100), .BackColor = Color.Black, .ImageRatio = 2}
            box.SkinImage = image(400, 100)
            ' The expected 100 by 25 keeps the image's 4:1 shape and is centred: (200 - 100) / 2 =
            ' 50, and (100 - 25) / 2 = 37.5, which is within tolerance of 38.
            drawnat(New Rectangle(50, 38, 100, 25), box)
            box.ImageMode = SkinImageBox.SkinImageMode.TOP
            ' TOP keeps the same size but puts the image against the top edge.
            drawnat(New Rectangle(50, 0, 100, 25), box)
            box.ImageRatio = 1
            box.SkinImage = image(40, 10)
            box.ImageMode = SkinImageBox.SkinImageMode.DEFAULT
            ' With ratio 1, the 40 by 10 image is drawn at its own size and centred: (200 - 40) /
            ' 2 = 80, and (100 - 10) / 2 = 45.
            drawnat(New Rectangle(80, 45, 40, 10), box)
            box.SkinImage = image(160, 40)
            box.ImageMode = SkinImageBox.SkinImageMode.GROW
            ' GROW enlarges 160 by 40 to the box width while keeping 4:1, which gives 200 by 50
            ' centred at y 25.
            drawnat(New Rectangle(0, 25, 200, 50), box)
            box.SkinImage = image(160, 80)
            box.ImageMode = SkinImageBox.SkinImageMode.FILL
            ' FILL covers the whole 200 by 100 box.
            drawnat(New Rectangle(0, 0, 200, 100), box)
            box.ImageMode = SkinImageBox.SkinImageMode.FILL Or SkinImageBox.SkinImageMode.GROW
            ' Combining FILL with GROW draws 160 by 80 at its own size from the top-left corner,
            ' unlike either flag alone.
            drawnat(New Rectangle(0, 0, 160, 80), box)
            box.SkinImage = Nothing
            ' With no image, status 2 paints the centre with the skin colour, and status 0 leaves
            ' the black background.
            box.SetStatus(2)
            Assert.Equal(atsskin.Skin.KNOWNCOLORS.SKINSELECTCOLORMODERNHIGH.ToArgb, paint(box).GetPixel(100, 50).ToArgb)
            box.SetStatus(0)
            Assert.Equal(Color.Black.ToArgb, paint(box).GetPixel(100, 50).ToArgb)
        End Using
    End Sub

    <Fact>
    Public Sub AnIdleMouseIsReportedOnceAndPressesEndItButReleasesDoNot()
        Dim dog As New FilterMouseDog
        Dim reports As New List(Of Boolean)
        AddHandler dog.MouseIdle, Sub(idle) reports.Add(idle)
        ' Wraps a bare message with zero handle and parameters. The result is what
        ' PreFilterMessage returns, and False means the message is not swallowed.
        Dim send = Function(msg As Integer) dog.PreFilterMessage(Message.Create(IntPtr.Zero, msg, IntPtr.Zero, IntPtr.Zero))
        Assert.False(send(&H200))
        Dim started As Date = Now
        ' Idle is expected after five to ten seconds, so two Pump waits are chained.
        Assert.True(Pump(Function() dog.Idle) OrElse Pump(Function() dog.Idle))
        Assert.InRange(Now.Subtract(started).TotalSeconds, 5, 10)
        ' Messages &H200, &H202 and &H203 leave the dog idle; only &H20A ends it.
        send(&H200)
        send(&H202)
        send(&H203)
        Assert.True(dog.Idle)
        send(&H20A)
        ' Reports come only on a change. &H201 arrives while the dog is already active and adds
        ' nothing, which leaves True then False.
        Assert.False(dog.Idle)
        send(&H201)
        Assert.Equal({True, False}, reports)
        dog.Dispose()
    End Sub

    <Fact>
    Public Sub ANodeIsVisibleWhenEveryAncestorIsExpandedAndFocusFollowsTheSelection()
        Using tree As New TreeList
            Dim root As TreeListNode = tree.AppendNode("root", Nothing, CheckState.Unchecked, Nothing)
            Dim child As TreeListNode = tree.AppendNode("child", root, CheckState.Unchecked, Nothing)
            Dim leaf As TreeListNode = tree.AppendNode("leaf", child, CheckState.Unchecked, Nothing)
            ' A node is visible only when every ancestor is expanded; the root has none. The leaf
            ' hides again when the root collapses, even though child stays expanded.
            root.Expanded = True
            Assert.True(VisibleInTree(root))
            Assert.True(VisibleInTree(child))
            Assert.False(VisibleInTree(leaf))
            child.Expanded = True
            Assert.True(VisibleInTree(leaf))
            root.Expanded = False
            Assert.False(VisibleInTree(leaf))

            ' Without MultiSelect, focus stays on root even though child is selected.
            tree.FocusedNode = root
            child.Selected = True
            cTreeHelper.UpdateMultipleSelection(tree)
            Assert.Same(root, tree.FocusedNode)
            ' With MultiSelect, and the focused root deselected, focus moves to the selected child
            ' rather than the leaf. A second call leaves it there.
            tree.OptionsSelection.MultiSelect = True
            leaf.Selected = True
            tree.FocusedNode = root
            root.Selected = False
            cTreeHelper.UpdateMultipleSelection(tree)
            Assert.Same(child, tree.FocusedNode)
            cTreeHelper.UpdateMultipleSelection(tree)
            Assert.Same(child, tree.FocusedNode)
        End Using
    End Sub
End Class
