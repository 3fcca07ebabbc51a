''' <summary>
''' Opens fServers for the context of the admin login and, while ShowDialog waits, reads the system
''' combo and the server tree. It then clears and restores the first server's online flag and picks
''' that server with SButton1. The tree's check marks follow the online flags in the context's
''' servers list, and they change only as messages are pumped.
''' </summary>
Public Class DialogServersTests
    <Fact>
    Public Sub TheServersOfTheChosenSystemFollowTheirStateAndOneIsChosen()
        Dim context = LoginAs("admin", "admin")
        Dim systems As String() = Nothing
        Dim names As String() = Nothing
        Dim focused As Object = Nothing
        Dim checks As New List(Of Boolean)
        Using dialog As New fServers
            dialog.Setup(True, context, 1)
            WhenShown(Of fServers)(Sub(shown)
                                       systems = Part(Of DevExpress.XtraEditors.ComboBoxEdit)(shown, "systemcombo").Properties.Items.Cast(Of Object).Select(Function(item) item.ToString).ToArray
                                       Dim tree = Part(Of DevExpress.XtraTreeList.TreeList)(shown, "TreeList1")
                                       names = tree.Nodes.Cast(Of DevExpress.XtraTreeList.Nodes.TreeListNode).Select(Function(node) CStr(node.GetValue(0))).ToArray
                                       ' Before anything is clicked, the focused node carries Tag
                                       ' 2 as a Short.
                                       focused = tree.FocusedNode.Tag
                                       checks.Add(tree.Nodes(0).Checked)
                                       context.servers(0).online = False
                                       ' The first node is unchecked only after messages are
                                       ' processed, so Pump waits for it; the flag is set back
                                       ' afterwards so the shared context stays as the login left
                                       ' it.
                                       Pump(Function() Not tree.Nodes(0).Checked)
                                       checks.Add(tree.Nodes(0).Checked)
                                       context.servers(0).online = True
                                       tree.FocusedNode = tree.Nodes(0)
                                       Press(shown, "SButton1")
                                   End Sub)
            Assert.Equal(DialogResult.OK, dialog.ShowDialog())
            Assert.Equal({galvefen.GetText("fServers", 9)}, systems)
            Assert.Equal({"1 - Recorder 1", "2 - Recorder 2"}, names)
            Assert.Equal(CShort(2), focused)
            Assert.Equal({True, False}, checks)
            ' Focusing the first node before OK yields server context 0, and the main context is
            ' the same object that was passed in.
            Assert.Same(context, dialog.resultmaincontext)
            Assert.Equal(0S, dialog.resultservercontext)
        End Using
    End Sub
End Class
