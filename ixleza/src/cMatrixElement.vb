''' <summary>
''' Holds one merged element: its id, its inclusive cell bounds and the four attributes unpacked
''' from its physics value.
''' </summary>
Public Class cMatrixElement
    Public value As Short
    Public left As Integer
    Public top As Integer
    Public right As Integer
    Public bottom As Integer
    Public gravity As Integer
    Public magnet As Integer
    Public active As Integer
    Public detail As Integer
    Public Sub New(ByVal value As Short, ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer, ByVal gravity As Integer, ByVal magnet As Integer, ByVal active As Integer, ByVal detail As Integer)
        Me.value = value
        Me.left = left
        Me.top = top
        Me.right = right
        Me.bottom = bottom
        Me.gravity = gravity
        Me.magnet = magnet
        Me.active = active
        Me.detail = detail
    End Sub
    ''' <summary>
    ''' Tests inclusive overlap, so rectangles sharing only an edge cell count: an element spanning
    ''' columns 0–1 intersects a query starting at column 1 but not one starting at column 2.
    ''' </summary>
    Public Function Intersects(ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer) As Boolean
        If right < Me.left OrElse left > Me.right Then Return False
        If bottom < Me.top OrElse top > Me.bottom Then Return False
        Return True
    End Function
End Class
