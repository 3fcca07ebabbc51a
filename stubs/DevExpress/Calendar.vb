' Stands in for DevExpress (DevExpress.XtraEditors.Controls.CalendarControl): a self-painted
' month calendar with single or multiple (range) selection.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Globalization
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository

Namespace XtraEditors.Controls

  ''' <summary>
  ''' Shows one month. The selection runs from SelectionStart up to, not including,
  ''' SelectionEnd. A click selects one day; in Multiple mode a drag or a Shift-click extends the
  ''' range from the day first clicked.
  ''' </summary>
  Public Class CalendarControl
    Inherits Control
    Public ReadOnly Property Appearance As New AppearanceObject
    Public ReadOnly Property CalendarTimeProperties As New RepositoryItemButtonEdit
    Public Property BorderStyle As BorderStyles = BorderStyles.Default
    Public Property SelectionMode As CalendarSelectionMode
    Public Property SyncSelectionWithEditValue As Boolean = True
    Private month As Date = Date.Today.AddDays(1 - Date.Today.Day)
    Private startcore As Date = Date.Today
    Private endcore As Date = Date.Today.AddDays(1)
    Private anchor As Date = Date.Today
    Private editvaluecore As Object
    Private dragging As Boolean
    Private dragday As Date

    Public Sub New()
      SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
    End Sub

    Public ReadOnly Property SelectionStart As Date
      Get
        Return startcore
      End Get
    End Property

    Public ReadOnly Property SelectionEnd As Date
      Get
        Return endcore
      End Get
    End Property

    Public Sub SetSelection(day As Date)
      SetSelection(day, day.Date.AddDays(1))
    End Sub

    Public Sub SetSelection(start As Date, [end] As Date)
      startcore = start.Date
      endcore = If([end].Date > startcore, [end].Date, startcore.AddDays(1))
      anchor = startcore
      month = startcore.AddDays(1 - startcore.Day)
      Invalidate()
    End Sub

    Public Property EditValue As Object
      Get
        Return editvaluecore
      End Get
      Set(value As Object)
        editvaluecore = value
        If TypeOf value Is Date Then
          Dim day As Date = DirectCast(value, Date).Date
          month = day.AddDays(1 - day.Day)
          If SyncSelectionWithEditValue Then SetSelection(day)
        End If
        Invalidate()
      End Set
    End Property

    Private ReadOnly Property cellsize As Size
      Get
        Return New Size(Math.Max(1, ClientSize.Width \ 7), Math.Max(1, ClientSize.Height \ 8))
      End Get
    End Property

    Private ReadOnly Property firstshown As Date
      Get
        Dim offset As Integer = (CInt(month.DayOfWeek) - CInt(CultureInfo.CurrentCulture.DateTimeFormat.FirstDayOfWeek) + 7) Mod 7
        Return month.AddDays(-offset)
      End Get
    End Property

    Private Function daybounds(index As Integer) As Rectangle
      Dim c As Size = cellsize
      Return New Rectangle((index Mod 7) * c.Width, (2 + index \ 7) * c.Height, c.Width, c.Height)
    End Function

    Private Function dayat(p As Point) As Date?
      Dim c As Size = cellsize
      Dim row As Integer = p.Y \ c.Height - 2, column As Integer = p.X \ c.Width
      If row < 0 OrElse row > 5 OrElse column < 0 OrElse column > 6 Then Return Nothing
      Return firstshown.AddDays(row * 7 + column)
    End Function

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
      Dim g As Graphics = e.Graphics
      Dim back As Color = If(Appearance.Options.UseBackColor, Appearance.BackColor, SystemColors.Window)
      Dim fore As Color = If(Appearance.Options.UseForeColor, Appearance.ForeColor, If(back.GetBrightness() < 0.5F, Color.Gainsboro, SystemColors.WindowText))
      Dim faded As Color = Color.FromArgb((CInt(fore.R) + back.R) \ 2, (CInt(fore.G) + back.G) \ 2, (CInt(fore.B) + back.B) \ 2)
      Dim c As Size = cellsize
      Dim center As TextFormatFlags = TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter
      g.Clear(back)
      Dim header As New Rectangle(0, 0, ClientSize.Width, c.Height)
      TextRenderer.DrawText(g, month.ToString("MMMM yyyy"), Font, header, fore, center)
      Using brush As New SolidBrush(fore)
        Dim cy As Integer = c.Height \ 2, lx As Integer = c.Width \ 2, rx As Integer = ClientSize.Width - c.Width \ 2
        g.FillPolygon(brush, {New Point(lx + 3, cy - 5), New Point(lx + 3, cy + 5), New Point(lx - 3, cy)})
        g.FillPolygon(brush, {New Point(rx - 3, cy - 5), New Point(rx - 3, cy + 5), New Point(rx + 3, cy)})
      End Using
      Dim names() As String = CultureInfo.CurrentCulture.DateTimeFormat.ShortestDayNames
      Dim first As Integer = CInt(CultureInfo.CurrentCulture.DateTimeFormat.FirstDayOfWeek)
      For i As Integer = 0 To 6
        TextRenderer.DrawText(g, names((first + i) Mod 7), Font, New Rectangle(i * c.Width, c.Height, c.Width, c.Height), faded, center)
      Next
      Dim day As Date = firstshown
      For i As Integer = 0 To 41
        Dim r As Rectangle = daybounds(i)
        If day >= startcore AndAlso day < endcore Then g.FillRectangle(SystemBrushes.Highlight, r)
        If day = Date.Today Then ControlPaint.DrawBorder(g, r, fore, ButtonBorderStyle.Solid)
        Dim color As Color = If(day >= startcore AndAlso day < endcore, SystemColors.HighlightText, If(day.Month = month.Month, fore, faded))
        TextRenderer.DrawText(g, day.Day.ToString(), Font, r, color, center)
        day = day.AddDays(1)
      Next
      If BorderStyle <> BorderStyles.NoBorder Then ControlPaint.DrawBorder(g, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
    End Sub

    Private Sub selectday(day As Date, extend As Boolean)
      If SelectionMode = CalendarSelectionMode.Multiple AndAlso extend Then
        startcore = If(day < anchor, day, anchor)
        endcore = If(day < anchor, anchor, day).AddDays(1)
      Else
        anchor = day
        startcore = day
        endcore = day.AddDays(1)
      End If
      Invalidate()
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
      Dim args As DXMouseEventArgs = DXMouseEventArgs.GetMouseArgs(e)
      MyBase.OnMouseDown(args)
      If args.Handled OrElse e.Button <> MouseButtons.Left Then Return
      Focus()
      Dim c As Size = cellsize
      If e.Y < c.Height Then
        If e.X < c.Width Then month = month.AddMonths(-1)
        If e.X >= ClientSize.Width - c.Width Then month = month.AddMonths(1)
        Invalidate()
        Return
      End If
      Dim day As Date? = dayat(e.Location)
      If day Is Nothing Then Return
      selectday(day.Value, (ModifierKeys And Keys.Shift) = Keys.Shift)
      dragging = SelectionMode = CalendarSelectionMode.Multiple
      dragday = day.Value
    End Sub

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
      MyBase.OnMouseMove(e)
      If Not dragging Then Return
      Dim day As Date? = dayat(e.Location)
      If day IsNot Nothing AndAlso day.Value <> dragday Then
        dragday = day.Value
        selectday(day.Value, True)
      End If
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
      MyBase.OnMouseUp(e)
      Dim wasdragging As Boolean = dragging
      dragging = False
      If wasdragging OrElse (e.Button = MouseButtons.Left AndAlso dayat(e.Location) IsNot Nothing) Then
        ' A click or a drag writes the field behind EditValue directly, so no change notice
        ' reaches the owner. The DevExpress CalendarControl raises EditValueChanged when the user
        ' picks a date.
        editvaluecore = startcore
        If startcore.Month <> month.Month OrElse startcore.Year <> month.Year Then
          month = startcore.AddDays(1 - startcore.Day)
          Invalidate()
        End If
      End If
    End Sub
  End Class

End Namespace
