''' <summary>
''' Dialog for choosing one server of an admin context. Setup stores the requested context and
''' server before the form is shown. Load fills systemcombo with a fixed first entry and, when all
''' is requested, every first-connected context, keeping admincontextlist in step with the combo
''' items. Choosing an entry rebuilds TreeList1 from that context's servers. Shown selects the
''' requested context and server, then starts Timer1, which keeps each node's check mark in step
''' with its server's online flag. The chosen context and zero-based server index are left in the
''' two result fields.
''' </summary>
Public Class fServers
    Public resultmaincontext As MasterAdminContext
    Public resultservercontext As Short
    Private setupmaincontext As MasterAdminContext
    Private setupservercontext As Short
    Private setupall As Boolean
    ''' <summary>
    ''' Runs parallel to the systemcombo items: item n maps to the internal id at index n, and index
    ''' 0 holds 0 for the fixed first entry.
    ''' </summary>
    Private admincontextlist As New List(Of Integer)

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.afterinitialize()

    End Sub
    ''' <summary>
    ''' Call this before the form loads, because Load and Shown read these fields; servercontext is
    ''' a zero-based server index, and -1 means no server is preselected.
    ''' </summary>
    Public Sub Setup(ByVal all As Boolean, ByVal maincontext As MasterAdminContext, Optional ByVal servercontext As Short = -1)
        setupall = all
        setupmaincontext = maincontext
        setupservercontext = servercontext
    End Sub
    Private Sub fServers_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        galvefen.LoadTexts(Me)
        ' This 0 pairs with the fixed text item added just below, so combo indexes and list
        ' indexes stay aligned.
        admincontextlist.Add(0)
        systemcombo.Properties.BeginUpdate()
        systemcombo.AddItemWithCare(galvefen.GetText(Name, 9))
        If setupall Then
            For Each admincontext In galvefen.GetAdminContextList
                If admincontext.firstconnected Then
                    systemcombo.AddItemWithCare(admincontext.name)
                    admincontextlist.Add(admincontext.internalid)
                End If
            Next

        End If
        systemcombo.Properties.EndUpdate()
    End Sub
    Private Sub systemcombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles systemcombo.SelectedIndexChanged
        If systemcombo.SelectedIndex <> -1 Then
            Dim parentnode As DevExpress.XtraTreeList.Nodes.TreeListNode = Nothing
            Dim admincontext As MasterAdminContext = galvefen.GetAdminContext(admincontextlist(systemcombo.SelectedIndex))
            ' If no context matches the id, the current tree is left as it is.
            If admincontext Is Nothing Then Return
            ' Selecting the context already on display skips the rebuild, which keeps the focused
            ' node; the null-conditional keeps this check from throwing before any context has
            ' been shown.
            If admincontext.id = resultmaincontext?.id Then Return

            TreeList1.Nodes.Clear()
            TreeList1.BeginUnboundLoad()

            Dim i As Short
            ' serverids holds 1-based server numbers, while servers is indexed from zero, hence i
            ' - 1: server number 3 reads servers(2), is labelled "3 - name" and is tagged 3.
            For c = 0 To admincontext.serverids.Length - 1
                i = admincontext.serverids(c)

                Dim servername As String = admincontext.servers(i - 1).name
                ' Servers whose profile is "NO" and servers flagged as backup are left out of the
                ' tree.
                Dim process As Boolean = admincontext.servers(i - 1).profile <> "NO"
                If process Then
                    If admincontext.servers(i - 1).backup Then
                        process = False
                    End If
                End If
                If process Then
                    Dim state As CheckState = If(admincontext.servers(i - 1).online, CheckState.Checked, CheckState.Unchecked)
                    ' Nodes are added at top level; the tag keeps the 1-based number, and the
                    ' other handlers subtract 1 to get back the array index.
                    TreeList1.AppendNode(New Object() {atscomm.Converter.ToString(i) & " - " & servername}, parentnode, state, i)
                End If
            Next
            TreeList1.EndUnboundLoad()
            ' This is set only after a full rebuild, and updatestates reads the servers through
            ' it.
            resultmaincontext = admincontext
        End If
    End Sub

    Private Sub fServers_Shown(ByVal sender As atsskin.fSkin) Handles Me.Shown

        TreeList1.ShowFindPanel()

        Dim selectcount As Integer
        Dim i As Integer
        If setupmaincontext IsNot Nothing Then
            ' If no context was requested, or its id is not in the list, selectcount stays 0,
            ' which selects the fixed first entry.
            i = Me.admincontextlist.IndexOf(setupmaincontext.internalid)
            If i > -1 Then
                selectcount = i
            End If
        End If
        ' When the index changes, this raises SelectedIndexChanged, which fills the tree before
        ' the server lookup below runs.
        systemcombo.SelectedIndex = selectcount

        If setupservercontext > -1 Then
            Dim p As Short = setupservercontext
            ' The tag minus 1 is compared with the zero-based requested index, which is copied to
            ' a local first for use in the lambda.
            Dim currentnode As DevExpress.XtraTreeList.Nodes.TreeListNode = TreeList1.FindNode(Function(n) (CShort(n.Tag) - 1) = p)
            If currentnode IsNot Nothing Then
                TreeList1.FocusedNode = currentnode
            End If
        End If

        ' The timer starts only after a context has been selected, so that updatestates has a
        ' context to read.
        Timer1.Enabled = True

    End Sub

    Private Sub TreeList1_FocusedNodeChanged(ByVal sender As Object, ByVal e As DevExpress.XtraTreeList.FocusedNodeChangedEventArgs) Handles TreeList1.FocusedNodeChanged
        If e.Node IsNot Nothing Then
            SButton1.Enabled = True
            resultservercontext = CShort(e.Node.Tag) - 1
        Else
            SButton1.Enabled = False
        End If
    End Sub

    Private Sub TreeList1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeList1.MouseDoubleClick
        Dim hitinfo As DevExpress.XtraTreeList.TreeListHitInfo = TreeList1.CalcHitInfo(e.Location)
        If hitinfo.Node IsNot Nothing Then
            ' A double-click on a node works like pressing SButton1, but only while the button is
            ' enabled, which means a node is focused.
            If SButton1.Enabled Then
                SButton1.PerformClick()
            End If
        End If
    End Sub
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        updatestates()
    End Sub
    ''' <summary>
    ''' Every node sits at top level, so walking TreeList1.Nodes covers them all; Checked is written
    ''' only when it differs from the server's online flag.
    ''' </summary>
    Private Sub updatestates()
        Dim admincontext As MasterAdminContext = resultmaincontext
        For Each treenode As DevExpress.XtraTreeList.Nodes.TreeListNode In TreeList1.Nodes
            Dim servercontext As Short = CShort(treenode.Tag) - 1
            Dim checkstate As Boolean = admincontext.servers(servercontext).online
            If checkstate <> treenode.Checked Then
                treenode.Checked = checkstate
            End If
        Next
    End Sub

End Class
