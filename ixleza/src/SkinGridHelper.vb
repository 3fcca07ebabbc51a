' Wraps a skinned grid view to give it skin colours, DPI-scaled sizes and click-to-open read-only
' editors, then adds custom header drawing, drag selection, an edit marker and a find-panel toggle
' button. MouseDown, MouseMove, MouseUp and LostFocus share startrow, currentrow and
' currentoperation to run a press-and-drag selection. The view's SelectionChanged is filtered
' through two suspend flags so this class's own selection changes are not re-raised, and in
' single-select mode extra rows are reduced to one. The hovered editable cell, kept in editrow and
' editcolumn, drives both the drawn marker and the editor's colour and length.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Imports atsskin
Imports atsskin.Skin

Public Class SkinGridHelper(Of rowtype As DataRow)
  ' selectionchanged is raised if the selection has been changed by internal processes
  Public Event SelectionChanged()
  Public Event ValidateEdit(row As rowtype, column As Integer, value As String, ByRef cancel As Boolean)

  Property MultiSelect As Boolean
  Private WithEvents gridview As SkinGridView
  Private gridstyle As SkinGridStyle
  ''' <summary>
  ''' Anchor row handle of a drag selection; -1 means no drag is running, set on mouse up, lost
  ''' focus, or a press outside a data row.
  ''' </summary>
  Private startrow As Integer = -1
  Private currentrow As Integer = -1
  ''' <summary>
  ''' True makes a drag select the covered rows, False makes it unselect them.
  ''' </summary>
  Private currentoperation As Boolean
  Private captiontextpadding As Integer
  Private captionimagesize As Size
  ''' <summary>
  ''' Set by a double click and consumed by the next ShowingEditor, so a double click never opens an
  ''' editor.
  ''' </summary>
  Private canceleditor As Boolean
  Private suspendexternalselectionflag As Boolean ' undesired selectionchanged events
  ''' <summary>
  ''' Set only around this class's own ClearSelection/SelectRow calls, while the external flag is
  ''' driven by callers through SuspendSelection and ResumeSelection.
  ''' </summary>
  Private suspendinternalselectionflag As Boolean ' undesired selectionchanged events
  Private autosearchbutton As SkinButton
  ''' <summary>
  ''' Row handle and absolute column index of the editable cell under the mouse; both are -1 when
  ''' there is none.
  ''' </summary>
  Private editrow As Integer = -1
  Private editcolumn As Integer = -1
  ''' <summary>
  ''' True when the editor opens on the hovered editable cell; ShownEditor then colours it and
  ''' applies editlength.
  ''' </summary>
  Private editdataflag As Boolean
  Private editlength As Integer = 50

  Public Sub New(view As SkinGridView, multiselect As Boolean, Optional style As SkinGridStyle = SkinGridStyle.None)
    Me.gridview = view

    Me.gridstyle = style
    Me.MultiSelect = multiselect

    view.BorderStyle = BorderStyles.NoBorder

    ' Eight pixels of left and right cell padding, not DPI-scaled.
    view.UserCellPadding = New Windows.Forms.Padding(8, 0, 8, 0)

    Dim liststyle As Boolean = style.HasFlag(SkinGridStyle.List)

    ' List style uses the darker face for rows and the empty area and turns off even-row striping
    ' below.
    view.Appearance.Empty.BackColor = If(liststyle, KNOWNCOLORS.SKINFACEDARKERCOLOR, KNOWNCOLORS.SKINFACEPRESSCOLOR)
    view.Appearance.Row.BackColor = If(liststyle, KNOWNCOLORS.SKINFACEDARKERCOLOR, KNOWNCOLORS.SKINFACEPRESSCOLOR)

    view.Appearance.EvenRow.BackColor = KNOWNCOLORS.SKINFACEDARKALTCOLOR

    view.OptionsView.ShowVerticalLines = DefaultBoolean.False
    view.OptionsView.EnableAppearanceEvenRow = Not liststyle

    view.OptionsSelection.EnableAppearanceHideSelection = False

    ' Editable together with ReadOnly lets an editor open on click while values stay unchanged;
    ' the edit marker only appears once ReadOnly is cleared.
    view.OptionsBehavior.Editable = True
    view.OptionsBehavior.ReadOnly = True
    view.OptionsBehavior.EditorShowMode = DevExpress.Utils.EditorShowMode.Click

    view.FixedLineWidth = 1
    view.Appearance.FixedLine.BackColor = KNOWNCOLORS.SKINFACECHECKCOLOR

    ' Min and max widths are scaled only when above zero, and width only for fixed-width columns;
    ' a MinWidth of 100 at factor 1.5 becomes 150. Boolean and Date columns are never editable.
    For i As Integer = 0 To view.Columns.Count - 1
      If view.Columns.Item(i).MinWidth > 0 Then view.Columns.Item(i).MinWidth = CInt(view.Columns.Item(i).MinWidth * monitordpixfactor)
      If view.Columns.Item(i).MaxWidth > 0 Then view.Columns.Item(i).MaxWidth = CInt(view.Columns.Item(i).MaxWidth * monitordpixfactor)
      If view.Columns.Item(i).OptionsColumn.FixedWidth Then view.Columns.Item(i).Width = CInt(view.Columns.Item(i).Width * monitordpixfactor)
      If view.Columns.Item(i).ColumnType Is GetType(Boolean) OrElse view.Columns.Item(i).ColumnType Is GetType(Date) Then view.Columns.Item(i).OptionsColumn.AllowEdit = False
      AddHandler view.Columns.Item(i).RealColumnEdit.QueryProcessKey, AddressOf queryprocesskeyhandler
    Next

    ' Header caption padding is 8 px scaled; the edit marker reuses it as its right margin.
    Me.captiontextpadding = CInt(8 * monitordpixfactor)
    Me.captionimagesize = New Size(CInt(18 * monitordpixfactor), CInt(18 * monitordpiyfactor))

    ' Resizing the control moves the search button so it stays in the top-right corner.
    AddHandler gridview.GridControl.SizeChanged, AddressOf controlsizechangedhandler
  End Sub

  Public Sub SetAutoSearchButton(button As SkinButton)
    ' Same colour choice as the header background, so the button blends with the header it sits
    ' on.
    Dim parentcolor As Color = If(gridstyle.HasFlag(SkinGridStyle.Inset), KNOWNCOLORS.SKINFACEDARKALTCOLOR, KNOWNCOLORS.SKINFACEDARKERCOLOR)

    Me.autosearchbutton = button
    Me.autosearchbutton.SetAlternativeParentColor(parentcolor)

    ' Parenting to the grid control makes the button's location relative to the grid.
    Me.autosearchbutton.Parent = gridview.GridControl

    movesearchbutton()

    AddHandler autosearchbutton.Click, AddressOf searchbuttonclickhandler
  End Sub

  Public Sub SetMaxEditLength(length As Integer)
    editlength = length
  End Sub

  Private Sub searchbuttonclickhandler(sender As Object, e As EventArgs)
    If gridview.IsFindPanelVisible Then
      gridview.HideFindPanel()
    Else
      gridview.ShowFindPanel()
    End If
  End Sub

  ''' <summary>
  ''' While set, the view's selection changes are not forwarded, and in single-select mode the
  ''' reduction to one row is skipped too.
  ''' </summary>
  Public Sub SuspendSelection()
    suspendexternalselectionflag = True
  End Sub

  Public Sub ResumeSelection()
    suspendexternalselectionflag = False
  End Sub

  Public Sub Repaint()
    ' Invalidate repaints, LayoutChanged recalculates the view layout.
    gridview.Invalidate()
    gridview.LayoutChanged()
  End Sub

  Public Function GetDataRow(handle As Integer) As rowtype
    Return CType(gridview.GetDataRow(handle), rowtype)
  End Function

  Public Function GetSingleSelectedRow() As rowtype
    Dim rowhandles() As Integer = gridview.GetSelectedRows()

    ' Uses the first handle the view returns; Nothing when no row is selected.
    If rowhandles.Length = 0 Then Return Nothing
    Return GetDataRow(rowhandles(0))
  End Function

  Public Function GetAllSelectedRows() As rowtype()
    Dim grows As New List(Of rowtype)
    Dim rowhandles() As Integer = gridview.GetSelectedRows()

    For i As Integer = 0 To rowhandles.Length - 1
      Dim row As DataRow = gridview.GetDataRow(rowhandles(i))
      grows.Add(CType(row, rowtype))
    Next

    Return grows.ToArray()
  End Function

  Public Sub SelectFocusedRow()
    Dim currentrowhandle As Integer = gridview.FocusedRowHandle
    ' Integer.MinValue is the grid's invalid row handle, so nothing is selected when no row is
    ' focused.
    If currentrowhandle <> Integer.MinValue Then
      gridview.SelectRow(currentrowhandle)
    End If
  End Sub

  Private Sub gridview_CustomDrawColumnHeader(sender As Object, e As ColumnHeaderCustomDrawEventArgs) Handles gridview.CustomDrawColumnHeader
    ' The whole header is drawn here; the default painting is skipped.
    e.Handled = True

    Dim backbrush As SolidBrush = If(gridstyle.HasFlag(SkinGridStyle.Inset), skinfacedarkaltbrush, skinfacedarkerbrush)
    e.Cache.FillRectangle(backbrush, e.Bounds)

    ' The background is still filled for the empty header area that has no column.
    If e.Column Is Nothing Then Return

    Using pen As New Pen(KNOWNCOLORS.SKINFACEPRESSCOLOR)
      e.Graphics.DrawLine(pen, e.Info.Bounds.Right - 1, e.Info.Bounds.Top, e.Info.Bounds.Right - 1, e.Info.Bounds.Bottom)
    End Using

    Dim captionrect As Rectangle = e.Info.CaptionRect
    ' The caption area is widened to the full header width, and Near alignment moves the text
    ' right by the padding, e.g. X 10 with padding 8 becomes 18.
    captionrect.Width = e.Info.Bounds.Width

    If e.Appearance.TextOptions.HAlignment = HorzAlignment.Near Then
      captionrect.X += captiontextpadding
      captionrect.Width -= captiontextpadding
    End If

    e.Appearance.DrawString(e.Cache, e.Info.Caption, captionrect)

    Dim textsize As SizeF = e.Graphics.MeasureString(e.Info.Caption, e.Appearance.Font)
    Dim textwidth As Integer = CInt(textsize.Width)

    ' Sort and filter glyphs are moved to just after the caption text; with X 18, text width 40
    ' and padding 8 a glyph lands at 66. Far alignment keeps the bounds the grid computed.
    For Each element As DrawElementInfo In e.Info.InnerElements
      If element.Visible Then
        Dim bounds As Rectangle = element.ElementInfo.Bounds
        If e.Appearance.TextOptions.HAlignment = HorzAlignment.Near Then
          bounds.X = captionrect.X + textwidth + captiontextpadding
        ElseIf e.Appearance.TextOptions.HAlignment = HorzAlignment.Center Then
          bounds.X = captionrect.X + (captionrect.Width - textwidth) \ 2 + textwidth + captiontextpadding
        End If
        element.ElementInfo.Bounds = bounds
        ObjectPainter.DrawObject(e.Cache, element.ElementPainter, element.ElementInfo)
      End If
    Next
  End Sub

  Private Sub gridview_MouseDown(sender As Object, e As Windows.Forms.MouseEventArgs) Handles gridview.MouseDown
    ' Drag selection applies only in multi-select mode; single-select leaves startrow at -1, so
    ' MouseMove never extends a range.
    If MultiSelect Then
      Dim info As GridHitInfo = gridview.CalcHitInfo(e.X, e.Y)
      startrow = If(info.InDataRow, info.RowHandle, -1)
      currentrow = startrow
      If currentrow <> -1 Then
        Dim rowselected As Boolean = gridview.IsRowSelected(currentrow)
        ' Right-clicking a row that is already selected keeps the selection and leaves
        ' currentoperation as it was.
        If Not rowselected OrElse (e.Button <> Windows.Forms.MouseButtons.Right) Then
          Dim modifiers As Keys = Control.ModifierKeys
          Dim ctrlflag As Boolean = (modifiers And Keys.Control) = Keys.Control
          Dim shiftflag As Boolean = (modifiers And Keys.Shift) = Keys.Shift
          ' A plain single click on a selected row collapses the selection to that row; the
          ' internal flag stops forwarding of each intermediate change, and one SelectionChanged
          ' is raised afterwards.
          If rowselected AndAlso Not ctrlflag AndAlso Not shiftflag AndAlso e.Clicks = 1 Then
            suspendinternalselectionflag = True
            gridview.ClearSelection()
            gridview.SelectRow(currentrow)
            suspendinternalselectionflag = False
            RaiseEvent SelectionChanged()
          End If
          If ctrlflag OrElse shiftflag Then
            ' With Ctrl or Shift the drag does the opposite of the clicked row's current state:
            ' unselecting if it is selected, selecting if not.
            currentoperation = Not gridview.IsRowSelected(currentrow)
          Else
            currentoperation = True
          End If
        End If
      End If
    End If
  End Sub

  Private Sub gridview_MouseMove(sender As Object, e As Windows.Forms.MouseEventArgs) Handles gridview.MouseMove
    Dim info As GridHitInfo = gridview.CalcHitInfo(e.X, e.Y)

    ' The hover marker is updated on every move, whether or not a drag is running.
    handleeditsymbol(info)

    If startrow <> -1 Then
      Dim newrow As Integer = If(info.InDataRow, info.RowHandle, -1)
      If newrow <> -1 AndAlso newrow <> currentrow Then
        currentrow = newrow
        ' BeginSelection and EndSelection batch the range change into one selection notification.
        gridview.BeginSelection()
        If currentoperation Then
          gridview.SelectRange(startrow, currentrow)
        Else
          ' Steps downward when dragging upward; from row 5 to row 2 it unselects 5, 4, 3 and 2.
          For i As Integer = startrow To currentrow Step If(currentrow >= startrow, 1, -1)
            gridview.UnselectRow(i)
          Next
        End If
        gridview.EndSelection()
      End If
    End If
  End Sub

  Private Sub gridview_MouseUp(sender As Object, e As Windows.Forms.MouseEventArgs) Handles gridview.MouseUp
    startrow = -1
    currentrow = -1
  End Sub

  Private Sub gridview_MouseLeave(sender As Object, e As EventArgs) Handles gridview.MouseLeave
    Dim tmpeditrow As Integer = editrow
    Dim tmpeditcolumn As Integer = editcolumn

    ' Fields are cleared before the refresh so the redraw no longer matches the old cell and the
    ' marker disappears.
    editrow = -1
    editcolumn = -1

    If tmpeditrow > -1 Then
      gridview.RefreshRowCell(tmpeditrow, gridview.Columns(tmpeditcolumn))
    End If
  End Sub

  Private Sub gridview_LostFocus(sender As Object, e As EventArgs) Handles gridview.LostFocus
    startrow = -1
    currentrow = -1
  End Sub

  Private Sub gridview_PopupMenuShowing(sender As Object, e As PopupMenuShowingEventArgs) Handles gridview.PopupMenuShowing
    ' Built-in grid context menus are suppressed.
    e.Allow = False
  End Sub

  ' multiselect
  ' whenever the user clicks in the grid, there is always an update of the selection regardless if the rowid given by the grid system itself it the same
  ' so selection is always cleared and reselected
  ' singleselect
  ' there can be more rows selected than one (because the user presses shift or control to enhance the selection)
  ' so one row of the selection is kept (the one given by the grid system)
  ' when it doesn't change, there is no new row selected, otherwise single row is selected
  Private Sub gridview_SelectionChanged(sender As Object, e As DevExpress.Data.SelectionChangedEventArgs) Handles gridview.SelectionChanged
    If suspendexternalselectionflag OrElse suspendinternalselectionflag Then Return
    If MultiSelect Then
      RaiseEvent SelectionChanged()
    Else
      ' With several rows selected, only ControllerRow is kept when it is valid, otherwise the
      ' first selected row.
      If e.Action = CollectionChangeAction.Add OrElse e.Action = CollectionChangeAction.Refresh Then
        Dim selectedrows() As Integer = gridview.GetSelectedRows()
        If selectedrows.Length > 1 Then
          Dim row As Integer = selectedrows(0)
          suspendinternalselectionflag = True
          gridview.ClearSelection()
          If e.ControllerRow <> Integer.MinValue Then row = e.ControllerRow
          gridview.SelectRow(row)
          suspendinternalselectionflag = False
        End If
      ElseIf e.Action = CollectionChangeAction.Remove Then
        suspendinternalselectionflag = True
        ' After a removal the controller row is reselected, so a Ctrl-click on the only selected
        ' row does not leave the grid empty.
        If e.ControllerRow <> Integer.MinValue Then gridview.SelectRow(e.ControllerRow)
        suspendinternalselectionflag = False
      End If
      RaiseEvent SelectionChanged()
    End If
  End Sub

  Private Sub gridview_ShowingEditor(sender As Object, e As CancelEventArgs) Handles gridview.ShowingEditor
    If canceleditor Then
      canceleditor = False
      e.Cancel = True
    Else
      Dim gcolumn As GridColumn = gridview.FocusedColumn
      Dim fvalue As Object = gridview.FocusedValue
      Dim nullflag As Boolean = IsDBNull(fvalue)

      ' Null values, and in read-only mode blank strings, never open an editor.
      If Not nullflag Then nullflag = gridview.OptionsBehavior.ReadOnly AndAlso gcolumn.ColumnType Is GetType(String) AndAlso String.IsNullOrWhiteSpace(CStr(fvalue))

      If nullflag Then
        e.Cancel = True
      Else
        ' True only when the editor opens on the cell the marker is shown on.
        editdataflag = editrow > -1 AndAlso editrow = gridview.FocusedRowHandle AndAlso editcolumn = gcolumn.AbsoluteIndex
      End If
    End If
  End Sub

  Private Sub gridview_ShownEditor(sender As Object, e As EventArgs) Handles gridview.ShownEditor
    Dim editor As BaseEdit = gridview.ActiveEditor

    ' Removing first avoids a double subscription if the same editor instance is shown again;
    ' forwarding MouseUp ends a drag released over the editor.
    RemoveHandler editor.MouseUp, AddressOf gridview_MouseUp
    AddHandler editor.MouseUp, AddressOf gridview_MouseUp

    editor.BackColor = If(editdataflag, KNOWNCOLORS.SKINFACEDARKCOLOR, KNOWNCOLORS.SKINSELECTCOLORMODERNHIGH)

    If editdataflag Then
      ' Assumes editable cells use a TextEdit; another editor type would make DirectCast throw.
      Dim textedit As TextEdit = DirectCast(editor, TextEdit)
      textedit.Width = textedit.Width - 1
      textedit.Properties.MaxLength = editlength
    End If
  End Sub

  Private Sub gridview_DoubleClick(sender As Object, e As EventArgs) Handles gridview.DoubleClick
    canceleditor = True
  End Sub

  Private Sub queryprocesskeyhandler(sender As Object, e As QueryProcessKeyEventArgs)
    If Not e.IsNeededKey Then
      ' Left and Right are kept by the editor for caret movement instead of moving to another
      ' cell.
      e.IsNeededKey = e.KeyData = Keys.Right OrElse e.KeyData = Keys.Left
    End If
  End Sub

  Private Sub handleeditsymbol(info As GridHitInfo)
    Dim newrow As Integer = -1
    Dim newcolumn As Integer = -1

    ' A cell counts as editable only if the view is editable and not read-only, the mouse is over
    ' a data cell, and the column allows editing and is not read-only.
    If gridview.Editable AndAlso Not gridview.OptionsBehavior.ReadOnly AndAlso info.InRowCell AndAlso Not info.Column.OptionsColumn.ReadOnly AndAlso info.Column.OptionsColumn.AllowEdit Then
      newrow = info.RowHandle
      newcolumn = info.Column.AbsoluteIndex
    End If

    ' Only a change of cell refreshes, and then both the old and the new cell, so the marker moves
    ' without redrawing the row.
    If newrow <> editrow OrElse newcolumn <> editcolumn Then
      Dim tmpeditrow As Integer = editrow
      Dim tmpeditcolumn As Integer = editcolumn

      editrow = newrow
      editcolumn = newcolumn

      If tmpeditrow > -1 Then gridview.RefreshRowCell(tmpeditrow, gridview.Columns(tmpeditcolumn))
      If editrow > -1 Then gridview.RefreshRowCell(editrow, gridview.Columns(editcolumn))
    End If
  End Sub

  Private Sub gridview_CustomDrawCell(sender As Object, e As RowCellCustomDrawEventArgs) Handles gridview.CustomDrawCell
    If e.RowHandle = editrow AndAlso e.Column.AbsoluteIndex = editcolumn Then
      ' A 16 px scaled marker is right-aligned with the caption padding and vertically centred;
      ' right edge 200, padding 8 and width 16 give X 176. The default cell content is still
      ' drawn.
      Dim signsize As New Size(CInt(16 * monitordpixfactor), CInt(16 * monitordpiyfactor))
      Dim signpos As Point = New Point(e.Bounds.Right - captiontextpadding - signsize.Width, e.Bounds.Y + (e.Bounds.Height - signsize.Height) \ 2)
      Dim signrect As New Rectangle(signpos, signsize)
      e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic
      e.Graphics.DrawImage(My.Resources.mon_signbase, signrect)
    End If
  End Sub

  Private Sub gridview_ValidatingEditor(sender As Object, e As BaseContainerValidateEditorEventArgs) Handles gridview.ValidatingEditor
    ' The trimmed text is both stored as the new value and passed to subscribers.
    Dim editvalue As String = CStr(e.Value).Trim()
    e.Value = editvalue

    Dim cancel As Boolean
    Dim currentrowhandle As Integer = gridview.FocusedRowHandle
    Dim row As rowtype = Me.GetDataRow(currentrowhandle)
    Dim column As Integer = gridview.FocusedColumn.AbsoluteIndex
    RaiseEvent ValidateEdit(row, column, editvalue, cancel)
    ' A subscriber that sets cancel makes the editor keep its original value instead of the edit.
    If cancel Then
      Dim oldvalue As String = CStr(gridview.ActiveEditor.OldEditValue)
      If cancel Then e.Value = oldvalue
    End If
  End Sub

  Private Sub gridview_Layout(sender As Object, e As EventArgs) Handles gridview.Layout
    movesearchbutton()
  End Sub

  Private Sub controlsizechangedhandler(sender As Object, e As EventArgs)
    movesearchbutton()
  End Sub

  Private Sub movesearchbutton()
    If autosearchbutton IsNot Nothing Then
      ' The button sits 4 px inside the top-right of the column header panel; panel right 500 and
      ' button width 24 at factor 1 give X 472.
      Dim rowpanel As Rectangle = CType(gridview.GetViewInfo(), GridViewInfo).ViewRects.ColumnPanelActual
      ' When column headers are hidden the panel is empty, so the whole control is used instead.
      If rowpanel.IsEmpty Then
        rowpanel = New Rectangle(0, 0, gridview.GridControl.Width, gridview.GridControl.Height)
      End If
      Dim locx As Integer = rowpanel.Right - CInt(4 * monitordpixfactor) - autosearchbutton.Width
      Dim locy As Integer = rowpanel.Y + CInt(4 * monitordpiyfactor)
      autosearchbutton.Location = New Point(locx, locy)
    End If
  End Sub

End Class
