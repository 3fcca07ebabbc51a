' Builds the columns of a replay grid (a device id column, a device name column, then one
' fixed-width column per data index) and custom-draws each data cell from bit flags in its integer
' value. Data cells are read by the column's AbsoluteIndex, so each column's position must match
' the position of its field in the bound DataRow. It also tracks the row under the mouse and
' repaints only the rows that gain or lose that hover color. Reset clears the binding, the columns
' and the hover state.
Imports atscomm

Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraGrid
Imports DevExpress.Utils


Public Class cReplayGridHelper

  Private gridcontrolcore As GridControl
  Private WithEvents gridviewcore As GridView

  ''' <summary>
  ''' Handle of the row under the mouse; Integer.MinValue means no row is hot.
  ''' </summary>
  Private hotrowhandle As Integer = Integer.MinValue
  Private hottrackcolor As Color = Color.SlateBlue

  Public Sub New(ByVal control As GridControl, ByVal view As GridView)
    Me.gridcontrolcore = control
    Me.gridviewcore = view
  End Sub

  Public Sub Repaint()
    gridviewcore.Invalidate()
    gridviewcore.LayoutChanged()
  End Sub

  ''' <summary>
  ''' Index 0 gives the fixed, left-pinned id column (default width 36); any other index gives the
  ''' resizable name column (default width 140). Widths are scaled by the DPI factor, so 36 at 1.25
  ''' becomes 45. Tag -1 marks a column that is not a data column.
  ''' </summary>
  Public Function CreateDeviceColumn(index As Integer, caption As String, Optional ByVal width As Integer = 0) As GridColumn

    Dim result = New GridColumn

    If index = 0 Then
      If width = 0 Then
        width = 36
      End If

      result.Name = "deviceidcolumn"
      result.Caption = caption
      result.FieldName = "deviceid"
      result.Visible = True
      result.VisibleIndex = 0
      result.Fixed = FixedStyle.Left

      result.Width = width * atsskin.mMaster.monitordpixfactor
      result.MinWidth = result.Width
      result.MaxWidth = result.Width
      result.Tag = -1
    Else
      If width = 0 Then
        width = 140
      End If

      result.Name = "devicenamecolumn"
      result.Caption = caption
      result.FieldName = "devicename"
      result.Visible = True
      result.VisibleIndex = 1
      result.Width = width * atsskin.mMaster.monitordpixfactor
      result.Tag = -1
    End If

    Return result

  End Function

  ''' <summary>
  ''' Returns a column without adding it to the view. It is named after the view plus "_DC" and the
  ''' index unless a name is given, is placed after the two device columns, is locked to its scaled
  ''' width (default 42), and keeps the data index in Tag.
  ''' </summary>
  Public Function CreateDataColumn(ByVal dataindex As Integer, ByVal caption As String, Optional ByVal name As String = "", Optional ByVal width As Integer = 0) As GridColumn
    Dim result As New GridColumn

    If name = "" Then
      result.Name = gridviewcore.Name & "_DC" & cConvert.ToString(dataindex)
    Else
      result.Name = name
    End If
    If width = 0 Then
      width = 42
    End If
    result.Caption = caption
    result.Visible = True
    result.VisibleIndex = 2 + dataindex
    result.Width = width * atsskin.mMaster.monitordpixfactor
    result.MinWidth = result.Width
    result.MaxWidth = result.Width
    result.Tag = dataindex
    result.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
    result.AppearanceHeader.Options.UseTextOptions = True

    Return result

  End Function

  Public Sub Reset()
    hotrowhandle = Integer.MinValue
    gridcontrolcore.DataSource = Nothing

    Me.gridviewcore.Columns.Clear()
  End Sub

  Private Sub gridview_PopupMenuShowing(sender As Object, e As PopupMenuShowingEventArgs) Handles gridviewcore.PopupMenuShowing
    e.Allow = False
  End Sub

  Private Sub gridview_CustomDrawCell(sender As Object, e As RowCellCustomDrawEventArgs) Handles gridviewcore.CustomDrawCell

    Dim backcolor As Color = atsskin.mMaster.KNOWNCOLORS.SKINFACEDARKCOLOR

    Dim dt As DataRow = CType(gridviewcore, GridView).GetDataRow(e.RowHandle)
    If dt Is Nothing Then
      Exit Sub
    End If

    Dim hot As Boolean = (hotrowhandle = e.RowHandle)
    ' The two device columns get alternating and hover back colors only; since Handled stays
    ' False, default drawing still paints them.
    If e.Column.AbsoluteIndex <= 1 Then
      If (e.RowHandle Mod 2) = 1 Then
        backcolor = atsskin.mMaster.KNOWNCOLORS.SKINFACEPRESSCOLOR
      End If
      e.Appearance.BackColor = backcolor

      If hot Then
        e.Appearance.BackColor = Me.hottrackcolor
      End If

      Exit Sub
    End If

    ' The value is read from the DataRow field at the column's own absolute index.
    Dim value As Integer = CInt(dt(e.Column.AbsoluteIndex))

    ' Bit 1 marks the cell with the select color: 10 lighter per channel on even rows, the hover
    ' color on the hot row, and a further 30 lighter on the focused cell.
    If (value And &H1) = 1 Then
      backcolor = atsskin.mMaster.KNOWNCOLORS.SKINSELECTCOLORMODERN
      If (e.RowHandle Mod 2) = 0 Then
        ' even
        backcolor = Color.FromArgb(backcolor.R + 10, backcolor.G + 10, backcolor.B + 10)
      End If

      If hot Then
        backcolor = Me.hottrackcolor
      End If

      If Me.gridviewcore.FocusedColumn IsNot Nothing Then
        If e.RowHandle = gridviewcore.FocusedRowHandle AndAlso e.Column.AbsoluteIndex = gridviewcore.FocusedColumn.AbsoluteIndex Then
          backcolor = Color.FromArgb(backcolor.R + 30, backcolor.G + 30, backcolor.B + 30)
        End If
      End If

    Else
      If (e.RowHandle Mod 2) = 1 Then
        backcolor = atsskin.mMaster.KNOWNCOLORS.SKINFACEPRESSCOLOR
      End If
    End If

    e.Appearance.BackColor = backcolor
    ' The cell is drawn first, so the overlay marks below appear on top of it.
    e.DefaultDraw()

    ' Bit 2 adds a bold "!" centered in the cell.
    If (value And &H2) = &H2 Then
      Dim sf As New Drawing.StringFormat
      sf.Alignment = StringAlignment.Center
      sf.LineAlignment = StringAlignment.Center
      Dim f As Font = New Font(gridcontrolcore.Font, FontStyle.Bold)
      e.Graphics.DrawString("!", f, atsskin.mMaster.skinmoderngreybrush, e.Bounds, sf)
      f.Dispose()
      sf.Dispose()
    End If

    ' Bit 4 adds a small triangle in the top-left corner, 6 units per side, scaled per axis by the
    ' DPI factors; the smoothing mode is restored afterward.
    If (value And &H4) = &H4 Then
      Dim w As Integer = 6 * atsskin.mMaster.monitordpixfactor
      Dim h As Integer = 6 * atsskin.mMaster.monitordpiyfactor
      Dim smode As Drawing2D.SmoothingMode

      smode = e.Graphics.SmoothingMode
      e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality

      e.Graphics.FillPolygon(atsskin.mMaster.skinmoderngreybrush, New Point() {New Point(e.Bounds.X, e.Bounds.Y), New Point(e.Bounds.X, e.Bounds.Y + h), New Point(e.Bounds.X + w, e.Bounds.Y)})

      e.Graphics.SmoothingMode = smode

    End If

  End Sub

  ''' <summary>
  ''' When the hot row changes, only the old and new rows are refreshed, so CustomDrawCell repaints
  ''' them with or without the hover color.
  ''' </summary>
  Private Sub gridview_MouseMove(sender As Object, e As MouseEventArgs) Handles gridviewcore.MouseMove

    Dim hitinfo As GridHitInfo = gridviewcore.CalcHitInfo(e.Location)

    Dim newhotrowhandle As Integer

    If hitinfo.InRowCell Then
      newhotrowhandle = hitinfo.RowHandle
    Else
      newhotrowhandle = Integer.MinValue
    End If

    If newhotrowhandle = hotrowhandle Then
      Exit Sub
    End If

    If hotrowhandle <> Integer.MinValue Then
      Me.gridviewcore.RefreshRow(hotrowhandle)
    End If

    If newhotrowhandle <> Integer.MinValue Then
      Me.gridviewcore.RefreshRow(newhotrowhandle)
    End If

    hotrowhandle = newhotrowhandle

  End Sub

  ''' <summary>
  ''' Leaving the grid clears the hover state and repaints the row that had it.
  ''' </summary>
  Private Sub gridview_MouseLeave(sender As Object, e As EventArgs) Handles gridviewcore.MouseLeave
    If hotrowhandle <> Integer.MinValue Then
      Me.gridviewcore.RefreshRow(hotrowhandle)
    End If

    hotrowhandle = Integer.MinValue
  End Sub

End Class
