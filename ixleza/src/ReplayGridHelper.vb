' Styles a DevExpress grid view as a replay timeline and takes over the drawing of its cells and
' column headers. The layout is two fixed left columns for the device id and name, followed by
' data columns placed by a zero-based data index. Each data cell holds an integer bit set: 1 fills
' the cell as selected, 2 draws an exclamation mark and 4 draws a corner arrow. Mouse handlers
' record the hot row and column and refresh only what changed, and the draw handlers read that
' state. Reset clears the data source, the columns and the hot state before a grid is rebuilt.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports atscomm
Imports atsskin

''' <summary>
''' Macro used to set up timeline grids in replay with specific formatting and graphics.
''' </summary>
Public Class ReplayGridHelper
    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach to whatever control and view the
    ''' constructor receives.
    ''' </summary>
    Private WithEvents gridcontrol As GridControl
    Private WithEvents gridview As GridView
    ''' <summary>
    ''' Integer.MinValue means no hot row, because grid row handles can be negative; -1 means no hot
    ''' column.
    ''' </summary>
    Private hotrowhandle, hotcolumnindex As Integer
    Private hottrackcolor As Color

    Public Sub New(ByVal control As GridControl, ByVal view As GridView)
        Me.gridcontrol = control
        Me.gridview = view

        view.BorderStyle = BorderStyles.NoBorder
        view.OptionsView.ShowVerticalLines = DevExpress.Utils.DefaultBoolean.False
        view.Appearance.Empty.BackColor = Skin.KNOWNCOLORS.SKINFACEPRESSCOLOR
        view.Appearance.Row.BackColor = Skin.KNOWNCOLORS.SKINFACEPRESSCOLOR
        ' Even rows get a fixed dark grey so alternate rows stay apart from the skin-colored odd
        ' rows.
        view.Appearance.EvenRow.BackColor = Color.FromArgb(55, 55, 55)
        view.OptionsView.EnableAppearanceEvenRow = True
        view.FixedLineWidth = 1
        view.Appearance.FixedLine.BackColor = Skin.KNOWNCOLORS.SKINFACECHECKCOLOR

        hotrowhandle = Integer.MinValue
        hotcolumnindex = -1
        hottrackcolor = Color.SlateBlue
    End Sub

    ''' <summary>
    ''' Invalidate repaints the view and LayoutChanged makes it recompute its layout, e.g. after
    ''' columns or data change.
    ''' </summary>
    Public Sub Repaint()
        gridview.Invalidate()
        gridview.LayoutChanged()
    End Sub

    ''' <summary>
    ''' An index of 0 builds the id column and any other value builds the name column. Widths
    ''' default to 40 and 180 and are scaled by the DPI factor, so 40 at a factor of 1.5 becomes 60.
    ''' Only the id column has its width locked. Tag -1 marks both as non-data columns.
    ''' </summary>
    Public Function CreateDeviceColumn(ByVal index As Integer, ByVal caption As String, Optional ByVal width As Integer = 0) As GridColumn
        Dim column As New GridColumn

        If index = 0 Then
            If width = 0 Then width = 40
            column.Name = "deviceidcolumn"
            column.Caption = caption
            column.FieldName = "deviceid"
            column.Visible = True
            column.VisibleIndex = 0
            column.Fixed = Columns.FixedStyle.Left
            column.Width = CInt(width * Skin.monitordpixfactor)
            column.MinWidth = column.Width
            column.MaxWidth = column.Width
            column.Tag = -1
            column.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
            column.AppearanceCell.Options.UseTextOptions = True
        Else
            If width = 0 Then width = 180
            column.Name = "devicenamecolumn"
            column.Caption = caption
            column.FieldName = "devicename"
            column.Visible = True
            column.VisibleIndex = 1
            column.Fixed = Columns.FixedStyle.Left
            column.Width = CInt(width * Skin.monitordpixfactor)
            column.Tag = -1
        End If

        Return column
    End Function

    ''' <summary>
    ''' The default name is the view name plus "_DC" plus the index, e.g. "view1_DC3". VisibleIndex
    ''' 2 + dataindex puts data column 0 right after the two device columns. The width defaults to
    ''' 46 and is locked. No FieldName is set, so cell drawing reads values from the data row by
    ''' column position.
    ''' </summary>
    Public Function CreateDataColumn(ByVal dataindex As Integer, ByVal caption As String, Optional ByVal name As String = "", Optional ByVal width As Integer = 0) As GridColumn
        Dim column As New GridColumn

        If name = "" Then
            column.Name = gridview.Name + "_DC" + Converter.ToString(dataindex)
        Else
            column.Name = name
        End If
        If width = 0 Then width = 46
        column.Caption = caption
        column.Visible = True
        column.VisibleIndex = 2 + dataindex
        column.Width = CInt(width * Skin.monitordpixfactor)
        column.MinWidth = column.Width
        column.MaxWidth = column.Width
        column.Tag = dataindex

        'grouped text center
        column.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        column.AppearanceHeader.Options.UseTextOptions = True

        Return column
    End Function

    ''' <summary>
    ''' The hot state is cleared along with the columns, so no later mouse or draw handler refers to
    ''' a column that is gone.
    ''' </summary>
    Public Sub Reset()
        hotrowhandle = Integer.MinValue
        hotcolumnindex = -1

        gridcontrol.DataSource = Nothing
        gridview.Columns.Clear()
    End Sub

    ''' <summary>
    ''' Turns off the grid's built-in context menus.
    ''' </summary>
    Private Sub gridview_PopupMenuShowing(ByVal sender As Object, ByVal e As PopupMenuShowingEventArgs) Handles gridview.PopupMenuShowing
        e.Allow = False
    End Sub

    ''' <summary>
    ''' The header area is filled dark first; a Nothing column is the empty strip beyond the last
    ''' header and gets only that fill.
    ''' </summary>
    Private Sub gridview_CustomDrawColumnHeader(ByVal sender As Object, ByVal e As ColumnHeaderCustomDrawEventArgs) Handles gridview.CustomDrawColumnHeader
        e.Cache.FillRectangle(Skin.skinfacedarkerbrush, e.Bounds)
        If e.Column Is Nothing Then
            'show empty
            e.Handled = True
        Else
            ' Only data columns, with absolute index above 1, are highlighted under the mouse.
            If hotcolumnindex > 1 AndAlso e.Column.AbsoluteIndex = hotcolumnindex Then
                e.Cache.FillRectangle(hottrackcolor, e.Bounds)
            End If

            'draw column header
            Dim rect As Rectangle = e.Info.CaptionRect
            e.Appearance.DrawString(e.Cache, e.Info.Caption, rect)

            'draw elements
            For Each el As DevExpress.Utils.Drawing.DrawElementInfo In e.Info.InnerElements
                If el.Visible Then DevExpress.Utils.Drawing.ObjectPainter.DrawObject(e.Cache, el.ElementPainter, el.ElementInfo)
            Next

            e.Handled = True
        End If
    End Sub

    Private Sub gridview_CustomDrawCell(ByVal sender As Object, ByVal e As RowCellCustomDrawEventArgs) Handles gridview.CustomDrawCell
        ' Rows without a DataRow behind them keep their default drawing.
        Dim datarow As DataRow = gridview.GetDataRow(e.RowHandle)
        If datarow Is Nothing Then Exit Sub

        Dim hot As Boolean = hotrowhandle = e.RowHandle
        ' Absolute indexes 0 and 1 are the device columns, which only pick up the hot-row color.
        If e.Column.AbsoluteIndex <= 1 Then
            'left columns
            If hot Then e.Appearance.BackColor = hottrackcolor
        Else
            Dim bc, sc As Color
            Dim indicators As Integer
            Dim selected As Boolean

            bc = e.Appearance.BackColor
            ' The DataRow column at the grid column's absolute index holds the bit set, so the
            ' data table must list its columns in the same order as the grid.
            indicators = CInt(datarow(e.Column.AbsoluteIndex))

            'check 'selected' flag
            If (indicators And 1) = 1 Then
                'foreground
                selected = True
                bc = Skin.KNOWNCOLORS.SKINSELECTCOLORMODERN
                ' Odd rows are lightened by 8 per channel so the striping still shows inside
                ' selected cells.
                If e.RowHandle Mod 2 > 0 Then bc = Color.FromArgb(bc.R + 8, bc.G + 8, bc.B + 8)
                If hot Then bc = hottrackcolor

                'check 'current' flag
                sc = bc
                ' Only the focused cell of the focused row gets 20 added per channel.
                If Not gridview.FocusedColumn Is Nothing AndAlso e.RowHandle = gridview.FocusedRowHandle AndAlso e.Column.AbsoluteIndex = gridview.FocusedColumn.AbsoluteIndex Then
                    bc = Color.FromArgb(bc.R + 20, bc.G + 20, bc.B + 20)
                End If
            End If

            e.Appearance.BackColor = bc
            ' The cell is drawn with the chosen background first, and the overlays below are
            ' painted on top of it.
            e.DefaultDraw()

            If selected Then
                'draw separator
                sc = Color.FromArgb(sc.R + 20, sc.G + 20, sc.B + 20)
                Dim separatorpen As New Pen(sc)
                e.Graphics.DrawLine(separatorpen, New Point(e.Bounds.X + e.Bounds.Width, e.Bounds.Y - 1), New Point(e.Bounds.X + e.Bounds.Width, e.Bounds.Y + e.Bounds.Height))
                separatorpen.Dispose()
            End If
            If (indicators And 2) = 2 Then
                'draw exclamation
                Dim sf As New StringFormat
                Dim f As Font
                sf.Alignment = StringAlignment.Center
                sf.LineAlignment = StringAlignment.Center
                f = New Font(gridcontrol.Font, FontStyle.Bold)
                ' The mark is centered both ways in a bold copy of the grid font.
                e.Graphics.DrawString("!", f, Skin.skinmoderngreybrush, e.Bounds, sf)
                f.Dispose()
                sf.Dispose()
            End If

            If (indicators And 4) = 4 Then
                'draw arrow
                Dim xs, ys As Integer
                Dim sm As SmoothingMode

                ' A right triangle in the top-left corner, 6 units per side scaled by DPI; at a
                ' factor of 1.25, CInt(7.5) rounds to 8. The smoothing mode is restored
                ' afterwards, so later drawing is not affected.
                xs = CInt(6.0F * Skin.monitordpixfactor)
                ys = CInt(6.0F * Skin.monitordpiyfactor)
                sm = e.Graphics.SmoothingMode
                e.Graphics.SmoothingMode = SmoothingMode.HighQuality
                e.Graphics.FillPolygon(Skin.skinmoderngreybrush, New Point() {New Point(e.Bounds.X, e.Bounds.Y), New Point(e.Bounds.X, e.Bounds.Y + ys), New Point(e.Bounds.X + xs, e.Bounds.Y)})
                e.Graphics.SmoothingMode = sm
            End If
        End If
    End Sub

    ''' <summary>
    ''' The locals shadow the fields, so the Me. comparisons below tell the new hit apart from the
    ''' stored one.
    ''' </summary>
    Private Sub gridview_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles gridview.MouseMove
        Dim hi As GridHitInfo
        Dim hotrowhandle, hotcolumnindex As Integer
        hi = gridview.CalcHitInfo(e.Location)
        If hi.InRowCell Then hotrowhandle = hi.RowHandle Else hotrowhandle = Integer.MinValue
        If hi.Column Is Nothing Then hotcolumnindex = -1 Else hotcolumnindex = hi.Column.AbsoluteIndex

        If hotrowhandle <> Me.hotrowhandle Then
            'row changed, redraw
            If Me.hotrowhandle <> Integer.MinValue Then gridview.RefreshRow(Me.hotrowhandle)
            Me.hotrowhandle = hotrowhandle
            If Me.hotrowhandle <> Integer.MinValue Then gridview.RefreshRow(Me.hotrowhandle)
        End If

        If hotcolumnindex <> Me.hotcolumnindex Then
            'column changed, redraw
            If Me.hotcolumnindex > -1 Then gridview.InvalidateColumnHeader(gridview.Columns(Me.hotcolumnindex))
            Me.hotcolumnindex = hotcolumnindex
            If Me.hotcolumnindex > -1 Then gridview.InvalidateColumnHeader(gridview.Columns(Me.hotcolumnindex))
        End If
    End Sub

    Private Sub gridview_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridview.MouseLeave
        Dim hrh, hci As Integer
        hrh = Me.hotrowhandle
        hci = Me.hotcolumnindex
        ' The state is cleared before refreshing, so the redraw sees nothing hot.
        hotrowhandle = Integer.MinValue
        hotcolumnindex = -1
        If hrh <> Integer.MinValue Then gridview.RefreshRow(hrh)
        If hci > -1 Then gridview.InvalidateColumnHeader(gridview.Columns(hci))
    End Sub

    Private Sub gridcontrol_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridcontrol.VisibleChanged
        If gridcontrol.Visible Then
            ' Growing the width by one and shrinking it back forces a resize pass, so the grid
            ' lays itself out again when it becomes visible.
            gridcontrol.Width += 1
            gridcontrol.Width -= 1
        End If
    End Sub
End Class
