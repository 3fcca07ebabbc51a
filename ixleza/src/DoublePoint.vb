' A pair of doubles whose text form is X and Y joined by one space, which is the format
' DoublePointList.FromString reads back.
Imports atscomm

Public Structure DoublePoint
    Public X As Double
    Public Y As Double

    Public Sub New(ByVal x As Double, ByVal y As Double)
        Me.X = x
        Me.Y = y
    End Sub

    Public Overrides Function ToString() As String
        Return Converter.ToString(X) + " " + Converter.ToString(Y)
    End Function
End Structure
