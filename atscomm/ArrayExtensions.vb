Imports System.Runtime.CompilerServices

Public Module ArrayExtensions
    ''' <summary>
    ''' Index of the first item that match accepts, or -1; Array.FindIndex in instance form.
    ''' </summary>
    <Extension>
    Public Function FindIndex(Of T)(ByVal items() As T, ByVal match As Predicate(Of T)) As Integer
        Return Array.FindIndex(items, match)
    End Function
End Module
