''' <summary>
''' Exercises CustomViewMatrix on "3|2|", read as 3 columns by 2 rows, with each cell a two-digit
''' element number, row by row. Merging the top-left 2 by 2 block gives those cells element 0, and
''' Union widens the selection to whole elements. Normalize renumbers 0, 2, 5 to 0, 1, 2 and keeps
''' only the physics of the former 5, and the serialized texts parse back to the same elements.
''' </summary>
Public Class CustomViewMatrixTests
    <Fact>
    Public Sub MergeUnionNormalizeAndSerialize()
        Dim matrix As New CustomViewMatrix("3|2|", "")
        Assert.Equal("3|2|000102030405", matrix.SerializeView)
        matrix.Merge(1, 1, 0, 0)
        Assert.Equal("3|2|000002000005", matrix.SerializeView)

        ' Touching the merged cell widens the rectangle to it, and then to cell 2 above.
        Dim left, top, right, bottom As Integer
        left = 2 : top = 1 : right = 1 : bottom = 1
        Dim selection = matrix.Union(left, top, right, bottom)
        Assert.Equal({0, 0, 2, 1}, {left, top, right, bottom})
        Assert.Equal({0S, 2S, 5S}, selection.Keys.OrderBy(Function(k) k))

        matrix.UpdatePhysics(matrix.GetElementMatrix()(5), 3, True, False, False)
        matrix.UpdatePhysics(matrix.GetElementMatrix()(2), 5, False, False, False)
        Assert.Equal("5:19|2:5", matrix.SerializePhysics)
        matrix.Normalize()
        Assert.Equal("3|2|000001000002", matrix.SerializeView)
        Assert.Equal("2:19", matrix.SerializePhysics)

        Dim parsed As New CustomViewMatrix(matrix.SerializeView, matrix.SerializePhysics)
        Dim elements = parsed.GetElementMatrix()
        Assert.Equal({0S, 1S, 2S}, elements.Keys)
        Assert.Equal({1, 1}, {elements(0).right, elements(0).bottom})
        Assert.Equal({3, 1, 0}, {elements(2).gravity, elements(2).magnet, elements(1).magnet})
        Assert.Equal(5, elements(1).gravity)
    End Sub
End Class
