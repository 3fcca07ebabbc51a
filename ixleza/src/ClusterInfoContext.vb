' Carries two public Short fields, serverid and backupid, with no behaviour of its own.
Imports atsnet
Imports atscommon
Imports ixleza.ObserverUtil

Public Class ClusterInfoContext
    Public serverid As Short
    Public backupid As Short
End Class
