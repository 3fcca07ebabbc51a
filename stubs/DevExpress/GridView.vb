' Stands in for DevExpress (DevExpress.XtraGrid.Views.Grid.GridView): a self-painted view of
' the rows of a DataTable or DataView with sorting, focus, selection, a find panel and in-place
' text editors.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Drawing
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Namespace XtraGrid.Views.Grid

  ''' <summary>
  ''' Row handleof are positions in the shown rows (after the find filter and the sorting);
  ''' Integer.MinValue is no row. Focus and selection follow the data rows, so they survive
  ''' sorting and added rows. Without OptionsSelection.MultiSelect the selection is the focused
  ''' row.
  ''' </summary>
  Public Class GridView
    Inherits BaseView
    Public Event MouseDown As MouseEventHandler
    Public Event MouseUp As MouseEventHandler
    Public Event MouseMove As MouseEventHandler
    Public Event MouseLeave As EventHandler
    Public Event Click As EventHandler
    Public Event DoubleClick As EventHandler
    Public Event GotFocus As EventHandler
    Public Event LostFocus As EventHandler
    Public Event KeyDown As KeyEventHandler
    Public Event Layout As EventHandler
    Public Event CustomDrawCell(sender As Object, e As RowCellCustomDrawEventArgs)
    Public Event CustomDrawColumnHeader(sender As Object, e As ColumnHeaderCustomDrawEventArgs)
    Public Event SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
    Public Event FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs)
    Public Event RowClick(sender As Object, e As RowClickEventArgs)
    Public Event RowCellClick(sender As Object, e As RowCellClickEventArgs)
    Public Event PopupMenuShowing(sender As Object, e As PopupMenuShowingEventArgs)
    Public Event ShowingEditor(sender As Object, e As CancelEventArgs)
    Public Event ShownEditor(sender As Object, e As EventArgs)
    Public Event ValidatingEditor(sender As Object, e As BaseContainerValidateEditorEventArgs)
    Public Event EndSorting(sender As Object, e As EventArgs)

    Public ReadOnly Property Columns As GridColumnCollection
    Public ReadOnly Property Appearance As New GridViewAppearances
    Public ReadOnly Property OptionsView As New GridOptionsView
    Public ReadOnly Property OptionsSelection As New GridOptionsSelection
    Public ReadOnly Property OptionsBehavior As New GridOptionsBehavior
    Public ReadOnly Property OptionsCustomization As New GridOptionsCustomization
    Public ReadOnly Property OptionsFind As New GridOptionsFind
    Public Property FocusRectStyle As DrawFocusRectStyle
    Public Property RowHeight As Integer = -1
    Public Property ColumnPanelRowHeight As Integer = -1
    Public Property FixedLineWidth As Integer = 2
    Public Property UserCellPadding As Padding

    Private defaults As New GridViewAppearances
    Friend boundtable As DataTable
    Private WithEvents boundview As DataView
    Private rows As New List(Of DataRow)
    Private handleof As New Dictionary(Of DataRow, Integer)
    Private rowsdirty As Boolean = True
    Private datalock As Integer
    Private focusedrow As DataRow
    Private lasthandle As Integer = Integer.MinValue
    Private focusedcolumncore As GridColumn
    Private selected As New List(Of DataRow)
    Private selectionlock As Integer
    Private selectionsnapshot As New HashSet(Of DataRow)
    Private batchcontroller As Integer = Integer.MinValue
    Private anchor As Integer
    Private topindex As Integer
    Private WithEvents scrollbar As VScrollBar
    Private WithEvents findbox As TextEdit
    Private findtext As String = ""
    Private editor As TextEdit
    Private editrow As DataRow
    Private editcolumn As GridColumn
    Private closingeditor As Boolean
    Private WithEvents edittimer As New Timer
    Private downhit As GridHitInfo
    ' Layout, recomputed by calclayout.
    Private findrect, headerrect, rowsrect As Rectangle
    Private shown As New List(Of GridColumn)
    Private colleft As New List(Of Integer)
    Private colwidth As New List(Of Integer)

    Public Sub New()
      Columns = New GridColumnCollection(Me)
      defaults.Row.BackColor = SystemColors.Window
      defaults.Row.ForeColor = SystemColors.WindowText
      defaults.Empty.BackColor = SystemColors.Window
      defaults.SelectedRow.BackColor = SystemColors.Highlight
      defaults.SelectedRow.ForeColor = SystemColors.HighlightText
      defaults.FocusedRow.BackColor = SystemColors.Highlight
      defaults.FocusedRow.ForeColor = SystemColors.HighlightText
      defaults.HideSelectionRow.BackColor = SystemColors.ControlDark
      defaults.HideSelectionRow.ForeColor = SystemColors.HighlightText
      defaults.HeaderPanel.BackColor = SystemColors.Control
      defaults.HeaderPanel.ForeColor = SystemColors.ControlText
      defaults.FixedLine.BackColor = SystemColors.ControlDark
    End Sub

    ''' <summary>
    ''' The appearances in use: the set ones over the defaults.
    ''' </summary>
    Public ReadOnly Property PaintAppearance As GridViewAppearances
      Get
        Return GridViewAppearances.Combine(Appearance, defaults)
      End Get
    End Property

    Public ReadOnly Property Editable As Boolean
      Get
        Return OptionsBehavior.Editable
      End Get
    End Property

    Public ReadOnly Property ActiveEditor As BaseEdit
      Get
        Return editor
      End Get
    End Property

    Private ReadOnly Property font As Font
      Get
        If Appearance.Row.Options.UseFont Then Return Appearance.Row.Font
        Return If(GridControl Is Nothing, Control.DefaultFont, GridControl.Font)
      End Get
    End Property

    Private ReadOnly Property rowheightcore As Integer
      Get
        Return If(RowHeight > 0, RowHeight, font.Height + 8)
      End Get
    End Property

#Region "Data"

    Friend Sub bind()
      closeeditor(False)
      boundview = Nothing
      boundtable = Nothing
      Dim source As Object = GridControl?.DataSource
      If TypeOf source Is DataView Then
        boundview = DirectCast(source, DataView)
      ElseIf TypeOf source Is DataTable Then
        boundview = New DataView(DirectCast(source, DataTable))
      End If
      boundtable = boundview?.Table
      focusedrow = Nothing
      lasthandle = Integer.MinValue
      selected.Clear()
      topindex = 0
      rowsdirty = True
      LayoutChanged()
    End Sub

    Private Sub boundview_ListChanged(sender As Object, e As ListChangedEventArgs) Handles boundview.ListChanged
      rowsdirty = True
      If datalock = 0 Then Invalidate()
    End Sub

    ''' <summary>
    ''' Builds the shown rows when the data, the sorting or the find text changed, and moves the
    ''' focus and selection off rows that are gone.
    ''' </summary>
    Private Function getrows() As List(Of DataRow)
      If Not rowsdirty Then Return rows
      rowsdirty = False
      Dim list As New List(Of DataRow)
      If boundview IsNot Nothing Then
        For Each item As DataRowView In boundview
          If findtext = "" OrElse matchesfind(item.Row) Then list.Add(item.Row)
        Next
      End If
      Dim sorted As List(Of GridColumn) = Columns.Where(Function(c) c.sortindexcore >= 0).OrderBy(Function(c) c.sortindexcore).ToList()
      If sorted.Count > 0 Then
        Dim order As New Dictionary(Of DataRow, Integer)
        For i As Integer = 0 To list.Count - 1
          order(list(i)) = i
        Next
        list.Sort(Function(a, b)
                    For Each column As GridColumn In sorted
                      Dim result As Integer = comparevalues(getvalue(a, column), getvalue(b, column))
                      If result <> 0 Then Return If(column.sortordercore = ColumnSortOrder.Descending, -result, result)
                    Next
                    Return order(a).CompareTo(order(b))
                  End Function)
      End If
      rows = list
      handleof.Clear()
      For i As Integer = 0 To rows.Count - 1
        handleof(rows(i)) = i
      Next
      If focusedrow Is Nothing OrElse Not handleof.ContainsKey(focusedrow) Then
        focusedrow = If(rows.Count = 0, Nothing, rows(Math.Max(0, Math.Min(lasthandle, rows.Count - 1))))
        If Not OptionsSelection.MultiSelect Then
          selected.Clear()
          If focusedrow IsNot Nothing Then selected.Add(focusedrow)
        End If
      End If
      lasthandle = If(focusedrow Is Nothing, Integer.MinValue, handleof(focusedrow))
      selected.RemoveAll(Function(r) Not handleof.ContainsKey(r))
      Return rows
    End Function

    Private Shared Function comparevalues(a As Object, b As Object) As Integer
      Dim anull As Boolean = a Is Nothing OrElse IsDBNull(a), bnull As Boolean = b Is Nothing OrElse IsDBNull(b)
      If anull OrElse bnull Then Return If(anull, 0, 1) - If(bnull, 0, 1)
      If a.GetType() Is b.GetType() AndAlso TypeOf a Is IComparable Then Return DirectCast(a, IComparable).CompareTo(b)
      Return String.Compare(Convert.ToString(a), Convert.ToString(b), StringComparison.CurrentCulture)
    End Function

    Private Function getvalue(row As DataRow, column As GridColumn) As Object
      If row Is Nothing OrElse column Is Nothing OrElse column.FieldName = "" OrElse Not row.Table.Columns.Contains(column.FieldName) Then Return Nothing
      If row.RowState = DataRowState.Detached OrElse row.RowState = DataRowState.Deleted Then Return Nothing
      Return row(column.FieldName)
    End Function

    Private Function matchesfind(row As DataRow) As Boolean
      For Each column As GridColumn In Columns
        If column.Visible AndAlso column.GetDisplayText(getvalue(row, column)).IndexOf(findtext, StringComparison.CurrentCultureIgnoreCase) >= 0 Then Return True
      Next
      Return False
    End Function

    Public Function GetDataRow(rowhandle As Integer) As DataRow
      Dim list As List(Of DataRow) = getrows()
      Return If(rowhandle >= 0 AndAlso rowhandle < list.Count, list(rowhandle), Nothing)
    End Function

    Public Function GetRowCellValue(rowhandle As Integer, column As GridColumn) As Object
      Return getvalue(GetDataRow(rowhandle), column)
    End Function

    ''' <summary>
    ''' The handle of the first shown row whose field holds the value, or Integer.MinValue.
    ''' </summary>
    Public Function LocateByValue(fieldname As String, value As Object) As Integer
      Dim list As List(Of DataRow) = getrows()
      For i As Integer = 0 To list.Count - 1
        Dim cell As Object = list(i)(fieldname)
        If Equals(cell, value) Then Return i
        If value IsNot Nothing AndAlso cell IsNot Nothing AndAlso Not IsDBNull(cell) Then
          Try
            If Equals(cell, Convert.ChangeType(value, cell.GetType())) Then Return i
          Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException
          End Try
        End If
      Next
      Return Integer.MinValue
    End Function

    ''' <summary>
    ''' Until the matching EndDataUpdate, data changes do not repaint the view.
    ''' </summary>
    Public Sub BeginDataUpdate()
      datalock += 1
    End Sub

    Public Sub EndDataUpdate()
      datalock = Math.Max(0, datalock - 1)
      If datalock = 0 Then
        rowsdirty = True
        LayoutChanged()
      End If
    End Sub

#End Region

#Region "Sorting"

    Friend Sub setsort(column As GridColumn, order As ColumnSortOrder, raiseend As Boolean)
      If order = ColumnSortOrder.None Then
        If column.sortindexcore >= 0 Then
          For Each other As GridColumn In Columns
            If other.sortindexcore > column.sortindexcore Then other.sortindexcore -= 1
          Next
        End If
        column.sortindexcore = -1
      ElseIf column.sortindexcore < 0 Then
        column.sortindexcore = Columns.Where(Function(c) c.sortindexcore >= 0).Count()
      End If
      column.sortordercore = order
      rowsdirty = True
      Invalidate()
      If raiseend Then RaiseEvent EndSorting(Me, EventArgs.Empty)
    End Sub

    Public Sub ClearSorting()
      For Each column As GridColumn In Columns
        column.sortindexcore = -1
        column.sortordercore = ColumnSortOrder.None
      Next
      rowsdirty = True
      Invalidate()
      RaiseEvent EndSorting(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' A header click sorts by that column alone, reversing the order when it is already the
    ''' only sorted column; Ctrl-click removes the column from the sorting.
    ''' </summary>
    Private Sub sortclick(column As GridColumn)
      If Not OptionsCustomization.AllowSort OrElse Not column.OptionsColumn.AllowSort Then Return
      ' Only Ctrl-click and a plain click are told apart here. A Shift-click, which in DevExpress
      ' adds the column to the existing sort, acts as a plain click and sorts by this column
      ' alone.
      If (Control.ModifierKeys And Keys.Control) = Keys.Control Then
        setsort(column, ColumnSortOrder.None, True)
        Return
      End If
      Dim order As ColumnSortOrder = If(column.SortOrder = ColumnSortOrder.Ascending AndAlso column.sortindexcore = 0, ColumnSortOrder.Descending, ColumnSortOrder.Ascending)
      For Each other As GridColumn In Columns
        If other IsNot column Then
          other.sortindexcore = -1
          other.sortordercore = ColumnSortOrder.None
        End If
      Next
      column.sortindexcore = -1
      setsort(column, order, True)
    End Sub

#End Region

#Region "Focus and selection"

    Public Property FocusedRowHandle As Integer
      Get
        getrows()
        Return If(focusedrow Is Nothing, Integer.MinValue, handleof(focusedrow))
      End Get
      Set(value As Integer)
        Dim row As DataRow = GetDataRow(value)
        If row Is focusedrow Then Return
        Dim previous As Integer = FocusedRowHandle
        closeeditor(True)
        focusedrow = row
        lasthandle = If(row Is Nothing, Integer.MinValue, value)
        If Not OptionsSelection.MultiSelect Then
          BeginSelection()
          selected.Clear()
          If row IsNot Nothing Then selected.Add(row)
          batchcontroller = lasthandle
          EndSelection()
        End If
        makevisible(value)
        Invalidate()
        RaiseEvent FocusedRowChanged(Me, New FocusedRowChangedEventArgs(previous, lasthandle))
      End Set
    End Property

    Public Property FocusedColumn As GridColumn
      Get
        calclayout()
        If focusedcolumncore IsNot Nothing AndAlso shown.Contains(focusedcolumncore) Then Return focusedcolumncore
        Return shown.FirstOrDefault()
      End Get
      Set(value As GridColumn)
        If value Is focusedcolumncore Then Return
        closeeditor(True)
        focusedcolumncore = value
        Invalidate()
      End Set
    End Property

    Public ReadOnly Property FocusedValue As Object
      Get
        Return getvalue(GetDataRow(FocusedRowHandle), FocusedColumn)
      End Get
    End Property

    Private Sub notifyselection(action As CollectionChangeAction, controller As Integer)
      If selectionlock > 0 Then Return
      Invalidate()
      RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs(action, controller))
    End Sub

    ''' <summary>
    ''' Until the matching EndSelection, selection changes are gathered into one
    ''' SelectionChanged with the Refresh action, raised only if the selection differs.
    ''' </summary>
    Public Sub BeginSelection()
      If selectionlock = 0 Then
        selectionsnapshot = New HashSet(Of DataRow)(selected)
        batchcontroller = Integer.MinValue
      End If
      selectionlock += 1
    End Sub

    Public Sub EndSelection()
      selectionlock = Math.Max(0, selectionlock - 1)
      If selectionlock = 0 AndAlso Not selectionsnapshot.SetEquals(selected) Then notifyselection(CollectionChangeAction.Refresh, batchcontroller)
    End Sub

    Public Function IsRowSelected(rowhandle As Integer) As Boolean
      Dim row As DataRow = GetDataRow(rowhandle)
      Return row IsNot Nothing AndAlso selected.Contains(row)
    End Function

    Public Function GetSelectedRows() As Integer()
      getrows()
      Return selected.Select(Function(r) handleof(r)).OrderBy(Function(h) h).ToArray()
    End Function

    Public Sub SelectRow(rowhandle As Integer)
      Dim row As DataRow = GetDataRow(rowhandle)
      If row Is Nothing OrElse selected.Contains(row) Then Return
      If Not OptionsSelection.MultiSelect Then
        FocusedRowHandle = rowhandle
        Return
      End If
      selected.Add(row)
      notifyselection(CollectionChangeAction.Add, rowhandle)
    End Sub

    Public Sub UnselectRow(rowhandle As Integer)
      Dim row As DataRow = GetDataRow(rowhandle)
      If row Is Nothing OrElse Not OptionsSelection.MultiSelect OrElse Not selected.Remove(row) Then Return
      notifyselection(CollectionChangeAction.Remove, rowhandle)
    End Sub

    Public Sub SelectRange(startrowhandle As Integer, endrowhandle As Integer)
      BeginSelection()
      For h As Integer = Math.Min(startrowhandle, endrowhandle) To Math.Max(startrowhandle, endrowhandle)
        SelectRow(h)
      Next
      batchcontroller = endrowhandle
      EndSelection()
    End Sub

    Public Sub SelectAll()
      SelectRange(0, getrows().Count - 1)
    End Sub

    Public Sub ClearSelection()
      If selected.Count = 0 Then Return
      selected.Clear()
      notifyselection(CollectionChangeAction.Refresh, Integer.MinValue)
    End Sub

    ''' <summary>
    ''' Selection by a click or a key: Ctrl toggles the row, Shift selects from the anchor row,
    ''' otherwise the row becomes the only selected one.
    ''' </summary>
    Private Sub userselect(rowhandle As Integer, keepothers As Boolean)
      If Not OptionsSelection.MultiSelect Then Return
      Dim modifiers As Keys = Control.ModifierKeys
      If (modifiers And Keys.Control) = Keys.Control Then
        If keepothers Then Return
        If IsRowSelected(rowhandle) Then UnselectRow(rowhandle) Else SelectRow(rowhandle)
        anchor = rowhandle
      ElseIf (modifiers And Keys.Shift) = Keys.Shift Then
        BeginSelection()
        selected.Clear()
        SelectRange(anchor, rowhandle)
        batchcontroller = rowhandle
        EndSelection()
      Else
        BeginSelection()
        selected.Clear()
        SelectRow(rowhandle)
        batchcontroller = rowhandle
        EndSelection()
        anchor = rowhandle
      End If
    End Sub

    Private Sub movefocus(rowhandle As Integer)
      Dim count As Integer = getrows().Count
      If count = 0 Then Return
      rowhandle = Math.Max(0, Math.Min(count - 1, rowhandle))
      FocusedRowHandle = rowhandle
      userselect(rowhandle, True)
    End Sub

#End Region

#Region "Layout"

    Private Sub calclayout()
      If GridControl Is Nothing Then Return
      Dim client As Rectangle = GridControl.ClientRectangle
      findrect = If(findbox IsNot Nothing AndAlso findbox.Visible, New Rectangle(0, 0, client.Width, findbox.Height + 8), Rectangle.Empty)
      Dim headerheight As Integer = If(Not OptionsView.ShowColumnHeaders, 0, If(ColumnPanelRowHeight > 0, ColumnPanelRowHeight, font.Height + 10))
      For pass As Integer = 0 To 1
        Dim width As Integer = client.Width - If(scrollbar IsNot Nothing AndAlso scrollbar.Visible, scrollbar.Width, 0)
        headerrect = New Rectangle(0, findrect.Bottom, width, headerheight)
        rowsrect = New Rectangle(0, headerrect.Bottom, width, Math.Max(0, client.Height - headerrect.Bottom))
        Dim needbar As Boolean = getrows().Count > capacity
        If scrollbar Is Nothing AndAlso needbar Then
          scrollbar = New VScrollBar With {.Visible = False}
          GridControl.Controls.Add(scrollbar)
        End If
        If scrollbar Is Nothing OrElse scrollbar.Visible = needbar Then Exit For
        scrollbar.Visible = needbar
      Next
      topindex = Math.Max(0, Math.Min(topindex, getrows().Count - capacity))
      If scrollbar IsNot Nothing AndAlso scrollbar.Visible Then
        scrollbar.SetBounds(client.Width - scrollbar.Width, rowsrect.Top, scrollbar.Width, rowsrect.Height)
        scrollbar.Maximum = Math.Max(0, getrows().Count - 1)
        scrollbar.LargeChange = Math.Max(1, capacity)
        scrollbar.Value = Math.Min(topindex, scrollbar.Maximum)
      End If
      If findbox IsNot Nothing Then findbox.SetBounds(4, 4, Math.Min(300, client.Width - 8), findbox.Height)
      layoutcolumns()
    End Sub

    Private ReadOnly Property capacity As Integer
      Get
        Return Math.Max(1, rowsrect.Height \ rowheightcore)
      End Get
    End Property

    ''' <summary>
    ''' Shown columns fill the width: left-fixed ones first, then by VisibleIndex. Widths are
    ''' scaled, kept within MinWidth and MaxWidth (0 is no limit), FixedWidth ones unscaled.
    ''' </summary>
    Private Sub layoutcolumns()
      ' Columns always stretch or shrink to fill the width, which DevExpress does only while
      ' OptionsView.ColumnAutoWidth is on. This stub has no such option and no horizontal scroll
      ' bar.
      shown = Columns.Where(Function(c) c.Visible).OrderBy(Function(c) If(c.Fixed = FixedStyle.Left, 0, 1)).ThenBy(Function(c) If(c.sortposition < 0, Integer.MaxValue, c.sortposition)).ThenBy(Function(c) c.AbsoluteIndex).ToList()
      colwidth = shown.Select(Function(c) clampwidth(c, c.Width)).ToList()
      Dim flexible As List(Of Integer) = Enumerable.Range(0, shown.Count).Where(Function(i) Not shown(i).OptionsColumn.FixedWidth AndAlso Not (shown(i).MaxWidth > 0 AndAlso shown(i).MaxWidth <= shown(i).MinWidth)).ToList()
      For pass As Integer = 0 To 2
        Dim rest As Integer = headerrect.Width - colwidth.Sum()
        Dim open As List(Of Integer) = flexible.Where(Function(i) If(rest > 0, shown(i).MaxWidth = 0 OrElse colwidth(i) < shown(i).MaxWidth, colwidth(i) > shown(i).MinWidth)).ToList()
        If rest = 0 OrElse open.Count = 0 Then Exit For
        Dim total As Integer = Math.Max(1, open.Sum(Function(i) colwidth(i)))
        For Each i As Integer In open
          colwidth(i) = clampwidth(shown(i), colwidth(i) + CInt(Math.Round(rest * colwidth(i) / total)))
        Next
        Dim last As Integer = open.Last()
        colwidth(last) = clampwidth(shown(last), colwidth(last) + headerrect.Width - colwidth.Sum())
      Next
      colleft = New List(Of Integer)
      Dim x As Integer = 0
      For Each w As Integer In colwidth
        colleft.Add(x)
        x += w
      Next
    End Sub

    Private Shared Function clampwidth(column As GridColumn, width As Integer) As Integer
      If column.MaxWidth > 0 Then width = Math.Min(width, column.MaxWidth)
      Return Math.Max(Math.Max(column.MinWidth, 1), width)
    End Function

    Private Function cellbounds(rowhandle As Integer, index As Integer) As Rectangle
      Return New Rectangle(colleft(index), rowsrect.Y + (rowhandle - topindex) * rowheightcore, colwidth(index), rowheightcore)
    End Function

    Private Function rowbounds(rowhandle As Integer) As Rectangle
      Return New Rectangle(0, rowsrect.Y + (rowhandle - topindex) * rowheightcore, rowsrect.Width, rowheightcore)
    End Function

    Private Function columnat(x As Integer) As GridColumn
      For i As Integer = 0 To shown.Count - 1
        If x >= colleft(i) AndAlso x < colleft(i) + colwidth(i) Then Return shown(i)
      Next
      Return Nothing
    End Function

    Private Sub makevisible(rowhandle As Integer)
      If rowhandle < 0 Then Return
      calclayout()
      If rowhandle < topindex Then
        scrollto(rowhandle)
      ElseIf rowhandle >= topindex + capacity Then
        scrollto(rowhandle - capacity + 1)
      End If
    End Sub

    Private Sub scrollto(index As Integer)
      closeeditor(True)
      topindex = Math.Max(0, Math.Min(index, getrows().Count - capacity))
      Invalidate()
    End Sub

    Friend Sub scrollby(delta As Integer)
      scrollto(topindex + delta)
    End Sub

    Private Sub scrollbar_Scroll(sender As Object, e As ScrollEventArgs) Handles scrollbar.Scroll
      scrollto(e.NewValue)
    End Sub

    Public Overrides Sub LayoutChanged()
      If GridControl Is Nothing Then Return
      calclayout()
      Invalidate()
      RaiseEvent Layout(Me, EventArgs.Empty)
    End Sub

    Public Function GetViewInfo() As GridViewInfo
      calclayout()
      Dim info As New GridViewInfo
      info.ViewRects.Bounds = If(GridControl Is Nothing, Rectangle.Empty, GridControl.ClientRectangle)
      info.ViewRects.FindPanel = findrect
      info.ViewRects.ColumnPanel = headerrect
      info.ViewRects.ColumnPanelActual = headerrect
      info.ViewRects.Rows = rowsrect
      Return info
    End Function

    Public Function CalcHitInfo(x As Integer, y As Integer) As GridHitInfo
      Return CalcHitInfo(New Point(x, y))
    End Function

    Public Function CalcHitInfo(point As Point) As GridHitInfo
      calclayout()
      Dim hit As New GridHitInfo With {.HitPoint = point}
      If findrect.Contains(point) Then
        hit.HitTest = GridHitTest.FindPanel
      ElseIf headerrect.Contains(point) Then
        hit.Column = columnat(point.X)
        hit.HitTest = If(hit.Column Is Nothing, GridHitTest.ColumnPanel, GridHitTest.Column)
      ElseIf rowsrect.Contains(point) Then
        Dim index As Integer = topindex + (point.Y - rowsrect.Y) \ rowheightcore
        If index < getrows().Count Then
          hit.RowHandle = index
          hit.Column = columnat(point.X)
          hit.HitTest = If(hit.Column Is Nothing, GridHitTest.Row, GridHitTest.RowCell)
        Else
          hit.HitTest = GridHitTest.EmptyRow
        End If
      End If
      Return hit
    End Function

    Public Sub RefreshRow(rowhandle As Integer)
      calclayout()
      GridControl?.Invalidate(rowbounds(rowhandle))
    End Sub

    Public Sub RefreshRowCell(rowhandle As Integer, column As GridColumn)
      calclayout()
      Dim index As Integer = shown.IndexOf(column)
      If index >= 0 Then GridControl?.Invalidate(cellbounds(rowhandle, index))
    End Sub

    Public Sub InvalidateColumnHeader(column As GridColumn)
      calclayout()
      Dim index As Integer = shown.IndexOf(column)
      If index < 0 Then
        GridControl?.Invalidate(headerrect)
      Else
        GridControl?.Invalidate(New Rectangle(colleft(index), headerrect.Y, colwidth(index), headerrect.Height))
      End If
    End Sub

#End Region

#Region "Painting"

    Friend Sub draw(g As Graphics)
      calclayout()
      Dim paint As GridViewAppearances = PaintAppearance
      Dim cache As New GraphicsCache(g)
      g.Clear(paint.Empty.BackColor)
      If Not findrect.IsEmpty Then cache.FillRectangle(paint.HeaderPanel.BackColor, findrect)
      If headerrect.Height > 0 Then
        For i As Integer = 0 To shown.Count
          Dim info As New GridColumnInfoArgs
          If i < shown.Count Then
            Dim column As GridColumn = shown(i)
            info.Column = column
            info.Caption = column.Caption
            info.Bounds = New Rectangle(colleft(i), headerrect.Y, colwidth(i), headerrect.Height)
            info.CaptionRect = Rectangle.Inflate(info.Bounds, -4, 0)
            If column.sortindexcore >= 0 Then
              Dim glyph As New SortGlyphPainter With {.Descending = column.sortordercore = ColumnSortOrder.Descending, .Color = paint.HeaderPanel.ForeColor}
              info.CaptionRect = New Rectangle(info.CaptionRect.X, info.CaptionRect.Y, Math.Max(0, info.CaptionRect.Width - 16), info.CaptionRect.Height)
              info.InnerElements.Add(New DrawElementInfo(glyph, New ObjectInfoArgs With {.Bounds = New Rectangle(info.CaptionRect.Right, info.Bounds.Y, 16, info.Bounds.Height)}))
            End If
          Else
            Dim right As Integer = If(shown.Count = 0, 0, colleft.Last() + colwidth.Last())
            If right >= headerrect.Right Then Exit For
            info.Bounds = New Rectangle(right, headerrect.Y, headerrect.Right - right, headerrect.Height)
            info.CaptionRect = info.Bounds
          End If
          Dim e As New ColumnHeaderCustomDrawEventArgs(cache, info, AppearanceObject.Combine(info.Column?.AppearanceHeader, paint.HeaderPanel), AddressOf drawheader)
          RaiseEvent CustomDrawColumnHeader(Me, e)
          If Not e.Handled Then drawheader(e)
        Next
      End If
      Dim list As List(Of DataRow) = getrows()
      Dim hasfocus As Boolean = GridControl.ContainsFocus
      Dim horzlines As Boolean = OptionsView.ShowHorizontalLines <> DefaultBoolean.False
      Dim vertlines As Boolean = OptionsView.ShowVerticalLines <> DefaultBoolean.False
      Dim linecolor As Color = If(paint.HorzLine.Options.UseBackColor, paint.HorzLine.BackColor, ControlPaint.Dark(paint.Row.BackColor, 0.05F))
      Dim vertcolor As Color = If(paint.VertLine.Options.UseBackColor, paint.VertLine.BackColor, linecolor)
      Dim focuscolumn As GridColumn = FocusedColumn
      g.SetClip(rowsrect)
      For h As Integer = topindex To Math.Min(list.Count - 1, topindex + capacity)
        Dim rowselected As Boolean = selected.Contains(list(h))
        Dim rowfocused As Boolean = list(h) Is focusedrow
        Dim selection As AppearanceObject = Nothing
        If rowselected Then
          selection = If(Not hasfocus AndAlso OptionsSelection.EnableAppearanceHideSelection, paint.HideSelectionRow, If(rowfocused AndAlso hasfocus, paint.FocusedRow, paint.SelectedRow))
        End If
        Dim evenrow As AppearanceObject = If(OptionsView.EnableAppearanceEvenRow AndAlso h Mod 2 = 1, Appearance.EvenRow, Nothing)
        For i As Integer = 0 To shown.Count - 1
          Dim column As GridColumn = shown(i)
          Dim focuscell As AppearanceObject = If(OptionsSelection.EnableAppearanceFocusedCell AndAlso rowfocused AndAlso hasfocus AndAlso column Is focuscolumn, Appearance.FocusedCell, Nothing)
          Dim look As AppearanceObject = AppearanceObject.Combine(focuscell, selection, column.AppearanceCell, evenrow, paint.Row)
          If Not look.Options.UseFont Then look.Font = font
          Dim value As Object = getvalue(list(h), column)
          Dim e As New RowCellCustomDrawEventArgs(cache, cellbounds(h, i), look, h, column, value, column.GetDisplayText(value), AddressOf drawcell)
          RaiseEvent CustomDrawCell(Me, e)
          If Not e.Handled Then drawcell(e)
          If vertlines AndAlso i < shown.Count - 1 Then
            Using pen As New Pen(vertcolor)
              g.DrawLine(pen, e.Bounds.Right - 1, e.Bounds.Top, e.Bounds.Right - 1, e.Bounds.Bottom - 1)
            End Using
          End If
        Next
        Dim r As Rectangle = rowbounds(h)
        If horzlines Then
          Using pen As New Pen(linecolor)
            g.DrawLine(pen, r.Left, r.Bottom - 1, r.Right, r.Bottom - 1)
          End Using
        End If
        If rowfocused AndAlso hasfocus AndAlso FocusRectStyle <> DrawFocusRectStyle.None AndAlso shown.Count > 0 Then
          Dim index As Integer = Math.Max(0, shown.IndexOf(focuscolumn))
          ControlPaint.DrawFocusRectangle(g, If(FocusRectStyle = DrawFocusRectStyle.RowFocus, r, cellbounds(h, index)))
        End If
      Next
      g.ResetClip()
      Dim fixedcount As Integer = shown.Where(Function(c) c.Fixed = FixedStyle.Left).Count()
      If fixedcount > 0 AndAlso fixedcount < shown.Count Then
        cache.FillRectangle(paint.FixedLine.BackColor, New Rectangle(colleft(fixedcount) - FixedLineWidth, headerrect.Y, FixedLineWidth, rowsrect.Bottom - headerrect.Y))
      End If
    End Sub

    Private Sub drawheader(args As CustomDrawEventArgs)
      Dim e As ColumnHeaderCustomDrawEventArgs = DirectCast(args, ColumnHeaderCustomDrawEventArgs)
      e.Cache.FillRectangle(e.Appearance.BackColor, e.Bounds)
      Using pen As New Pen(ControlPaint.Dark(e.Appearance.BackColor, 0.1F))
        e.Graphics.DrawLine(pen, e.Bounds.Right - 1, e.Bounds.Top, e.Bounds.Right - 1, e.Bounds.Bottom - 1)
        e.Graphics.DrawLine(pen, e.Bounds.Left, e.Bounds.Bottom - 1, e.Bounds.Right - 1, e.Bounds.Bottom - 1)
      End Using
      e.Appearance.DrawString(e.Cache, e.Info.Caption, e.Info.CaptionRect)
      For Each element As DrawElementInfo In e.Info.InnerElements
        If element.Visible Then ObjectPainter.DrawObject(e.Cache, element.ElementPainter, element.ElementInfo)
      Next
    End Sub

    Private Sub drawcell(args As CustomDrawEventArgs)
      Dim e As RowCellCustomDrawEventArgs = DirectCast(args, RowCellCustomDrawEventArgs)
      e.Cache.FillRectangle(e.Appearance.BackColor, e.Bounds)
      Dim padding As Padding = If(UserCellPadding = Padding.Empty, New Padding(3, 0, 3, 0), UserCellPadding)
      Dim r As New Rectangle(e.Bounds.X + padding.Left, e.Bounds.Y + padding.Top, e.Bounds.Width - padding.Horizontal, e.Bounds.Height - padding.Vertical)
      e.Appearance.DrawString(e.Cache, e.DisplayText, r)
    End Sub

#End Region

#Region "Mouse and keyboard"

    Friend Sub passevent(name As String, e As EventArgs)
      Select Case name
        Case "MouseLeave" : RaiseEvent MouseLeave(Me, e)
        Case "Click" : RaiseEvent Click(Me, e)
        Case "DoubleClick" : RaiseEvent DoubleClick(Me, e)
        Case "GotFocus" : RaiseEvent GotFocus(Me, e)
        Case "LostFocus" : RaiseEvent LostFocus(Me, e)
      End Select
    End Sub

    Friend Sub domousedown(e As MouseEventArgs)
      Dim args As DXMouseEventArgs = DXMouseEventArgs.GetMouseArgs(e)
      RaiseEvent MouseDown(Me, args)
      If args.Handled Then Return
      closeeditor(True)
      If Not GridControl.Focused Then GridControl.Focus()
      Dim hit As GridHitInfo = CalcHitInfo(e.Location)
      downhit = hit
      If hit.InRow Then
        If hit.Column IsNot Nothing Then FocusedColumn = hit.Column
        FocusedRowHandle = hit.RowHandle
        If e.Button = MouseButtons.Left OrElse Not IsRowSelected(hit.RowHandle) Then userselect(hit.RowHandle, False)
        If e.Button = MouseButtons.Left AndAlso OptionsBehavior.EditorShowMode = EditorShowMode.MouseDown Then showeditor()
      ElseIf hit.InColumn AndAlso e.Button = MouseButtons.Left Then
        sortclick(hit.Column)
      End If
    End Sub

    Friend Sub domousemove(e As MouseEventArgs)
      RaiseEvent MouseMove(Me, e)
    End Sub

    Friend Sub domouseup(e As MouseEventArgs)
      RaiseEvent MouseUp(Me, e)
      Dim hit As GridHitInfo = CalcHitInfo(e.Location)
      Dim down As GridHitInfo = downhit
      downhit = Nothing
      If down Is Nothing Then Return
      If hit.InRow AndAlso down.InRow AndAlso hit.RowHandle = down.RowHandle Then
        If hit.InRowCell Then RaiseEvent RowCellClick(Me, New RowCellClickEventArgs(e, hit.RowHandle, hit.Column, GetRowCellValue(hit.RowHandle, hit.Column)))
        RaiseEvent RowClick(Me, New RowClickEventArgs(e, hit))
        If e.Button = MouseButtons.Left AndAlso hit.InRowCell AndAlso hit.Column Is down.Column Then
          If OptionsBehavior.EditorShowMode = EditorShowMode.MouseUp Then
            showeditor()
          ElseIf OptionsBehavior.EditorShowMode <> EditorShowMode.MouseDown Then
            ' A click opens the editor once the double-click time has passed.
            edittimer.Stop()
            edittimer.Interval = SystemInformation.DoubleClickTime
            edittimer.Start()
          End If
        End If
      End If
      If e.Button = MouseButtons.Right Then
        Dim menu As ContextMenuStrip = If(hit.InColumn, headermenu(hit.Column), Nothing)
        Dim args As New PopupMenuShowingEventArgs(If(hit.InColumnPanel, GridMenuType.Column, If(hit.InRow, GridMenuType.Row, GridMenuType.User)), hit, menu)
        RaiseEvent PopupMenuShowing(Me, args)
        If args.Allow AndAlso args.Menu IsNot Nothing Then args.Menu.Show(GridControl, e.Location)
      End If
    End Sub

    ''' <summary>
    ''' The menu holds only sorting and find-panel items, while the DevExpress column header menu
    ''' also offers grouping, the column chooser and best fit.
    ''' </summary>
    Private Function headermenu(column As GridColumn) As ContextMenuStrip
      Dim menu As New ContextMenuStrip
      If OptionsCustomization.AllowSort AndAlso column.OptionsColumn.AllowSort Then
        menu.Items.Add("Sort Ascending", Nothing, Sub() sortmenu(column, ColumnSortOrder.Ascending))
        menu.Items.Add("Sort Descending", Nothing, Sub() sortmenu(column, ColumnSortOrder.Descending))
        menu.Items.Add("Clear Sorting", Nothing, Sub() ClearSorting())
      End If
      menu.Items.Add(If(IsFindPanelVisible, "Hide Find Panel", "Show Find Panel"), Nothing, Sub() If IsFindPanelVisible Then HideFindPanel() Else ShowFindPanel())
      Return menu
    End Function

    Private Sub sortmenu(column As GridColumn, order As ColumnSortOrder)
      For Each other As GridColumn In Columns
        other.sortindexcore = -1
        other.sortordercore = ColumnSortOrder.None
      Next
      setsort(column, order, True)
    End Sub

    Friend Sub dokeydown(e As KeyEventArgs)
      RaiseEvent KeyDown(Me, e)
      If e.Handled Then Return
      Dim handle As Integer = FocusedRowHandle
      Select Case e.KeyCode
        Case Keys.Up : movefocus(handle - 1)
        Case Keys.Down : movefocus(If(handle < 0, 0, handle + 1))
        Case Keys.PageUp : movefocus(handle - capacity)
        Case Keys.PageDown : movefocus(handle + capacity)
        ' Home and End without Ctrl do nothing here, while in DevExpress they move the focus to
        ' the first or last cell of the row.
        Case Keys.Home : If e.Control Then movefocus(0)
        Case Keys.End : If e.Control Then movefocus(getrows().Count - 1)
        Case Keys.Left, Keys.Right : movecolumn(If(e.KeyCode = Keys.Left, -1, 1))
        Case Keys.Enter, Keys.F2 : showeditor()
        Case Keys.A : If e.Control AndAlso OptionsSelection.MultiSelect Then SelectAll()
        Case Keys.F : If e.Control Then ShowFindPanel()
        Case Else : Return
      End Select
      e.Handled = True
    End Sub

    Private Sub movecolumn(delta As Integer)
      Dim index As Integer = shown.IndexOf(FocusedColumn) + delta
      If index >= 0 AndAlso index < shown.Count Then FocusedColumn = shown(index)
    End Sub

#End Region

#Region "Editor"

    Private Sub edittimer_Tick(sender As Object, e As EventArgs) Handles edittimer.Tick
      edittimer.Stop()
      showeditor()
    End Sub

    ''' <summary>
    ''' Opens a text editor over the focused cell when the view and column allow editing and no
    ''' ShowingEditor handler cancels. With a read-only view or column the editor only shows
    ''' the text.
    ''' </summary>
    Public Sub ShowEditor()
      Dim column As GridColumn = FocusedColumn
      Dim row As DataRow = GetDataRow(FocusedRowHandle)
      If editor IsNot Nothing OrElse Not Editable OrElse column Is Nothing OrElse row Is Nothing OrElse Not column.OptionsColumn.AllowEdit Then Return
      Dim cancel As New CancelEventArgs
      RaiseEvent ShowingEditor(Me, cancel)
      If cancel.Cancel Then Return
      makevisible(FocusedRowHandle)
      Dim value As Object = getvalue(row, column)
      Dim bounds As Rectangle = cellbounds(FocusedRowHandle, shown.IndexOf(column))
      ' Every column gets a plain TextEdit here, which takes only MaxLength from a
      ' RepositoryItemTextEdit. DevExpress builds the editor from the column's repository item,
      ' such as a check box or a combo box.
      editor = New TextEdit With {.BorderStyle = BorderStyles.NoBorder, .Font = font, .Bounds = bounds}
      Dim textitem As RepositoryItemTextEdit = TryCast(column.RealColumnEdit, RepositoryItemTextEdit)
      If textitem IsNot Nothing Then editor.Properties.MaxLength = textitem.MaxLength
      editor.Properties.ReadOnly = OptionsBehavior.ReadOnly OrElse column.OptionsColumn.ReadOnly
      editor.EditValue = value
      editor.OldEditValue = value
      editrow = row
      editcolumn = column
      GridControl.Controls.Add(editor)
      editor.BringToFront()
      editor.Focus()
      editor.SelectAll()
      AddHandler editor.KeyDown, AddressOf editorkeydown
      AddHandler editor.Leave, Sub() closeeditor(True, True)
      RaiseEvent ShownEditor(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Closes the editor; with save, a changed value passes ValidatingEditor and, if valid, is
    ''' written to the data row. The grid takes the focus back unless the focus is leaving.
    ''' </summary>
    Private Sub closeeditor(save As Boolean, Optional leaving As Boolean = False)
      edittimer.Stop()
      If editor Is Nothing OrElse closingeditor Then Return
      closingeditor = True
      Try
        If save AndAlso Not editor.ReadOnly AndAlso Not Equals(Convert.ToString(editor.EditValue), Convert.ToString(editor.OldEditValue)) Then
          Dim e As New BaseContainerValidateEditorEventArgs(editor.EditValue)
          RaiseEvent ValidatingEditor(Me, e)
          ' An invalid value is dropped and the editor still closes in this stub, while DevExpress
          ' by default keeps the editor open and shows the error text.
          If e.Valid Then writevalue(editrow, editcolumn, e.Value)
        End If
        Dim hadfocus As Boolean = editor.ContainsFocus
        Dim old As TextEdit = editor
        editor = Nothing
        GridControl.Controls.Remove(old)
        old.Dispose()
        If hadfocus AndAlso Not leaving Then GridControl.Focus()
        Invalidate()
      Finally
        closingeditor = False
      End Try
    End Sub

    Private Shared Sub writevalue(row As DataRow, column As GridColumn, value As Object)
      If row.RowState = DataRowState.Detached OrElse row.RowState = DataRowState.Deleted OrElse Not row.Table.Columns.Contains(column.FieldName) Then Return
      Dim type As Type = row.Table.Columns(column.FieldName).DataType
      Try
        row(column.FieldName) = If(value Is Nothing OrElse (TypeOf value Is String AndAlso CStr(value) = "" AndAlso type IsNot GetType(String)), DBNull.Value, Convert.ChangeType(value, type))
      Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException OrElse TypeOf ex Is ArgumentException
      End Try
    End Sub

    ''' <summary>
    ''' Enter keeps and Escape drops the edit; Up, Down and Tab move on. Left and Right stay in
    ''' the editor while the caret can move, or when a QueryProcessKey handler keeps them.
    ''' </summary>
    Private Sub editorkeydown(sender As Object, e As KeyEventArgs)
      Dim box As TextBox = DirectCast(sender, TextEdit).MaskBox
      Select Case e.KeyCode
        Case Keys.Enter : closeeditor(True)
        Case Keys.Escape : closeeditor(False)
        Case Keys.Up, Keys.Down
          closeeditor(True)
          movefocus(FocusedRowHandle + If(e.KeyCode = Keys.Up, -1, 1))
        Case Keys.Tab
          closeeditor(True)
          movecolumn(If(e.Shift, -1, 1))
        Case Keys.Left, Keys.Right
          Dim caretmoves As Boolean = If(e.KeyCode = Keys.Left, box.SelectionStart > 0, box.SelectionStart < box.TextLength)
          If editcolumn.RealColumnEdit.IsNeededKey(e.KeyData, caretmoves) Then Return
          closeeditor(True)
          movecolumn(If(e.KeyCode = Keys.Left, -1, 1))
        Case Else : Return
      End Select
      e.Handled = True
      e.SuppressKeyPress = True
    End Sub

#End Region

#Region "Find panel"

    Public ReadOnly Property IsFindPanelVisible As Boolean
      Get
        Return findbox IsNot Nothing AndAlso findbox.Visible
      End Get
    End Property

    ''' <summary>
    ''' Shows a search box above the headers; only rows with the typed text in a shown column
    ''' stay. Hiding the panel clears the text.
    ''' </summary>
    Public Sub ShowFindPanel()
      If GridControl Is Nothing Then Return
      If findbox Is Nothing Then
        findbox = New TextEdit With {.Visible = False}
        findbox.Properties.NullValuePrompt = "Enter text to search..."
        GridControl.Controls.Add(findbox)
      End If
      findbox.Visible = True
      findbox.Focus()
      LayoutChanged()
    End Sub

    Public Sub HideFindPanel()
      If Not IsFindPanelVisible Then Return
      findbox.Text = ""
      findbox.Visible = False
      GridControl.Focus()
      LayoutChanged()
    End Sub

    Private Sub findbox_TextChanged(sender As Object, e As EventArgs) Handles findbox.TextChanged
      findtext = findbox.Text.Trim()
      rowsdirty = True
      topindex = 0
      LayoutChanged()
    End Sub

    Private Sub findbox_KeyDown(sender As Object, e As KeyEventArgs) Handles findbox.KeyDown
      If e.KeyCode = Keys.Escape Then
        HideFindPanel()
      ElseIf e.KeyCode = Keys.Down Then
        GridControl.Focus()
      Else
        Return
      End If
      e.Handled = True
    End Sub

#End Region

  End Class

End Namespace
