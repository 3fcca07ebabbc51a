' Stands in for DevExpress (DevExpress.XtraEditors): text, memo, combo box and spin editors
' built on a Windows Forms TextBox, and the scrollable panel.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.Utils.Win
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace XtraEditors

  ''' <summary>
  ''' Base of the editors: holds the edit value and the Properties, paints the background,
  ''' border and buttons.
  ''' </summary>
  Public Class BaseEdit
    Inherits Control
    Implements ISupportInitialize
    Public Event EditValueChanged As EventHandler
    Protected propertiescore As RepositoryItem
    Private editvaluecore As Object
    Private borderstylecore As BorderStyles = BorderStyles.Default

    Public Sub New()
      propertiescore = CreateRepositoryItem()
      propertiescore.owneredit = Me
      SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
    End Sub

    Protected Overridable Function CreateRepositoryItem() As RepositoryItem
      Return New RepositoryItem
    End Function

    Protected Overrides ReadOnly Property DefaultSize As Size
      Get
        Return New Size(100, 20)
      End Get
    End Property

    Public ReadOnly Property Properties As RepositoryItem
      Get
        Return propertiescore
      End Get
    End Property

    ''' <summary>
    ''' The value the editor had when the grid opened it, restored on a cancelled edit.
    ''' </summary>
    Public Property OldEditValue As Object

    Public Overridable Property EditValue As Object
      Get
        Return editvaluecore
      End Get
      Set(value As Object)
        If Equals(value, editvaluecore) Then Return
        editvaluecore = value
        OnEditValueChanged()
      End Set
    End Property

    Protected Overridable Sub OnEditValueChanged()
      RaiseEvent EditValueChanged(Me, EventArgs.Empty)
    End Sub

    Protected Friend Overridable Sub OnPropertiesChanged()
      Invalidate()
    End Sub

    Public Property BorderStyle As BorderStyles
      Get
        Return borderstylecore
      End Get
      Set(value As BorderStyles)
        borderstylecore = value
        OnPropertiesChanged()
        PerformLayout()
      End Set
    End Property

    Public Property [ReadOnly] As Boolean
      Get
        Return propertiescore.ReadOnly
      End Get
      Set(value As Boolean)
        propertiescore.ReadOnly = value
      End Set
    End Property

    Public Overrides Property BackColor As Color
      Get
        If propertiescore Is Nothing Then Return MyBase.BackColor
        Return If(propertiescore.Appearance.Options.UseBackColor, propertiescore.Appearance.BackColor, SystemColors.Window)
      End Get
      Set(value As Color)
        propertiescore.Appearance.BackColor = value
        OnBackColorChanged(EventArgs.Empty)
      End Set
    End Property

    Public Overrides Property ForeColor As Color
      Get
        If propertiescore Is Nothing Then Return MyBase.ForeColor
        If Not Enabled Then Return SystemColors.GrayText
        If propertiescore.ReadOnly AndAlso propertiescore.AppearanceReadOnly.Options.UseForeColor Then Return propertiescore.AppearanceReadOnly.ForeColor
        Return If(propertiescore.Appearance.Options.UseForeColor, propertiescore.Appearance.ForeColor, SystemColors.WindowText)
      End Get
      Set(value As Color)
        propertiescore.Appearance.ForeColor = value
        OnForeColorChanged(EventArgs.Empty)
      End Set
    End Property

    Protected ReadOnly Property BorderWidth As Integer
      Get
        Return If(borderstylecore = BorderStyles.NoBorder, 0, 1)
      End Get
    End Property

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
      Using brush As New SolidBrush(BackColor)
        e.Graphics.FillRectangle(brush, ClientRectangle)
      End Using
      DrawButtons(e.Graphics)
      If BorderWidth > 0 Then ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
      MyBase.OnPaint(e)
    End Sub

    Protected Overridable Sub DrawButtons(g As Graphics)
    End Sub

    Friend Shared Sub DrawArrow(g As Graphics, bounds As Rectangle, down As Boolean, color As Color)
      Dim cx As Integer = bounds.X + bounds.Width \ 2, cy As Integer = bounds.Y + bounds.Height \ 2
      Dim s As Integer = Math.Max(2, Math.Min(4, Math.Min(bounds.Width, bounds.Height) \ 3))
      Dim points() As Point
      If down Then
        points = {New Point(cx - s, cy - s \ 2), New Point(cx + s + 1, cy - s \ 2), New Point(cx, cy + s \ 2 + 1)}
      Else
        points = {New Point(cx - s, cy + s \ 2 + 1), New Point(cx + s + 1, cy + s \ 2 + 1), New Point(cx, cy - s \ 2)}
      End If
      Using brush As New SolidBrush(color)
        g.FillPolygon(brush, points)
      End Using
    End Sub

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
      OnPropertiesChanged()
    End Sub
  End Class

  ''' <summary>
  ''' Single-line editor around a borderless TextBox. Keyboard, mouse and focus of the inner box
  ''' are passed on as the editor's own.
  ''' </summary>
  Public Class TextEdit
    Inherits BaseEdit
    Private WithEvents box As New TextBox With {.BorderStyle = System.Windows.Forms.BorderStyle.None}
    Private settingtext As Boolean
    Private typing As Boolean

    Public Sub New()
      Controls.Add(box)
      OnPropertiesChanged()
    End Sub

    Protected Overrides Function CreateRepositoryItem() As RepositoryItem
      Return New RepositoryItemTextEdit
    End Function

    Public Shadows ReadOnly Property Properties As RepositoryItemTextEdit
      Get
        Return DirectCast(propertiescore, RepositoryItemTextEdit)
      End Get
    End Property

    ''' <summary>
    ''' The inner text box.
    ''' </summary>
    Public ReadOnly Property MaskBox As TextBox
      Get
        Return box
      End Get
    End Property

    Public Overrides Property Text As String
      Get
        Return box.Text
      End Get
      Set(value As String)
        box.Text = value
      End Set
    End Property

    Public Shadows ReadOnly Property Focused As Boolean
      Get
        Return ContainsFocus
      End Get
    End Property

    Public Sub SelectAll()
      box.SelectAll()
    End Sub

    ''' <summary>
    ''' True when typed text is the edit value at once; editors that parse their text take it
    ''' over when the box is left or Enter is pressed.
    ''' </summary>
    Protected Overridable ReadOnly Property LiveText As Boolean
      Get
        Return True
      End Get
    End Property

    Protected Overridable Function FormatValue(value As Object, editing As Boolean) As String
      If value Is Nothing OrElse IsDBNull(value) Then Return ""
      Return If(editing, Convert.ToString(value), Properties.DisplayFormat.GetDisplayText(value))
    End Function

    Protected Overridable Function ParseText(text As String) As Object
      Return text
    End Function

    Protected Overridable ReadOnly Property ButtonsWidth As Integer
      Get
        Return 0
      End Get
    End Property

    ''' <summary>
    ''' Where the buttons at the right edge are drawn and clicked.
    ''' </summary>
    Protected ReadOnly Property buttonbounds As Rectangle
      Get
        Return New Rectangle(ClientSize.Width - BorderWidth - ButtonsWidth, BorderWidth, ButtonsWidth, ClientSize.Height - 2 * BorderWidth)
      End Get
    End Property

    Protected Sub ShowText(editing As Boolean)
      settingtext = True
      box.Text = FormatValue(EditValue, editing)
      settingtext = False
    End Sub

    Protected Sub CommitText(editing As Boolean)
      If Not LiveText Then EditValue = ParseText(box.Text)
      ShowText(editing)
    End Sub

    Protected Overrides Sub OnEditValueChanged()
      If Not typing Then ShowText(box.Focused)
      MyBase.OnEditValueChanged()
    End Sub

    Protected Friend Overrides Sub OnPropertiesChanged()
      If box Is Nothing Then Return
      Dim p As RepositoryItemTextEdit = Properties
      ' A MaxLength of 0 falls back to 32767, the TextBox default, so this stub caps input at that
      ' length. In DevExpress a MaxLength of 0 means the length is not limited.
      box.MaxLength = If(p.MaxLength > 0, p.MaxLength, 32767)
      box.PasswordChar = p.PasswordChar
      box.ReadOnly = p.ReadOnly OrElse (TypeOf p Is RepositoryItemButtonEdit AndAlso DirectCast(p, RepositoryItemButtonEdit).TextEditStyle <> TextEditStyles.Standard)
      box.BackColor = BackColor
      box.ForeColor = ForeColor
      If p.Appearance.Options.UseFont Then box.Font = p.Appearance.Font
      Select Case p.Appearance.TextOptions.HAlignment
        Case HorzAlignment.Center : box.TextAlign = HorizontalAlignment.Center
        Case HorzAlignment.Far : box.TextAlign = HorizontalAlignment.Right
        Case Else : box.TextAlign = HorizontalAlignment.Left
      End Select
      showprompt()
      PerformLayout()
      MyBase.OnPropertiesChanged()
    End Sub

    ''' <summary>
    ''' The null value prompt is painted by the editor while the box is hidden: empty, not
    ''' focused and a prompt set.
    ''' </summary>
    Private Sub showprompt()
      box.Visible = Not (Properties.NullValuePrompt <> "" AndAlso box.Text = "" AndAlso Not box.Focused) AndAlso Not (TypeOf propertiescore Is RepositoryItemButtonEdit AndAlso DirectCast(propertiescore, RepositoryItemButtonEdit).TextEditStyle = TextEditStyles.HideTextEditor)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
      MyBase.OnPaint(e)
      If Not box.Visible AndAlso Properties.NullValuePrompt <> "" AndAlso box.Text = "" Then
        TextRenderer.DrawText(e.Graphics, Properties.NullValuePrompt, Font, box.Bounds, SystemColors.GrayText, TextFormatFlags.Left Or TextFormatFlags.VerticalCenter)
      End If
    End Sub

    Protected Overrides Sub OnLayout(e As LayoutEventArgs)
      MyBase.OnLayout(e)
      If box Is Nothing Then Return
      Dim inner As Integer = BorderWidth + 2
      Dim width As Integer = Math.Max(1, ClientSize.Width - 2 * inner - ButtonsWidth)
      If box.Multiline Then
        box.SetBounds(inner, inner, width, Math.Max(1, ClientSize.Height - 2 * inner))
      Else
        box.SetBounds(inner, Math.Max(0, (ClientSize.Height - box.PreferredHeight) \ 2), width, box.PreferredHeight)
      End If
    End Sub

    Protected Overrides Sub OnGotFocus(e As EventArgs)
      MyBase.OnGotFocus(e)
      box.Visible = True
      box.Focus()
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
      MyBase.OnMouseDown(e)
      If Not box.Focused AndAlso Not box.Visible Then Focus()
    End Sub

    Protected Overrides Sub OnBackColorChanged(e As EventArgs)
      MyBase.OnBackColorChanged(e)
      OnPropertiesChanged()
    End Sub

    Protected Overrides Sub OnForeColorChanged(e As EventArgs)
      MyBase.OnForeColorChanged(e)
      OnPropertiesChanged()
    End Sub

    Protected Overrides Sub OnFontChanged(e As EventArgs)
      MyBase.OnFontChanged(e)
      PerformLayout()
    End Sub

    Protected Overrides Sub OnEnabledChanged(e As EventArgs)
      MyBase.OnEnabledChanged(e)
      OnPropertiesChanged()
    End Sub

    Private Sub box_TextChanged(sender As Object, e As EventArgs) Handles box.TextChanged
      If Not settingtext AndAlso LiveText Then
        typing = True
        EditValue = ParseText(box.Text)
        typing = False
      End If
      showprompt()
      OnTextChanged(e)
    End Sub

    Private Sub box_Enter(sender As Object, e As EventArgs) Handles box.Enter
      If Not LiveText Then ShowText(True)
    End Sub

    Private Sub box_Leave(sender As Object, e As EventArgs) Handles box.Leave
      If Not LiveText Then CommitText(False)
      showprompt()
      Invalidate()
    End Sub

    Private Sub box_KeyDown(sender As Object, e As KeyEventArgs) Handles box.KeyDown
      OnKeyDown(e)
      If Not e.Handled AndAlso e.KeyCode = Keys.Enter AndAlso Not LiveText Then CommitText(True)
    End Sub

    Private Sub box_KeyUp(sender As Object, e As KeyEventArgs) Handles box.KeyUp
      OnKeyUp(e)
    End Sub

    Private Sub box_KeyPress(sender As Object, e As KeyPressEventArgs) Handles box.KeyPress
      OnKeyPress(e)
    End Sub

    Private Function outerargs(e As MouseEventArgs) As MouseEventArgs
      Return New MouseEventArgs(e.Button, e.Clicks, e.X + box.Left, e.Y + box.Top, e.Delta)
    End Function

    Private Sub box_MouseDown(sender As Object, e As MouseEventArgs) Handles box.MouseDown
      OnMouseDown(outerargs(e))
    End Sub

    Private Sub box_MouseUp(sender As Object, e As MouseEventArgs) Handles box.MouseUp
      OnMouseUp(outerargs(e))
    End Sub

    Private Sub box_MouseMove(sender As Object, e As MouseEventArgs) Handles box.MouseMove
      OnMouseMove(outerargs(e))
    End Sub

    Private Sub box_MouseWheel(sender As Object, e As MouseEventArgs) Handles box.MouseWheel
      OnMouseWheel(outerargs(e))
    End Sub

    Private Sub box_Click(sender As Object, e As EventArgs) Handles box.Click
      OnClick(e)
    End Sub

    Private Sub box_DoubleClick(sender As Object, e As EventArgs) Handles box.DoubleClick
      OnDoubleClick(e)
    End Sub
  End Class

  Public Class MemoEdit
    Inherits TextEdit

    Public Sub New()
      MaskBox.Multiline = True
      MaskBox.AcceptsReturn = True
      MaskBox.WordWrap = True
      OnPropertiesChanged()
    End Sub

    Protected Overrides Function CreateRepositoryItem() As RepositoryItem
      Return New RepositoryItemMemoEdit
    End Function

    Public Shadows ReadOnly Property Properties As RepositoryItemMemoEdit
      Get
        Return DirectCast(propertiescore, RepositoryItemMemoEdit)
      End Get
    End Property

    Protected Friend Overrides Sub OnPropertiesChanged()
      If MaskBox IsNot Nothing Then MaskBox.ScrollBars = Properties.ScrollBars
      MyBase.OnPropertiesChanged()
    End Sub
  End Class

  ''' <summary>
  ''' Text editor with a drop-down list of Properties.Items. SelectedIndex is the position of the
  ''' edit value among the items.
  ''' </summary>
  Public Class ComboBoxEdit
    Inherits TextEdit
    Implements IPopupControl
    Public Event SelectedIndexChanged As EventHandler
    Public Event Popup As EventHandler
    Private lastindex As Integer = -1
    Private popupcore As Form
    Private WithEvents list As ListBox
    Private closedat As Date

    Protected Overrides Function CreateRepositoryItem() As RepositoryItem
      Return New RepositoryItemComboBox
    End Function

    Public Shadows ReadOnly Property Properties As RepositoryItemComboBox
      Get
        Return DirectCast(propertiescore, RepositoryItemComboBox)
      End Get
    End Property

    Public Property SelectedIndex As Integer
      Get
        Return Properties.Items.IndexOf(EditValue)
      End Get
      Set(value As Integer)
        EditValue = If(value >= 0 AndAlso value < Properties.Items.Count, Properties.Items(value), Nothing)
      End Set
    End Property

    Public Property SelectedItem As Object
      Get
        Dim index As Integer = SelectedIndex
        Return If(index >= 0, Properties.Items(index), Nothing)
      End Get
      Set(value As Object)
        EditValue = value
      End Set
    End Property

    Protected Overrides Sub OnEditValueChanged()
      MyBase.OnEditValueChanged()
      Dim index As Integer = SelectedIndex
      If index <> lastindex Then
        lastindex = index
        RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
      End If
    End Sub

    Public ReadOnly Property PopupWindow As Control Implements IPopupControl.PopupWindow
      Get
        Return popupcore
      End Get
    End Property

    Public ReadOnly Property IsPopupOpen As Boolean
      Get
        Return popupcore IsNot Nothing AndAlso popupcore.Visible
      End Get
    End Property

    Protected Overrides ReadOnly Property ButtonsWidth As Integer
      Get
        Return Math.Min(18, ClientSize.Height)
      End Get
    End Property

    Protected Overrides Sub DrawButtons(g As Graphics)
      DrawArrow(g, buttonbounds, True, If(Enabled, ForeColor, SystemColors.GrayText))
    End Sub

    ''' <summary>
    ''' Opens the list in a borderless window under the editor (above it where the screen ends);
    ''' the list takes the keyboard, and the window closes when it loses the activation.
    ''' </summary>
    Public Sub ShowPopup()
      If IsPopupOpen OrElse Properties.Items.Count = 0 Then Return
      Dim dropdown As AppearanceObject = Properties.AppearanceDropDown
      list = New ListBox With {.BorderStyle = System.Windows.Forms.BorderStyle.None, .IntegralHeight = False, .Font = Font, .Dock = DockStyle.Fill}
      list.BackColor = If(dropdown.Options.UseBackColor, dropdown.BackColor, BackColor)
      list.ForeColor = If(dropdown.Options.UseForeColor, dropdown.ForeColor, ForeColor)
      Dim popupwidth As Integer = Width
      For Each item As Object In Properties.Items
        list.Items.Add(item)
        popupwidth = Math.Max(popupwidth, TextRenderer.MeasureText(Convert.ToString(item), Font).Width + SystemInformation.VerticalScrollBarWidth + 8)
      Next
      list.SelectedIndex = SelectedIndex
      Dim size As New Size(popupwidth, Math.Min(Properties.Items.Count, Math.Max(1, Properties.DropDownRows)) * list.ItemHeight + 2)
      Dim place As Point = PointToScreen(New Point(0, Height))
      If place.Y + size.Height > Screen.FromControl(Me).WorkingArea.Bottom Then place.Y -= Height + size.Height
      Dim window As New Form With {.FormBorderStyle = FormBorderStyle.None, .ShowInTaskbar = False, .StartPosition = FormStartPosition.Manual, .Padding = New Padding(1), .BackColor = SystemColors.ControlDark, .Bounds = New Rectangle(place, size)}
      window.Controls.Add(list)
      AddHandler window.Deactivate, Sub() ClosePopup()
      popupcore = window
      window.Show(FindForm())
      window.Bounds = New Rectangle(place, size)
      list.Focus()
      RaiseEvent Popup(Me, EventArgs.Empty)
    End Sub

    Public Sub ClosePopup()
      If popupcore Is Nothing Then Return
      Dim window As Form = popupcore
      popupcore = Nothing
      closedat = Date.Now
      window.Close()
      window.Dispose()
    End Sub

    Private Sub choose()
      Dim index As Integer = list.SelectedIndex
      ClosePopup()
      If index >= 0 Then SelectedIndex = index
      Focus()
    End Sub

    Private Sub list_MouseClick(sender As Object, e As MouseEventArgs) Handles list.MouseClick
      choose()
    End Sub

    Private Sub list_MouseMove(sender As Object, e As MouseEventArgs) Handles list.MouseMove
      Dim index As Integer = list.IndexFromPoint(e.Location)
      If index >= 0 AndAlso index <> list.SelectedIndex Then list.SelectedIndex = index
    End Sub

    Private Sub list_KeyDown(sender As Object, e As KeyEventArgs) Handles list.KeyDown
      If e.KeyCode = Keys.Enter Then
        choose()
      ElseIf e.KeyCode = Keys.Escape OrElse e.KeyCode = Keys.Tab Then
        ClosePopup()
        Focus()
      End If
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
      MyBase.OnMouseDown(e)
      If e.Button <> MouseButtons.Left OrElse [ReadOnly] Then Return
      If buttonbounds.Contains(e.Location) OrElse Properties.TextEditStyle <> TextEditStyles.Standard Then
        ' A click that has just taken the activation from the list, and so closed it, leaves it closed.
        If IsPopupOpen Then ClosePopup() Else If (Date.Now - closedat).TotalMilliseconds > 300 Then ShowPopup()
      End If
    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
      MyBase.OnKeyDown(e)
      If e.Handled OrElse [ReadOnly] Then Return
      If e.KeyCode = Keys.F4 OrElse (e.KeyCode = Keys.Down AndAlso e.Alt) Then
        ShowPopup()
        e.Handled = True
      ElseIf (e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.Up) AndAlso Properties.Items.Count > 0 Then
        SelectedIndex = Math.Max(0, Math.Min(Properties.Items.Count - 1, SelectedIndex + If(e.KeyCode = Keys.Down, 1, -1)))
        e.Handled = True
      End If
    End Sub
  End Class

  ''' <summary>
  ''' Numeric editor with up and down buttons, the arrow keys and the mouse wheel. Typed text is
  ''' taken over, rounded and limited when the box is left or Enter is pressed.
  ''' </summary>
  Public Class SpinEdit
    Inherits TextEdit

    Public Sub New()
      EditValue = 0D
    End Sub

    Protected Overrides Function CreateRepositoryItem() As RepositoryItem
      Return New RepositoryItemSpinEdit
    End Function

    Public Shadows ReadOnly Property Properties As RepositoryItemSpinEdit
      Get
        Return DirectCast(propertiescore, RepositoryItemSpinEdit)
      End Get
    End Property

    Public Property Value As Decimal
      Get
        Return If(EditValue Is Nothing OrElse IsDBNull(EditValue), 0D, Convert.ToDecimal(EditValue))
      End Get
      Set(value As Decimal)
        EditValue = value
      End Set
    End Property

    Protected Overrides ReadOnly Property LiveText As Boolean
      Get
        Return False
      End Get
    End Property

    Protected Overrides Function ParseText(text As String) As Object
      Dim result As Decimal
      If Not Decimal.TryParse(text.Trim(), result) Then Return Value
      Return Properties.CheckValue(result)
    End Function

    Protected Overrides ReadOnly Property ButtonsWidth As Integer
      Get
        Return Math.Min(18, ClientSize.Height)
      End Get
    End Property

    Protected Overrides Sub DrawButtons(g As Graphics)
      Dim r As Rectangle = buttonbounds
      Dim color As Color = If(Enabled, ForeColor, SystemColors.GrayText)
      DrawArrow(g, New Rectangle(r.X, r.Y, r.Width, r.Height \ 2), False, color)
      DrawArrow(g, New Rectangle(r.X, r.Y + r.Height \ 2, r.Width, r.Height - r.Height \ 2), True, color)
    End Sub

    Private Sub spin(steps As Integer)
      If [ReadOnly] Then Return
      Value = Properties.CheckValue(Convert.ToDecimal(ParseText(Text)) + steps * Properties.Increment)
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
      MyBase.OnMouseDown(e)
      Dim r As Rectangle = buttonbounds
      If e.Button = MouseButtons.Left AndAlso r.Contains(e.Location) Then spin(If(e.Y < r.Y + r.Height \ 2, 1, -1))
    End Sub

    Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
      MyBase.OnMouseWheel(e)
      If ContainsFocus Then spin(Math.Sign(e.Delta))
    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
      MyBase.OnKeyDown(e)
      If e.Handled Then Return
      If e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
        spin(If(e.KeyCode = Keys.Up, 1, -1))
        e.Handled = True
      End If
    End Sub
  End Class

  ''' <summary>
  ''' Auto-scrolling panel. With AlwaysScrollActiveControlIntoView off, a child that gets the
  ''' focus is not scrolled into view; ScrollControlIntoView always scrolls.
  ''' </summary>
  Public Class XtraScrollableControl
    Inherits ScrollableControl
    Public Property AlwaysScrollActiveControlIntoView As Boolean = True

    Public Sub New()
      AutoScroll = True
    End Sub

    Protected Overrides Function ScrollToControl(activecontrol As Control) As Point
      If AlwaysScrollActiveControlIntoView Then Return MyBase.ScrollToControl(activecontrol)
      Return AutoScrollPosition
    End Function

    Public Shadows Sub ScrollControlIntoView(control As Control)
      Dim r As Rectangle = control.Bounds
      Dim x As Integer = -AutoScrollPosition.X, y As Integer = -AutoScrollPosition.Y
      If r.Right > ClientSize.Width Then x += Math.Min(r.Left, r.Right - ClientSize.Width)
      If r.Left < 0 Then x += r.Left
      If r.Bottom > ClientSize.Height Then y += Math.Min(r.Top, r.Bottom - ClientSize.Height)
      If r.Top < 0 Then y += r.Top
      AutoScrollPosition = New Point(x, y)
    End Sub
  End Class

End Namespace
