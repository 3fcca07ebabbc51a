' Defines double-precision point and rectangle value types and a class describing an on-screen
' object whose display color depends on its type and selection state. Contains on the rectangle
' tests inclusive bounds. GetColor on the object picks one of four stored colors.
Imports System.Drawing.Drawing2D
Imports atscomm

Public Structure sPointD
    Public X As Double
    Public Y As Double
    Public Sub New(ByVal x As Double, ByVal y As Double)
        Me.X = x
        Me.Y = y
    End Sub
End Structure
Public Structure sRectangleD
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
    ''' Get builds a new sPointD from X and Y. Set copies both coordinates into the structure
    ''' instance the property is used on.
    ''' </summary>
    Public Property Location() As sPointD
        Get
            Return New sPointD(X, Y)
        End Get
        Set(ByVal value As sPointD)
            X = value.X
            Y = value.Y
        End Set
    End Property
    ''' <summary>
    ''' All four edges count as inside, so rectangle (0, 0, 10, 5) contains (10, 5). With a negative
    ''' Width or Height, no point passes.
    ''' </summary>
    Public Function Contains(ByVal x As Double, ByVal y As Double) As Boolean
        Return (x >= Me.X AndAlso x <= Me.X + Me.Width AndAlso y >= Me.Y AndAlso y <= Me.Y + Me.Height)
    End Function
End Structure
Public Class cActiveObject
    Public type As Integer
    Public id As Integer
    Public idlong As Long
    Public font As Integer
    Public code As Integer
    Public standardcolor As Integer
    Public selectioncolor As Integer
    Public coorx As Double
    Public coory As Double
    Public style As Integer
    Public eventstatus As Integer
    Public buttonstatus As Integer
    Public screenpoint As Point
    Public screenrectangle As Rectangle
    Public usertext As String
    Public isselected As Boolean
    Public isclustered As Boolean
    Public clustercounter As Integer
    Public clusterregion As Rectangle
    Public clusterforecolor As Integer
    Public clusterstandardcolor As Integer
    Public clusterstatus As Integer
    ''' <summary>
    ''' Type 11 is tested first and returns clusterstandardcolor. Any other type of 10 or more
    ''' returns clusterforecolor. Below 10, isselected decides, so type 12 gives clusterforecolor
    ''' and a selected type 3 gives selectioncolor.
    ''' </summary>
    Public Function GetColor() As Integer
        If Me.type = 11 Then
            Return Me.clusterstandardcolor
        ElseIf Me.type >= 10 Then
            Return Me.clusterforecolor
        ElseIf isselected Then
            Return Me.selectioncolor
        Else
            Return Me.standardcolor
        End If
    End Function
End Class
