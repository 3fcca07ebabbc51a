Imports System.Reflection
Imports atsskin
Imports atsskin.Skin
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid

Public Class GridHelperTests
    ''' <summary>
    ''' Passes a mouse or plain event to the grid control as Windows Forms would.
    ''' </summary>
    Private Shared Sub raise(ByVal control As Control, ByVal name As String, Optional ByVal at As Point = Nothing, Optional ByVal button As MouseButtons = MouseButtons.Left)
        ' Mouse handlers other than OnMouseLeave get a one-click MouseEventArgs at the point,
        ' while OnMouseLeave, OnLostFocus and OnDoubleClick get EventArgs.Empty. When at is
        ' omitted, the point is (0, 0).
        Dim args As EventArgs = If(name.StartsWith("OnMouse") AndAlso name <> "OnMouseLeave", New MouseEventArgs(button, 1, at.X, at.Y, 0), EventArgs.Empty)
        ' The On methods are protected members of Control, so they are found by reflection and
        ' invoked on the instance, which runs the grid's overrides as real input would.
        GetType(Control).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {args})
    End Sub

    ''' <summary>
    ''' A point inside the cell of row handle and grid column index.
    ''' </summary>
    Private Shared Function cell(ByVal view As GridView, ByVal handle As Integer, ByVal column As Integer) As Point
        ' Scans the control every 2 pixels, row by row from the top left, so the first hit lies
        ' near the cell's top-left corner.
        For y As Integer = 0 To view.GridControl.Height - 1 Step 2
            For x As Integer = 0 To view.GridControl.Width - 1 Step 2
                Dim hit = view.CalcHitInfo(x, y)
                ' The offset (8, 6) moves inside the cell. A caller that subtracts (7, 5) lands
                ' one pixel right of and below the first hit.
                If hit.RowHandle = handle AndAlso hit.Column Is view.Columns(column) Then Return New Point(x + 8, y + 6)
            Next
        Next
        ' Reached when no scanned pixel falls in that cell, for example when the row handle has no
        ' visible row.
        Throw New ArgumentException("no cell")
    End Function

    Private Shared Function paint(ByVal control As Control) As Bitmap
        ' Paints the whole control into a bitmap of its own size, for pixel checks.
        Dim shot As New Bitmap(control.Width, control.Height)
        control.DrawToBitmap(shot, New Rectangle(Point.Empty, control.Size))
        Return shot
    End Function

    ''' <summary>
    ''' Adds a grid with one string column "name" and one row per value, shows the form so that
    ''' layout and hit tests work, and wraps the view in a SkinGridHelper. The view itself allows
    ''' multiselect; the multiselect argument only goes to the helper.
    ''' </summary>
    Private Shared Function grid(ByVal form As Form, ByVal multiselect As Boolean, ByVal ParamArray names As Object()) As SkinGridHelper(Of DataRow)
        Dim table As New DataTable
        table.Columns.Add("name", GetType(String))
        For Each name As Object In names
            table.Rows.Add(name)
        Next
        Dim view As New SkinGridView
        view.Columns.Add(New GridColumn With {.FieldName = "name", .VisibleIndex = 0})
        view.OptionsSelection.MultiSelect = True
        form.Controls.Add(New GridControl With {.Size = New Size(300, 200), .MainView = view, .DataSource = table})
        form.Show()
        Return New SkinGridHelper(Of DataRow)(view, multiselect)
    End Function

    Private Shared Function view(ByVal form As Form) As GridView
        ' Works because grid adds the GridControl as the form's only control.
        Return CType(CType(form.Controls(0), GridControl).MainView, GridView)
    End Function

    <Fact>
    Public Sub TheEventGridKeepsOnlyTheNewestAlarmSelected()
        LoginAs("admin", "admin")
        ' The event stores are shared, so they are emptied before the window opens.
        galvefen.eventgridtable.Clear()
        galvefen.eventmaindictionary.Clear()
        galvefen.eventdisplaydictionary.Clear()
        Using window As New fObserver
            window.Show()
            Dim events As GridView = CType(CType(window.Controls.Find("EventGridControl", True)(0), GridControl).MainView, GridView)
            server.Server.SendEvent("1074266825|2|First alarm")
            ' The first alarm becomes selected without any click.
            Assert.True(Pump(Function() events.GetSelectedRows.Length = 1))
            server.Server.SendEvent("5|2|Second alarm")
            Assert.True(Pump(Function() galvefen.eventgridtable.Rows.Count = 2))
            ' The second alarm takes over the selection instead of joining it.
            Assert.Equal(1, events.GetSelectedRows.Length)
            Assert.Equal("Second alarm", events.GetDataRow(events.GetSelectedRows(0))("message"))
            ' Unselecting the remaining row still leaves one row selected.
            events.UnselectRow(events.GetSelectedRows(0))
            Assert.Equal(1, events.GetSelectedRows.Length)
        End Using
    End Sub

    <Fact>
    Public Sub DraggingOverRowsSelectsThemInEitherDirection()
        Using form As New Form
            Dim helper = grid(form, True, "a", "b", "c", "d")
            Dim changes As Integer
            ' Counts how many times SelectionChanged is raised during the first drag.
            AddHandler helper.SelectionChanged, Sub() changes += 1
            Dim control As Control = form.Controls(0)
            ' Press on row 0, drag to row 2 and release; the move to row 3 after the release must
            ' not extend the selection.
            raise(control, "OnMouseDown", cell(view(form), 0, 0))
            raise(control, "OnMouseMove", cell(view(form), 2, 0))
            raise(control, "OnMouseUp", cell(view(form), 2, 0))
            raise(control, "OnMouseMove", cell(view(form), 3, 0))
            Assert.Equal({0, 1, 2}, view(form).GetSelectedRows)
            Assert.Equal(2, changes)
            ' With rows 0 to 2 selected, GetSingleSelectedRow gives row 0, named "a".
            Assert.Equal("a", helper.GetSingleSelectedRow()("name"))
            ' Dragging up from row 3 to row 1 selects rows 1 to 3; losing focus ends the drag, so
            ' the later move to row 0 adds nothing.
            raise(control, "OnMouseDown", cell(view(form), 3, 0))
            raise(control, "OnMouseMove", cell(view(form), 1, 0))
            raise(control, "OnLostFocus")
            raise(control, "OnMouseMove", cell(view(form), 0, 0))
            Assert.Equal({"b", "c", "d"}, helper.GetAllSelectedRows.Select(Function(row) row("name")))
        End Using
    End Sub

    <Fact>
    Public Sub EditsAreTrimmedValidatedAndOnlyOpenOnCellsWithText()
        Using form As New Form
            ' A helper without multiselect over the values "a", a single space, DBNull and "d".
            Dim helper = grid(form, False, "a", " ", DBNull.Value, "d")
            Dim edits As New List(Of String)
            ' Records the row's name before the edit, the column and the value, and cancels the
            ' value "bad".
            AddHandler helper.ValidateEdit, Sub(row As DataRow, column As Integer, value As String, ByRef cancel As Boolean)
                                                edits.Add(row("name") & column & value)
                                                cancel = value = "bad"
                                            End Sub
            Dim editgrid As GridView = view(form)
            ' Opens an editor on one row, sets its value and then focuses another row, which
            ' commits the edit and raises ValidateEdit.
            Dim edit = Sub(handle As Integer, text As String, nexthandle As Integer)
                           editgrid.FocusedRowHandle = handle
                           editgrid.ShowEditor()
                           editgrid.ActiveEditor.EditValue = text
                           editgrid.FocusedRowHandle = nexthandle
                       End Sub
            editgrid.OptionsBehavior.ReadOnly = False
            ' The handler sees "new", trimmed from "  new ", and the row keeps it; "bad" on row 3
            ' is cancelled, so that row stays "d".
            edit(0, "  new ", 3)
            edit(3, "bad", 0)
            Assert.Equal({"a0new", "d0bad"}, edits)
            Assert.Equal({"new", " ", DBNull.Value, "d"}, CType(CType(form.Controls(0), GridControl).DataSource, DataTable).Rows.Cast(Of DataRow).Select(Function(row) row("name")))

            ' Row 2, holding DBNull, gets no editor while the view is editable; row 1, a single
            ' space, is tried with the view read-only.
            For Each handle In {2, 1}
                editgrid.FocusedRowHandle = handle
                editgrid.OptionsBehavior.ReadOnly = handle = 1
                editgrid.ShowEditor()
                Assert.Null(editgrid.ActiveEditor)
            Next
            ' The view is still read-only from the loop. After a double-click, the first
            ' ShowEditor opens nothing and the next one opens an editor in
            ' SKINSELECTCOLORMODERNHIGH.
            editgrid.FocusedRowHandle = 0
            raise(form.Controls(0), "OnDoubleClick")
            editgrid.ShowEditor()
            Assert.Null(editgrid.ActiveEditor)
            editgrid.ShowEditor()
            Assert.Equal(KNOWNCOLORS.SKINSELECTCOLORMODERNHIGH, editgrid.ActiveEditor.BackColor)
            editgrid.FocusedRowHandle = 3
            editgrid.OptionsBehavior.ReadOnly = False
            ' With the view editable, SetMaxEditLength(5) and a mouse move over row 3 give an
            ' editor limited to 5 characters and coloured SKINFACEDARKCOLOR.
            helper.SetMaxEditLength(5)
            raise(form.Controls(0), "OnMouseMove", cell(editgrid, 3, 0))
            editgrid.ShowEditor()
            Assert.Equal(5, CType(editgrid.ActiveEditor, DevExpress.XtraEditors.TextEdit).Properties.MaxLength)
            Assert.Equal(KNOWNCOLORS.SKINFACEDARKCOLOR, editgrid.ActiveEditor.BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub TheSearchButtonStaysTopRightOfTheHeadersAndTogglesTheFindPanel()
        Using form As New Form
            Dim helper = grid(form, False, "a")
            Dim button As New SkinButton With {.Size = New Size(20, 20)}
            helper.SetAutoSearchButton(button)
            ' The expected left edge is the right edge of the header panel, less a 4 pixel margin
            ' scaled by the horizontal DPI factor, less the 20 pixel button width.
            Dim place = Function() view(form).GetViewInfo.ViewRects.ColumnPanelActual.Right - CInt(4 * monitordpixfactor) - 20
            ' Before the find panel opens, the button sits 4 scaled pixels from the top.
            Assert.Equal(New Point(place(), CInt(4 * monitordpiyfactor)), button.Location)
            button.PerformClick()
            Assert.True(view(form).IsFindPanelVisible)
            ' With the find panel open, the button follows the header panel down to 4 scaled
            ' pixels below its top, which is below y = 20.
            Assert.Equal(view(form).GetViewInfo.ViewRects.ColumnPanelActual.Y + CInt(4 * monitordpiyfactor), button.Top)
            Assert.True(button.Top > 20)
            ' Narrowing the grid to 200 pixels moves the button to the new header panel edge.
            form.Controls(0).Width = 200
            Assert.Equal(place(), button.Left)
            button.PerformClick()
            Assert.False(view(form).IsFindPanelVisible)
        End Using
    End Sub

    <Fact>
    Public Sub TheReplayGridMarksSelectedCellsIndicatorsAndTheHotRow()
        Using form As New Form, control As New GridControl With {.Size = New Size(400, 120)}
            Dim grid As New GridView
            control.MainView = grid
            form.Controls.Add(control)
            form.Show()
            Dim helper As New ReplayGridHelper(control, grid)
            ' Device columns get Tag -1 and data columns get their data index as Tag, as the next
            ' assert checks.
            grid.Columns.AddRange({helper.CreateDeviceColumn(0, "Id"), helper.CreateDeviceColumn(1, "Name"), helper.CreateDataColumn(0, "00"), helper.CreateDataColumn(1, "01")})
            Assert.Equal({-1, -1, 0, 1}, grid.Columns.Select(Function(c) CInt(c.Tag)))
            ' The first device column's width is capped at 40 pixels times the horizontal DPI
            ' factor.
            Assert.Equal(CInt(40 * monitordpixfactor), grid.Columns(0).MaxWidth)
            Dim table As New DataTable
            table.Columns.Add("deviceid", GetType(Integer))
            table.Columns.Add("devicename")
            table.Columns.Add("d0", GetType(Integer))
            table.Columns.Add("d1", GetType(Integer))
            ' Both rows hold 1 in d0; row A holds 6 in d1 and row B holds 0.
            table.Rows.Add(1, "A", 1, 6)
            table.Rows.Add(2, "B", 1, 0)
            control.DataSource = table
            ' Focuses the first data column, whose cell colours are checked below.
            grid.FocusedColumn = grid.Columns(2)
            Dim pixel = Function(shot As Bitmap, handle As Integer, column As Integer) shot.GetPixel(cell(grid, handle, column).X, cell(grid, handle, column).Y)
            Dim selectcolor As Color = KNOWNCOLORS.SKINSELECTCOLORMODERN
            Dim shot1 As Bitmap = paint(control)
            ' In that column, row 0's cell is the select colour raised by 20 on each channel and
            ' row 1's cell is raised by 8; a select colour of (100, 120, 140), for example,
            ' becomes (120, 140, 160) and (108, 128, 148).
            Assert.Equal(Color.FromArgb(selectcolor.R + 20, selectcolor.G + 20, selectcolor.B + 20), pixel(shot1, 0, 2))
            Assert.Equal(Color.FromArgb(selectcolor.R + 8, selectcolor.G + 8, selectcolor.B + 8), pixel(shot1, 1, 2))
            ' This point is one pixel right of and below the first scanned point of row 0's d1
            ' cell, which holds 6, and it is expected to be gray (128, 128, 128).
            Dim corner As Point = cell(grid, 0, 3) - New Size(7, 5)
            Assert.Equal(Color.FromArgb(128, 128, 128), shot1.GetPixel(corner.X, corner.Y))

            ' Hovering over row 1's d1 cell paints that row's device and data cells SlateBlue, and
            ' also the header above d1 at y = 4 but not the header above d0.
            raise(control, "OnMouseMove", cell(grid, 1, 3))
            Dim shot2 As Bitmap = paint(control)
            Assert.Equal(Color.SlateBlue.ToArgb, pixel(shot2, 1, 0).ToArgb)
            Assert.Equal(Color.SlateBlue.ToArgb, pixel(shot2, 1, 2).ToArgb)
            Assert.Equal(Color.SlateBlue.ToArgb, shot2.GetPixel(cell(grid, 1, 3).X, 4).ToArgb)
            Assert.NotEqual(Color.SlateBlue.ToArgb, shot2.GetPixel(cell(grid, 1, 2).X, 4).ToArgb)
            ' Leaving the control removes the hover colour.
            raise(control, "OnMouseLeave")
            Assert.NotEqual(Color.SlateBlue.ToArgb, pixel(paint(control), 1, 0).ToArgb)
            ' Reset removes every column and detaches the data source.
            helper.Reset()
            Assert.Empty(grid.Columns)
            Assert.Null(control.DataSource)
        End Using
    End Sub
End Class
