Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes

Public Module TreeListExtensions
    ''' <summary>
    ''' Check that parent node and all its ancestors are visible
    ''' </summary>
    Public Function VisibleInTree(ByVal node As TreeListNode) As Boolean
        VisibleInTree = True
        ' The node's own Expanded state is not checked. A root node returns True, and any
        ' collapsed ancestor returns False.
        Do While Not node.ParentNode Is Nothing
            If Not node.ParentNode.Expanded Then
                VisibleInTree = False
                Exit Do
            End If
            node = node.ParentNode
        Loop
    End Function

End Module
