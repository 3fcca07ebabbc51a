' Wraps a DevExpress GridView whose rows are typed DataRows: it restyles the view once in the
' constructor, paints cells and headers, and keeps selection consistent. In multi-select mode,
' MouseDown records the start row and whether the drag adds or removes rows, MouseMove re-applies
' that to the range under the pointer, and MouseUp ends the drag; startrow and currentrow carry
' the drag between the three handlers. In single-select mode the view's SelectionChanged handler
' trims the selection back to one row. The updatingselection flag keeps programmatic selection
' calls from re-entering that handler.
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Public Class cGridHelper(Of rowtype As DataRow)

  Public Event SelectionChanged()

  Private WithEvents gridviewcore As GridView
  Private multiselectcore As Boolean
  ''' <summary>
  ''' Row handle where the current drag began; -1 means no drag is in progress, and MouseMove does
  ''' nothing then.
  ''' </summary>
  Private startrow As Integer = -1
  Private currentrow As Integer = -1
  ''' <summary>
  ''' True when the drag selects the rows it covers, False when it unselects them.
  ''' </summary>
  Private currentoperation As Boolean
  ''' <summary>
  ''' Set around ClearSelection and SelectRow calls made here, so gridview_SelectionChanged ignores
  ''' the events those calls raise.
  ''' </summary>
  Private updatingselection As Boolean

  Public Sub New(ByVal view As GridView, ByVal multiselect As Boolean)
    Me.gridviewcore = view
    Me.multiselectcore = multiselect

    view.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
    view.OptionsView.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.False
    view.OptionsView.EnableAppearanceEvenRow = True
    view.Appearance.EvenRow.BackColor = atsskin.Skin.KNOWNCOLORS.SKINFACEPRESSCOLOR

    ' Only positive limits are scaled, so a zero limit stays zero; with a factor of 1.5, a
    ' MinWidth of 20 becomes 30.
    For i = 0 To view.Columns.Count - 1
      If view.Columns(i).MinWidth > 0 Then
        view.Columns(i).MinWidth = view.Columns(i).MinWidth * atsskin.Skin.monitordpixfactor
      End If
      If view.Columns(i).MaxWidth > 0 Then
        view.Columns(i).MaxWidth = view.Columns(i).MaxWidth * atsskin.Skin.monitordpixfactor
      End If
    Next
  End Sub

  Public Sub Repaint()
    gridviewcore.Invalidate()
    gridviewcore.LayoutChanged()
  End Sub

  ''' <summary>
  ''' GetSelectedRows gives an empty array when nothing is selected, and UBound of that is -1, so
  ''' the result is Nothing; otherwise it is the row of the first handle.
  ''' </summary>
  Public Function GetSingleSelectedRow() As rowtype
    Dim rowhandles = gridviewcore.GetSelectedRows
    If UBound(rowhandles) = -1 Then
      Return Nothing
    End If

    Return gridviewcore.GetDataRow(rowhandles(0))
  End Function


  ''' <summary>
  ''' One entry per selected handle, in the order GetSelectedRows returns them; the array is empty
  ''' when nothing is selected.
  ''' </summary>
  Public Function GetAllSelectedRows() As rowtype()
    Dim result As New List(Of rowtype)
    Dim row As DataRow
    Dim rowhandles() As Integer = gridviewcore.GetSelectedRows

    For i = 0 To UBound(rowhandles)
      row = gridviewcore.GetDataRow(rowhandles(i))
      result.Add(row)
    Next

    Return result.ToArray
  End Function

  ''' <summary>
  ''' Only a cell in the focused row, while the find panel is shown and that row is selected, gets
  ''' the selected-row back and fore colors; every other cell keeps its appearance.
  ''' </summary>
  Public Sub FixDrawCell(ByVal e As RowCellCustomDrawEventArgs)
    Dim view As GridView = gridviewcore
    Dim drawcolor As Color

    If Not view.IsFindPanelVisible Then
      Exit Sub
    End If
    If Not view.FocusedRowHandle = e.RowHandle Then
      Exit Sub
    End If
    If Not view.IsRowSelected(e.RowHandle) Then
      Exit Sub
    End If

    drawcolor = view.PaintAppearance.SelectedRow.BackColor
    e.Appearance.BackColor = drawcolor

    drawcolor = view.PaintAppearance.SelectedRow.ForeColor
    e.Appearance.ForeColor = drawcolor
  End Sub

  Private Sub gridview_CustomDrawCell(ByVal sender As Object, ByVal e As RowCellCustomDrawEventArgs) Handles gridviewcore.CustomDrawCell
    FixDrawCell(e)
  End Sub

  Private Sub gridview_CustomDrawColumnHeader(ByVal sender As Object, ByVal e As ColumnHeaderCustomDrawEventArgs) Handles gridviewcore.CustomDrawColumnHeader
    ' Headers without a column are left to default drawing because Handled stays False.
    If e.Column Is Nothing Then
      Return
    End If

    e.Cache.FillRectangle(atsskin.Skin.skinfacecheckbrush, e.Bounds)

    ' The separator is one pixel times the DPI factor wide and sits just left of the header; with
    ' a factor of 2 it is 2 pixels wide, starting at X minus 2.
    Dim sepbounds As New Rectangle(e.Bounds.X - CInt(1 * atsskin.Skin.monitordpixfactor), e.Bounds.Y, 1 * atsskin.Skin.monitordpixfactor, e.Bounds.Height)
    e.Cache.FillRectangle(atsskin.Skin.skinfacedarkbrush, sepbounds)
    e.Appearance.DrawString(e.Cache, e.Info.Caption, e.Info.CaptionRect)

    ' Inner elements such as sort or filter glyphs must be drawn here, because Handled = True
    ' suppresses all default header painting.
    For Each elementinfo As DevExpress.Utils.Drawing.DrawElementInfo In e.Info.InnerElements
      If elementinfo.Visible Then
        DevExpress.Utils.Drawing.ObjectPainter.DrawObject(e.Cache, elementinfo.ElementPainter, elementinfo.ElementInfo)
      End If
    Next
    e.Handled = True
  End Sub

  Private Sub gridview_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gridviewcore.MouseDown
    If Not multiselectcore Then
      Exit Sub
    End If

    startrow = getrowat(e.X, e.Y)
    currentrow = startrow
    If currentrow = -1 Then
      Exit Sub
    End If

    Dim wasselected = gridviewcore.IsRowSelected(currentrow)
    Dim modifiers As Keys = System.Windows.Forms.Control.ModifierKeys
    Dim ctrldown As Boolean = (modifiers And Keys.Control) = Keys.Control
    Dim shiftdown As Boolean = (modifiers And Keys.Shift) = Keys.Shift

    ' A plain click on a row that is already selected narrows the selection to that row; the event
    ' is raised by hand because updatingselection hides the view's own events.
    If wasselected AndAlso Not ctrldown AndAlso Not shiftdown Then
      updatingselection = True
      gridviewcore.ClearSelection()
      gridviewcore.SelectRow(currentrow)
      updatingselection = False
      RaiseEvent SelectionChanged()
    End If

    ' With Ctrl or Shift, the drag selects if the clicked row is unselected at this point and
    ' unselects if it is selected; without them it always selects.
    If ctrldown OrElse shiftdown Then
      ' we are adding
      currentoperation = Not gridviewcore.IsRowSelected(currentrow)
    Else
      currentoperation = True
    End If
  End Sub

  Private Sub gridview_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gridviewcore.MouseMove
    If startrow = -1 Then
      Exit Sub
    End If

    Dim row As Integer = getrowat(e.X, e.Y)
    ' Work is done only when the pointer enters a different data row.
    If row = -1 OrElse row = currentrow Then
      Exit Sub
    End If

    currentrow = row

    gridviewcore.BeginSelection()

    If currentoperation Then
      ' For example, starting at row 3 and moving to row 7 selects rows 3 through 7.
      gridviewcore.SelectRange(startrow, currentrow)
    Else
      ' The step follows the drag direction, so the loop runs even when dragging upward; from 7 to
      ' 4, sign is -1 and rows 7, 6, 5 and 4 are unselected.
      Dim sign As Integer
      If (currentrow >= startrow) Then
        sign = 1
      Else
        sign = -1
      End If

      For i = startrow To currentrow Step sign
        gridviewcore.UnselectRow(i)
      Next
    End If
    gridviewcore.EndSelection()
  End Sub

  Private Sub gridview_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gridviewcore.MouseUp
    startrow = -1
    currentrow = -1
  End Sub

  Private Function getrowat(ByVal x As Integer, ByVal y As Integer) As Integer
    Dim hi As GridHitInfo = gridviewcore.CalcHitInfo(x, y)

    ' Returns -1 for any point outside a data row, such as headers or empty space.
    If hi.InDataRow Then
      Return hi.RowHandle
    End If

    Return -1
  End Function

  Private Sub gridview_PopupMenuShowing(sender As Object, e As PopupMenuShowingEventArgs) Handles gridviewcore.PopupMenuShowing
    ' Blocks every context menu the view would show.
    e.Allow = False
  End Sub

  Private Sub gridview_SelectionChanged(sender As Object, e As DevExpress.Data.SelectionChangedEventArgs) Handles gridviewcore.SelectionChanged

    If updatingselection Then
      Exit Sub
    End If

    ' In multi-select mode the view's selection is passed on unchanged.
    If multiselectcore Then
      RaiseEvent SelectionChanged()
      Exit Sub
    End If

    ' If an add or refresh leaves more than one row selected, only one is kept: ControllerRow when
    ' it is set (Integer.MinValue means unset), otherwise the first selected handle; for example,
    ' with rows {2, 5} selected and ControllerRow 5, only row 5 remains.
    If e.Action = System.ComponentModel.CollectionChangeAction.Add OrElse e.Action = System.ComponentModel.CollectionChangeAction.Refresh Then
      Dim selectedrows() As Integer = gridviewcore.GetSelectedRows
      If UBound(selectedrows) > 0 Then
        ' can happen if multiselect in gridview is enabled!
        Dim newindex As Integer
        newindex = selectedrows(0)

        updatingselection = True
        gridviewcore.ClearSelection()
        If e.ControllerRow <> Integer.MinValue Then
          newindex = e.ControllerRow
        End If
        gridviewcore.SelectRow(newindex)
        updatingselection = False
      End If
    ElseIf e.Action = System.ComponentModel.CollectionChangeAction.Remove Then
      updatingselection = True
      If e.ControllerRow <> Integer.MinValue Then
        gridviewcore.SelectRow(e.ControllerRow)
      End If
      updatingselection = False
    End If

    RaiseEvent SelectionChanged()

  End Sub

End Class
