''' <summary>
''' Holds a server id and backup flag set by the constructor, plus a cluster server id and a nested
''' Short-to-Short-to-Integer dictionary that callers fill.
''' </summary>
Public Class ClusterInfo
    Public serverid As Short
    Public serverbackup As Boolean
    Public clusterserverid As Short
    Public clusterdictionary As New Dictionary(Of Short, Dictionary(Of Short, Integer))
    Public Sub New(ByVal id As Short, ByVal backup As Boolean)
        serverid = id
        serverbackup = backup
    End Sub
End Class
