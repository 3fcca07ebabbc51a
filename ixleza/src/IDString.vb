' Parses and formats strings of the form id, space-dash-space, name, so list items can carry a
' numeric id. Parsing splits at the first delimiter, converts the left part to Short and keeps the
' rest as the name, including any later delimiters. Sorting compares ids only.
Imports atscomm

''' <summary>
''' Rich string that can be used as userdata object in callbacks. It converts to XX - Caption.
''' </summary>
Public Class IDString
    Implements IComparable(Of IDString)

    Const DELIMITER As String = " - "

    Public ReadOnly Property ID As Short
        Get
            Return baseid
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return basename
        End Get
    End Property

    Public Sub New(ByVal source As String)
        getbasememberscore(source, baseid, basename)
        ' A zero id is rejected, and a source without the delimiter also gives 0, so both throw.
        If baseid = 0 Then
            Throw New ArgumentException
        End If
    End Sub

    Public Sub New(ByVal id As Short, ByVal name As String)
        Me.baseid = id
        Me.basename = name
    End Sub

    Public Overloads Shared Sub Parse(ByVal source As String, ByRef id As Short, ByRef name As String)
        getbasememberscore(source, id, name)
    End Sub

    ''' <summary>
    ''' Returns 0 when the source has no delimiter.
    ''' </summary>
    Public Overloads Shared Function ParseID(ByVal source As String) As Short
        Dim id As Short = Nothing
        Dim name As String = ""

        getbasememberscore(source, id, name)

        Return id
    End Function

    Public Overrides Function ToString() As String
        Return Converter.ToString(baseid) + DELIMITER + basename
    End Function

    ''' <summary>
    ''' The outputs are reset first, so a source without the delimiter yields id 0 and name Nothing.
    ''' For example, "12 - Gate - East" gives id 12 and name "Gate - East".
    ''' </summary>
    Private Shared Sub getbasememberscore(ByVal source As String, ByRef id As Short, ByRef name As String)
        Dim separatorpoint As Integer
        Dim stringid As String

        id = 0
        name = Nothing

        separatorpoint = source.IndexOf(DELIMITER)
        If separatorpoint = -1 Then Return

        stringid = source.Substring(0, separatorpoint)
        id = Converter.ToShort(stringid, True)

        name = source.Substring(separatorpoint + DELIMITER.Length)
    End Sub

    Private baseid As Short
    Private basename As String

    Public Function CompareTo(ByVal other As IDString) As Integer Implements System.IComparable(Of IDString).CompareTo
        ' Names are ignored, so two items with the same id sort as equal; other must not be
        ' Nothing.
        Return Me.baseid.CompareTo(other.baseid)
    End Function
End Class
