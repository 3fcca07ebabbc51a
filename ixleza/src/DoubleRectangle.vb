' A rectangle with double-precision origin and size, used for hit testing in non-pixel
' coordinates.
Imports atscomm

Public Structure DoubleRectangle
    Public X As Double
    Public Y As Double
    Public Width As Double
    Public Height As Double

    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal width As Double, ByVal height As Double)
        Me.X = x
        Me.Y = y
        Me.Width = width
        Me.Height = height
    End Sub

    ''' <summary>
    ''' Moves the origin only; Width and Height stay as they are.
    ''' </summary>
    Public Property Location As DoublePoint
        Get
            Return New DoublePoint(X, Y)
        End Get
        Set(ByVal value As DoublePoint)
            X = value.X
            Y = value.Y
        End Set
    End Property

    ''' <summary>
    ''' All four edges count as inside, so x = X + Width still hits. A negative Width or Height
    ''' makes the test false for every point.
    ''' </summary>
    Public Function Contains(ByVal x As Double, ByVal y As Double) As Boolean
        Return x >= Me.X AndAlso x <= Me.X + Width AndAlso y >= Me.Y AndAlso y <= Me.Y + Height
    End Function
End Structure
