' Stands in for DevExpress (DevExpress.XtraTreeList): a self-painted tree of nodes with
' columns, check boxes, focus, multi-selection and a find panel.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes

Namespace XtraTreeList.Data
  Public Enum UnboundColumnType
    Bound
    [Integer]
    [Decimal]
    [DateTime]
    [String]
    [Boolean]
    [Object]
  End Enum
End Namespace

Namespace XtraTreeList.Columns

  Public Class TreeListColumn
    Inherits Component
    Friend tree As TreeList
    Private visibleindexcore As Integer = -1
    Public Property Name As String = ""
    Public Property Caption As String = ""
    Public Property FieldName As String = ""
    Public Property Width As Integer = 75
    Public Property MinWidth As Integer = 20
    Public Property Visible As Boolean
    Public Property UnboundType As Data.UnboundColumnType
    Public ReadOnly Property AppearanceCell As New AppearanceObject
    Public ReadOnly Property AppearanceHeader As New AppearanceObject

    Public Property VisibleIndex As Integer
      Get
        Return If(Visible, visibleindexcore, -1)
      End Get
      Set(value As Integer)
        visibleindexcore = value
        Visible = value >= 0
        tree?.Invalidate()
      End Set
    End Property

    Friend ReadOnly Property position As Integer
      Get
        Return If(visibleindexcore < 0, Integer.MaxValue, visibleindexcore)
      End Get
    End Property

    Public ReadOnly Property AbsoluteIndex As Integer
      Get
        Return If(tree Is Nothing, -1, tree.Columns.IndexOf(Me))
      End Get
    End Property
  End Class

  Public Class TreeListColumnCollection
    Inherits Collection(Of TreeListColumn)
    Private ReadOnly tree As TreeList

    Friend Sub New(tree As TreeList)
      Me.tree = tree
    End Sub

    Public Sub AddRange(columns() As TreeListColumn)
      For Each column As TreeListColumn In columns
        Add(column)
      Next
    End Sub

    Protected Overrides Sub InsertItem(index As Integer, item As TreeListColumn)
      MyBase.InsertItem(index, item)
      item.tree = tree
      tree.Invalidate()
    End Sub
  End Class

End Namespace

Namespace XtraTreeList.Nodes

  ''' <summary>
  ''' A node: its values by column, check state, tag and child nodes.
  ''' </summary>
  Public Class TreeListNode
    Friend tree As TreeList
    Friend parentcore As TreeListNode
    Private ReadOnly values As New Dictionary(Of Integer, Object)
    Private checkstatecore As CheckState
    Private expandedcore As Boolean
    Public ReadOnly Property Nodes As TreeListNodes
    Public Property Tag As Object

    Friend Sub New(tree As TreeList)
      Me.tree = tree
      Nodes = New TreeListNodes(tree, Me)
    End Sub

    Public ReadOnly Property ParentNode As TreeListNode
      Get
        Return parentcore
      End Get
    End Property

    Public ReadOnly Property TreeList As TreeList
      Get
        Return tree
      End Get
    End Property

    Public ReadOnly Property Level As Integer
      Get
        Return If(parentcore Is Nothing, 0, parentcore.Level + 1)
      End Get
    End Property

    Public ReadOnly Property HasChildren As Boolean
      Get
        Return Nodes.Count > 0
      End Get
    End Property

    Public Property CheckState As CheckState
      Get
        Return checkstatecore
      End Get
      Set(value As CheckState)
        checkstatecore = value
        tree?.Invalidate()
      End Set
    End Property

    Public Property Checked As Boolean
      Get
        Return checkstatecore = CheckState.Checked
      End Get
      Set(value As Boolean)
        CheckState = If(value, CheckState.Checked, CheckState.Unchecked)
      End Set
    End Property

    Public Property Expanded As Boolean
      Get
        Return expandedcore
      End Get
      Set(value As Boolean)
        expandedcore = value
        tree?.structurechanged()
      End Set
    End Property

    Public Property Selected As Boolean
      Get
        Return tree IsNot Nothing AndAlso tree.Selection.Contains(Me)
      End Get
      Set(value As Boolean)
        If tree Is Nothing OrElse value = Selected Then Return
        If value Then tree.Selection.Add(Me) Else tree.Selection.Remove(Me)
      End Set
    End Property

    Private Function columnindex(column As Object) As Integer
      If TypeOf column Is TreeListColumn Then Return DirectCast(column, TreeListColumn).AbsoluteIndex
      If TypeOf column Is String Then Return If(tree Is Nothing, -1, tree.Columns.ToList().FindIndex(Function(c) c.FieldName = CStr(column)))
      Return Convert.ToInt32(column)
    End Function

    ''' <summary>
    ''' The value of a column given as a TreeListColumn, its index or its field name.
    ''' </summary>
    Public Function GetValue(column As Object) As Object
      Dim value As Object = Nothing
      values.TryGetValue(columnindex(column), value)
      Return value
    End Function

    Public Sub SetValue(column As Object, value As Object)
      values(columnindex(column)) = value
      tree?.structurechanged()
    End Sub

    ''' <summary>
    ''' Here the value goes only through Convert.ToString, so DisplayFormat and any column editor
    ''' are ignored. DevExpress builds the display text from the column's format and editor.
    ''' </summary>
    Public Function GetDisplayText(column As Object) As String
      Return Convert.ToString(GetValue(column))
    End Function
  End Class

  Public Class TreeListNodes
    Inherits Collection(Of TreeListNode)
    Private ReadOnly tree As TreeList
    Private ReadOnly owner As TreeListNode

    Friend Sub New(tree As TreeList, owner As TreeListNode)
      Me.tree = tree
      Me.owner = owner
    End Sub

    Protected Overrides Sub InsertItem(index As Integer, item As TreeListNode)
      MyBase.InsertItem(index, item)
      item.parentcore = owner
      item.tree = tree
      tree.structurechanged()
    End Sub

    Protected Overrides Sub RemoveItem(index As Integer)
      Dim item As TreeListNode = Me(index)
      MyBase.RemoveItem(index)
      item.parentcore = Nothing
      tree.structurechanged()
    End Sub

    Protected Overrides Sub ClearItems()
      MyBase.ClearItems()
      tree.structurechanged()
    End Sub
  End Class

End Namespace

Namespace XtraTreeList

  Public Enum DrawFocusRectStyle
    [Default]
    None
    CellFocus
    RowFocus
  End Enum

  Public Enum HitInfoType
    None
    Cell
    Button
    Check
    Column
    Empty
    FindPanel
  End Enum

  Public Class FocusedNodeChangedEventArgs
    Inherits EventArgs
    Public ReadOnly Property OldNode As TreeListNode
    Public ReadOnly Property Node As TreeListNode

    Public Sub New(oldnode As TreeListNode, node As TreeListNode)
      Me.OldNode = oldnode
      Me.Node = node
    End Sub
  End Class

  Public Class TreeListHitInfo
    Public Property HitInfoType As HitInfoType
    Public Property Node As TreeListNode
    Public Property Column As TreeListColumn
  End Class

  Public Class TreeListMultiSelection
    Inherits Collection(Of TreeListNode)
    Friend Event Changed As EventHandler

    Protected Overrides Sub InsertItem(index As Integer, item As TreeListNode)
      If Contains(item) Then Return
      MyBase.InsertItem(index, item)
      RaiseEvent Changed(Me, EventArgs.Empty)
    End Sub

    Protected Overrides Sub RemoveItem(index As Integer)
      MyBase.RemoveItem(index)
      RaiseEvent Changed(Me, EventArgs.Empty)
    End Sub

    Protected Overrides Sub ClearItems()
      If Count = 0 Then Return
      MyBase.ClearItems()
      RaiseEvent Changed(Me, EventArgs.Empty)
    End Sub
  End Class

  Public Class TreeListOptionsView
    Public Property ShowColumns As Boolean = True
    Public Property ShowHorzLines As Boolean = True
    Public Property ShowVertLines As Boolean = True
    ''' <summary>
    ''' ShowIndicator is only stored, because OnPaint never draws an indicator column. DevExpress
    ''' shows that column at the left of the rows when this is True.
    ''' </summary>
    Public Property ShowIndicator As Boolean = True
    Public Property ShowRoot As Boolean = True
    Public Property ShowCheckBoxes As Boolean
    Public Property FocusRectStyle As DrawFocusRectStyle
  End Class

  Public Class TreeListOptionsSelection
    Public Property MultiSelect As Boolean
  End Class

  Public Class TreeListOptionsCustomization
    ''' <summary>
    ''' AllowSort is only stored, because nothing here sorts nodes when a header is clicked.
    ''' DevExpress sorts by a column on a header click when this is True.
    ''' </summary>
    Public Property AllowSort As Boolean = True
  End Class

  Public Class TreeListOptionsFind
    ''' <summary>
    ''' These two flags are only stored, because the find panel here is just a text box. DevExpress
    ''' shows Find and Clear buttons beside that box when they are True.
    ''' </summary>
    Public Property ShowClearButton As Boolean = True
    Public Property ShowFindButton As Boolean = True
  End Class

  Public Class TreeListAppearanceCollection
    Public ReadOnly Property Empty As New AppearanceObject
    Public ReadOnly Property Row As New AppearanceObject
    Public ReadOnly Property FocusedRow As New AppearanceObject
    Public ReadOnly Property FocusedCell As New AppearanceObject
    Public ReadOnly Property SelectedRow As New AppearanceObject
    Public ReadOnly Property HideSelectionRow As New AppearanceObject
    Public ReadOnly Property HeaderPanel As New AppearanceObject
  End Class

  ''' <summary>
  ''' Shows the expanded nodes as rows. A click on the button expands or collapses, on the box
  ''' toggles the check, elsewhere focuses (and, with MultiSelect, selects with Ctrl and Shift).
  ''' With the find panel, only nodes whose text contains the typed text show, with their
  ''' parents.
  ''' </summary>
  Public Class TreeList
    Inherits Control
    Implements ISupportInitialize
    Public Event FocusedNodeChanged(sender As Object, e As FocusedNodeChangedEventArgs)
    Public ReadOnly Property Nodes As TreeListNodes
    Public ReadOnly Property Columns As TreeListColumnCollection
    Public ReadOnly Property Selection As New TreeListMultiSelection
    Public ReadOnly Property Appearance As New TreeListAppearanceCollection
    Public ReadOnly Property OptionsView As New TreeListOptionsView
    Public ReadOnly Property OptionsSelection As New TreeListOptionsSelection
    Public ReadOnly Property OptionsCustomization As New TreeListOptionsCustomization
    Public ReadOnly Property OptionsFind As New TreeListOptionsFind
    Public Property BorderStyle As BorderStyles = BorderStyles.Default
    ''' <summary>
    ''' KeyFieldName and ParentFieldName are only stored, because nodes come from AppendNode alone
    ''' and no data source is read. DevExpress uses these fields to build the hierarchy from bound
    ''' rows.
    ''' </summary>
    Public Property KeyFieldName As String = ""
    Public Property ParentFieldName As String = ""
    Public Property RowHeight As Integer = -1
    Public Property TreeLevelWidth As Integer = 18
    Private focusednodecore As TreeListNode
    Private shownnodes As New List(Of TreeListNode)
    Private nodesdirty As Boolean = True
    Private updatelock As Integer
    Private topindex As Integer
    Private anchor As TreeListNode
    Private WithEvents scrollbar As New VScrollBar With {.Visible = False}
    Private WithEvents findbox As TextEdit
    Private findtext As String = ""

    Public Sub New()
      Nodes = New TreeListNodes(Me, Nothing)
      Columns = New TreeListColumnCollection(Me)
      SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
      Controls.Add(scrollbar)
      AddHandler Selection.Changed, Sub() Invalidate()
    End Sub

#Region "Nodes"

    ''' <summary>
    ''' Adds a node under parentnode (Nothing for the root) with the column values in nodedata
    ''' (an array, or one value for the first column).
    ''' </summary>
    Public Function AppendNode(nodedata As Object, parentnode As TreeListNode, checkstate As CheckState, tag As Object) As TreeListNode
      Dim node As New TreeListNode(Me) With {.Tag = tag}
      node.CheckState = checkstate
      If TypeOf nodedata Is Array Then
        Dim data As Array = DirectCast(nodedata, Array)
        For i As Integer = 0 To data.Length - 1
          node.SetValue(i, data.GetValue(i))
        Next
      ElseIf nodedata IsNot Nothing Then
        node.SetValue(0, nodedata)
      End If
      If parentnode Is Nothing Then Nodes.Add(node) Else parentnode.Nodes.Add(node)
      Return node
    End Function

    Private Iterator Function allnodes(list As TreeListNodes) As IEnumerable(Of TreeListNode)
      For Each node As TreeListNode In list
        Yield node
        For Each child As TreeListNode In allnodes(node.Nodes)
          Yield child
        Next
      Next
    End Function

    ''' <summary>
    ''' The first node, depth first, that the predicate accepts.
    ''' </summary>
    Public Function FindNode(match As Predicate(Of TreeListNode)) As TreeListNode
      Return allnodes(Nodes).FirstOrDefault(Function(n) match(n))
    End Function

    Friend Sub structurechanged()
      nodesdirty = True
      If updatelock = 0 Then Invalidate()
    End Sub

    Public Sub BeginUpdate()
      updatelock += 1
    End Sub

    Public Sub EndUpdate()
      updatelock = Math.Max(0, updatelock - 1)
      If updatelock = 0 Then structurechanged()
    End Sub

    Public Sub BeginUnboundLoad()
      BeginUpdate()
    End Sub

    Public Sub EndUnboundLoad()
      EndUpdate()
    End Sub

    Private Function matches(node As TreeListNode) As Boolean
      For Each column As TreeListColumn In Columns
        If column.Visible AndAlso node.GetDisplayText(column).IndexOf(findtext, StringComparison.CurrentCultureIgnoreCase) >= 0 Then Return True
      Next
      Return node.Nodes.Any(Function(n) matches(n))
    End Function

    ''' <summary>
    ''' The rows: expanded nodes in order, or while searching every node that matches or has a
    ''' matching descendant. Focus and selection leave nodes that are gone from the tree.
    ''' </summary>
    Private Function getnodes() As List(Of TreeListNode)
      If Not nodesdirty Then Return shownnodes
      nodesdirty = False
      Dim list As New List(Of TreeListNode)
      Dim add As Action(Of TreeListNodes) = Sub(items)
                                               For Each node As TreeListNode In items
                                                 If findtext <> "" AndAlso Not matches(node) Then Continue For
                                                 list.Add(node)
                                                 If node.Expanded OrElse findtext <> "" Then add(node.Nodes)
                                               Next
                                             End Sub
      add(Nodes)
      shownnodes = list
      Dim intree As New HashSet(Of TreeListNode)(allnodes(Nodes))
      If focusednodecore IsNot Nothing AndAlso Not intree.Contains(focusednodecore) Then FocusedNode = Nothing
      For Each node As TreeListNode In Selection.Where(Function(n) Not intree.Contains(n)).ToList()
        Selection.Remove(node)
      Next
      Return shownnodes
    End Function

#End Region

#Region "Focus and selection"

    Public Property FocusedNode As TreeListNode
      Get
        Return focusednodecore
      End Get
      Set(value As TreeListNode)
        If value Is focusednodecore Then Return
        Dim old As TreeListNode = focusednodecore
        focusednodecore = value
        Dim parent As TreeListNode = value?.ParentNode
        While parent IsNot Nothing
          If Not parent.Expanded Then parent.Expanded = True
          parent = parent.ParentNode
        End While
        If Not OptionsSelection.MultiSelect Then
          Selection.Clear()
          If value IsNot Nothing Then Selection.Add(value)
        End If
        makevisible(value)
        Invalidate()
        RaiseEvent FocusedNodeChanged(Me, New FocusedNodeChangedEventArgs(old, value))
      End Set
    End Property

    Private Sub userselect(node As TreeListNode, keepothers As Boolean)
      FocusedNode = node
      If Not OptionsSelection.MultiSelect Then Return
      If (ModifierKeys And Keys.Control) = Keys.Control Then
        If Not keepothers Then node.Selected = Not node.Selected
        anchor = node
      ElseIf (ModifierKeys And Keys.Shift) = Keys.Shift AndAlso anchor IsNot Nothing Then
        Dim list As List(Of TreeListNode) = getnodes()
        Dim a As Integer = list.IndexOf(anchor), b As Integer = list.IndexOf(node)
        Selection.Clear()
        For i As Integer = Math.Min(a, b) To Math.Max(a, b)
          If i >= 0 Then Selection.Add(list(i))
        Next
      Else
        Selection.Clear()
        Selection.Add(node)
        anchor = node
      End If
    End Sub

#End Region

#Region "Layout and painting"

    Private ReadOnly Property rowheightcore As Integer
      Get
        Return If(RowHeight > 0, RowHeight, Font.Height + 8)
      End Get
    End Property

    Private ReadOnly Property findrect As Rectangle
      Get
        Return If(IsFindPanelVisible, New Rectangle(0, 0, ClientSize.Width, findbox.Height + 8), Rectangle.Empty)
      End Get
    End Property

    Private ReadOnly Property headerrect As Rectangle
      Get
        Return New Rectangle(0, findrect.Bottom, contentwidth, If(OptionsView.ShowColumns, Font.Height + 10, 0))
      End Get
    End Property

    Private ReadOnly Property rowsrect As Rectangle
      Get
        Dim top As Integer = headerrect.Bottom
        Return New Rectangle(0, top, contentwidth, Math.Max(0, ClientSize.Height - top))
      End Get
    End Property

    Private ReadOnly Property contentwidth As Integer
      Get
        Return ClientSize.Width - If(scrollbar.Visible, scrollbar.Width, 0)
      End Get
    End Property

    Private ReadOnly Property capacity As Integer
      Get
        Return Math.Max(1, rowsrect.Height \ rowheightcore)
      End Get
    End Property

    Private ReadOnly Property shown As List(Of TreeListColumn)
      Get
        Return Columns.Where(Function(c) c.Visible).OrderBy(Function(c) c.position).ToList()
      End Get
    End Property

    ''' <summary>
    ''' Column bounds: the widths are scaled to fill the width, kept at MinWidth or more.
    ''' </summary>
    Private Function columnbounds() As List(Of Rectangle)
      Dim list As List(Of TreeListColumn) = shown
      Dim total As Integer = Math.Max(1, list.Sum(Function(c) c.Width))
      Dim result As New List(Of Rectangle)
      Dim x As Integer = 0
      For i As Integer = 0 To list.Count - 1
        Dim w As Integer = If(i = list.Count - 1, contentwidth - x, Math.Max(list(i).MinWidth, contentwidth * list(i).Width \ total))
        result.Add(New Rectangle(x, 0, w, 0))
        x += w
      Next
      Return result
    End Function

    Private Sub updatescroll()
      Dim count As Integer = getnodes().Count
      Dim need As Boolean = count * rowheightcore > ClientSize.Height - headerrect.Bottom
      If scrollbar.Visible <> need Then scrollbar.Visible = need
      topindex = Math.Max(0, Math.Min(topindex, count - capacity))
      If need Then
        scrollbar.SetBounds(ClientSize.Width - scrollbar.Width, rowsrect.Top, scrollbar.Width, rowsrect.Height)
        scrollbar.Maximum = Math.Max(0, count - 1)
        scrollbar.LargeChange = capacity
        scrollbar.Value = Math.Min(topindex, scrollbar.Maximum)
      End If
      If findbox IsNot Nothing Then findbox.SetBounds(4, 4, Math.Min(300, ClientSize.Width - 8), findbox.Height)
    End Sub

    Private Sub makevisible(node As TreeListNode)
      Dim index As Integer = getnodes().IndexOf(node)
      If index < 0 Then Return
      If index < topindex Then topindex = index
      If index >= topindex + capacity Then topindex = index - capacity + 1
      Invalidate()
    End Sub

    Private Sub scrollbar_Scroll(sender As Object, e As ScrollEventArgs) Handles scrollbar.Scroll
      topindex = e.NewValue
      Invalidate()
    End Sub

    Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
      MyBase.OnMouseWheel(e)
      topindex = Math.Max(0, Math.Min(topindex - Math.Sign(e.Delta) * 3, getnodes().Count - capacity))
      Invalidate()
    End Sub

    Private Function indent(node As TreeListNode) As Integer
      Return (node.Level + If(OptionsView.ShowRoot, 1, 0)) * TreeLevelWidth
    End Function

    Private Function checkrect(node As TreeListNode, row As Rectangle, cell As Rectangle) As Rectangle
      Return New Rectangle(cell.X + indent(node) + 2, row.Y + (row.Height - 13) \ 2, 13, 13)
    End Function

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
      Dim g As Graphics = e.Graphics
      updatescroll()
      Dim empty As Color = If(Appearance.Empty.Options.UseBackColor, Appearance.Empty.BackColor, If(Appearance.Row.Options.UseBackColor, Appearance.Row.BackColor, SystemColors.Window))
      g.Clear(empty)
      Dim header As AppearanceObject = AppearanceObject.Combine(Appearance.HeaderPanel, New AppearanceObject With {.BackColor = SystemColors.Control, .ForeColor = SystemColors.ControlText})
      Dim cache As New Utils.Drawing.GraphicsCache(g)
      If Not findrect.IsEmpty Then cache.FillRectangle(header.BackColor, findrect)
      Dim columns As List(Of TreeListColumn) = shown
      Dim bounds As List(Of Rectangle) = columnbounds()
      If headerrect.Height > 0 Then
        For i As Integer = 0 To columns.Count - 1
          Dim r As New Rectangle(bounds(i).X, headerrect.Y, bounds(i).Width, headerrect.Height)
          cache.FillRectangle(header.BackColor, r)
          ControlPaint.DrawBorder(g, r, SystemColors.ControlDark, ButtonBorderStyle.Solid)
          AppearanceObject.Combine(columns(i).AppearanceHeader, header).DrawString(cache, columns(i).Caption, Rectangle.Inflate(r, -4, 0))
        Next
      End If
      Dim list As List(Of TreeListNode) = getnodes()
      Dim row As New AppearanceObject With {.BackColor = SystemColors.Window, .ForeColor = SystemColors.WindowText}
      Dim focusedrow As New AppearanceObject With {.BackColor = SystemColors.Highlight, .ForeColor = SystemColors.HighlightText}
      Dim hidden As New AppearanceObject With {.BackColor = SystemColors.ControlDark, .ForeColor = SystemColors.HighlightText}
      Dim linepen As New Pen(ControlPaint.Dark(AppearanceObject.Combine(Appearance.Row, row).BackColor, 0.05F))
      g.SetClip(rowsrect)
      For index As Integer = topindex To Math.Min(list.Count - 1, topindex + capacity)
        Dim node As TreeListNode = list(index)
        Dim rowrect As New Rectangle(0, rowsrect.Y + (index - topindex) * rowheightcore, contentwidth, rowheightcore)
        Dim state As AppearanceObject = Nothing
        If node Is focusednodecore Then
          state = If(ContainsFocus, AppearanceObject.Combine(Appearance.FocusedRow, focusedrow), AppearanceObject.Combine(Appearance.HideSelectionRow, hidden))
        ElseIf node.Selected Then
          state = AppearanceObject.Combine(Appearance.SelectedRow, focusedrow)
        End If
        For i As Integer = 0 To columns.Count - 1
          Dim cell As New Rectangle(bounds(i).X, rowrect.Y, bounds(i).Width, rowrect.Height)
          ' The focused-cell look always goes to the first shown column, since this stub keeps no
          ' focused column. In DevExpress the focused cell follows the TreeList's FocusedColumn.
          Dim focuscell As AppearanceObject = If(node Is focusednodecore AndAlso ContainsFocus AndAlso i = 0, Appearance.FocusedCell, Nothing)
          Dim look As AppearanceObject = AppearanceObject.Combine(focuscell, state, columns(i).AppearanceCell, Appearance.Row, row)
          cache.FillRectangle(look.BackColor, cell)
          Dim text As Rectangle = Rectangle.Inflate(cell, -4, 0)
          If i = 0 Then
            Dim x As Integer = cell.X + indent(node)
            If node.HasChildren AndAlso (node.Level > 0 OrElse OptionsView.ShowRoot) Then
              Dim button As New Rectangle(x - TreeLevelWidth + (TreeLevelWidth - 9) \ 2, rowrect.Y + (rowrect.Height - 9) \ 2, 8, 8)
              Using pen As New Pen(look.ForeColor)
                g.DrawRectangle(pen, button)
                g.DrawLine(pen, button.X + 2, button.Y + 4, button.Right - 2, button.Y + 4)
                If Not node.Expanded Then g.DrawLine(pen, button.X + 4, button.Y + 2, button.X + 4, button.Bottom - 2)
              End Using
            End If
            If OptionsView.ShowCheckBoxes Then
              Dim box As Rectangle = checkrect(node, rowrect, cell)
              ControlPaint.DrawCheckBox(g, box, If(node.CheckState = CheckState.Checked, ButtonState.Checked, If(node.CheckState = CheckState.Indeterminate, ButtonState.Checked Or ButtonState.Inactive, ButtonState.Normal)) Or ButtonState.Flat)
              x = box.Right + 2
            End If
            text = New Rectangle(x + 2, cell.Y, Math.Max(0, cell.Right - x - 6), cell.Height)
          End If
          look.DrawString(cache, node.GetDisplayText(columns(i)), text)
          If OptionsView.ShowVertLines Then g.DrawLine(linepen, cell.Right - 1, cell.Top, cell.Right - 1, cell.Bottom - 1)
        Next
        If OptionsView.ShowHorzLines Then g.DrawLine(linepen, rowrect.Left, rowrect.Bottom - 1, rowrect.Right, rowrect.Bottom - 1)
        ' Every FocusRectStyle except None draws the rectangle around the whole row here. In
        ' DevExpress, CellFocus draws it around the focused cell only.
        If node Is focusednodecore AndAlso Focused AndAlso OptionsView.FocusRectStyle <> DrawFocusRectStyle.None Then ControlPaint.DrawFocusRectangle(g, rowrect)
      Next
      g.ResetClip()
      linepen.Dispose()
      If BorderStyle <> BorderStyles.NoBorder Then ControlPaint.DrawBorder(g, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
      MyBase.OnPaint(e)
    End Sub

    Public Function CalcHitInfo(point As Point) As TreeListHitInfo
      updatescroll()
      Dim hit As New TreeListHitInfo
      Dim bounds As List(Of Rectangle) = columnbounds()
      Dim columns As List(Of TreeListColumn) = shown
      For i As Integer = 0 To bounds.Count - 1
        If point.X >= bounds(i).X AndAlso point.X < bounds(i).Right Then hit.Column = columns(i)
      Next
      If findrect.Contains(point) Then
        hit.HitInfoType = HitInfoType.FindPanel
      ElseIf headerrect.Contains(point) Then
        hit.HitInfoType = HitInfoType.Column
      ElseIf rowsrect.Contains(point) Then
        Dim index As Integer = topindex + (point.Y - rowsrect.Y) \ rowheightcore
        If index >= getnodes().Count Then
          hit.HitInfoType = HitInfoType.Empty
          Return hit
        End If
        hit.Node = getnodes()(index)
        hit.HitInfoType = HitInfoType.Cell
        If bounds.Count > 0 AndAlso hit.Column Is columns(0) Then
          Dim rowrect As New Rectangle(0, rowsrect.Y + (index - topindex) * rowheightcore, contentwidth, rowheightcore)
          Dim x As Integer = bounds(0).X + indent(hit.Node)
          If hit.Node.HasChildren AndAlso point.X >= x - TreeLevelWidth AndAlso point.X < x Then hit.HitInfoType = HitInfoType.Button
          If OptionsView.ShowCheckBoxes AndAlso Rectangle.Inflate(checkrect(hit.Node, rowrect, New Rectangle(bounds(0).X, rowrect.Y, bounds(0).Width, rowrect.Height)), 2, 2).Contains(point) Then hit.HitInfoType = HitInfoType.Check
        End If
      End If
      Return hit
    End Function

#End Region

#Region "Mouse and keyboard"

    Protected Overrides Function IsInputKey(keydata As Keys) As Boolean
      Select Case keydata And Keys.KeyCode
        Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.Home, Keys.End, Keys.PageUp, Keys.PageDown
          Return True
      End Select
      Return MyBase.IsInputKey(keydata)
    End Function

    Private Sub togglecheck(node As TreeListNode)
      node.Checked = Not node.Checked
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
      MyBase.OnMouseDown(e)
      Focus()
      Dim hit As TreeListHitInfo = CalcHitInfo(e.Location)
      If hit.Node Is Nothing Then Return
      If e.Button = MouseButtons.Left AndAlso hit.HitInfoType = HitInfoType.Button Then
        hit.Node.Expanded = Not hit.Node.Expanded
        Return
      End If
      If e.Button = MouseButtons.Left OrElse Not hit.Node.Selected Then userselect(hit.Node, False)
      If e.Button = MouseButtons.Left AndAlso hit.HitInfoType = HitInfoType.Check Then togglecheck(hit.Node)
    End Sub

    Protected Overrides Sub OnMouseDoubleClick(e As MouseEventArgs)
      Dim hit As TreeListHitInfo = CalcHitInfo(e.Location)
      If hit.HitInfoType = HitInfoType.Cell AndAlso hit.Node.HasChildren Then hit.Node.Expanded = Not hit.Node.Expanded
      MyBase.OnMouseDoubleClick(e)
    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
      MyBase.OnKeyDown(e)
      If e.Handled Then Return
      Dim list As List(Of TreeListNode) = getnodes()
      Dim index As Integer = list.IndexOf(focusednodecore)
      Dim target As Integer = index
      Select Case e.KeyCode
        Case Keys.Up : target = index - 1
        Case Keys.Down : target = index + 1
        Case Keys.PageUp : target = index - capacity
        Case Keys.PageDown : target = index + capacity
        Case Keys.Home : target = 0
        Case Keys.End : target = list.Count - 1
        Case Keys.Left
          If focusednodecore Is Nothing Then Return
          If focusednodecore.Expanded AndAlso focusednodecore.HasChildren Then focusednodecore.Expanded = False Else target = list.IndexOf(focusednodecore.ParentNode)
        Case Keys.Right
          If focusednodecore IsNot Nothing AndAlso focusednodecore.HasChildren Then focusednodecore.Expanded = True
        Case Keys.Space
          If focusednodecore IsNot Nothing AndAlso OptionsView.ShowCheckBoxes Then togglecheck(focusednodecore)
        Case Keys.F
          If e.Control Then ShowFindPanel()
        Case Else : Return
      End Select
      If target <> index AndAlso list.Count > 0 Then userselect(list(Math.Max(0, Math.Min(list.Count - 1, target))), True)
      e.Handled = True
    End Sub

    Protected Overrides Sub OnGotFocus(e As EventArgs)
      MyBase.OnGotFocus(e)
      Invalidate()
    End Sub

    Protected Overrides Sub OnLostFocus(e As EventArgs)
      MyBase.OnLostFocus(e)
      Invalidate()
    End Sub

#End Region

#Region "Find panel"

    Public ReadOnly Property IsFindPanelVisible As Boolean
      Get
        Return findbox IsNot Nothing AndAlso findbox.Visible
      End Get
    End Property

    Public Sub ShowFindPanel()
      If findbox Is Nothing Then
        findbox = New TextEdit With {.Visible = False}
        findbox.Properties.NullValuePrompt = "Enter text to search..."
        Controls.Add(findbox)
      End If
      findbox.Visible = True
      updatescroll()
      If Visible Then findbox.Focus()
      Invalidate()
    End Sub

    Public Sub HideFindPanel()
      If Not IsFindPanelVisible Then Return
      findbox.Text = ""
      findbox.Visible = False
      Focus()
      Invalidate()
    End Sub

    Private Sub findbox_TextChanged(sender As Object, e As EventArgs) Handles findbox.TextChanged
      findtext = findbox.Text.Trim()
      topindex = 0
      structurechanged()
    End Sub

    Private Sub findbox_KeyDown(sender As Object, e As KeyEventArgs) Handles findbox.KeyDown
      If e.KeyCode = Keys.Escape Then
        HideFindPanel()
      ElseIf e.KeyCode = Keys.Down Then
        Focus()
        If focusednodecore Is Nothing AndAlso getnodes().Count > 0 Then userselect(getnodes()(0), False)
      Else
        Return
      End If
      e.Handled = True
    End Sub

#End Region

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
      structurechanged()
    End Sub
  End Class

End Namespace
