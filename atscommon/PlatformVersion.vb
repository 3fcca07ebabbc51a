''' <summary>
''' Version of the server platform, ordered by major, then minor, then build.
''' </summary>
Public Class PlatformVersion
    Implements IComparable(Of PlatformVersion)

    Public ReadOnly Major As Integer
    Public ReadOnly Minor As Integer
    Public ReadOnly Build As Integer

    Public Sub New(ByVal major As Integer, ByVal minor As Integer, ByVal build As Integer)
        Me.Major = major
        Me.Minor = minor
        Me.Build = build
    End Sub

    ''' <summary>
    ''' Major decides first, then minor, then build, so (2, 10, 0) sorts after (2, 9, 99) because 10
    ''' &gt; 9 settles it before builds are looked at; other must not be Nothing, since its fields
    ''' are read directly.
    ''' </summary>
    Public Function CompareTo(ByVal other As PlatformVersion) As Integer Implements IComparable(Of PlatformVersion).CompareTo
        If Major <> other.Major Then Return Major.CompareTo(other.Major)
        If Minor <> other.Minor Then Return Minor.CompareTo(other.Minor)
        Return Build.CompareTo(other.Build)
    End Function
End Class
