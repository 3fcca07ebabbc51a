' When a multi-select tree's focused node isn't selected but other nodes are, focus moves to the
' first selected node.
Imports DevExpress.XtraTreeList

Public Class cTreeHelper

  Public Shared Sub UpdateMultipleSelection(ByVal tree As TreeList)
    If Not tree.OptionsSelection.MultiSelect Then
      Exit Sub
    End If
    Dim ts As TreeListMultiSelection = tree.Selection
    If tree.FocusedNode Is Nothing Then
      Exit Sub
    End If

    If Not tree.FocusedNode.Selected AndAlso ts.Count > 0 Then
      tree.FocusedNode = ts(0)
    End If
  End Sub


End Class
