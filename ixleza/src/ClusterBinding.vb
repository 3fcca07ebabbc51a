''' <summary>
''' Pairs a server id with a backup server id.
''' </summary>
Public Class ClusterBinding
    Public serverid As Short
    Public backupid As Short
End Class
