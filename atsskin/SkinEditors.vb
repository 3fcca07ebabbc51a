Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

''' <summary>Skin colours and border of the editors.</summary>
Friend Module EditorSkin

    ''' <summary>
    ''' Wires an editor into the skin: it applies the skin colours, adds a border drawn after each
    ''' paint, and repaints on Enter and Leave. The repaint makes the border switch between the
    ''' focus colour and the normal colour at once, not on the next unrelated repaint. Every skinned
    ''' editor below calls this from its constructor.
    ''' </summary>
    Friend Sub attach(edit As BaseEdit)
        colour(edit, True)
        AddHandler edit.Paint, AddressOf paintborder
        AddHandler edit.Enter, Sub(sender As Object, e As EventArgs) edit.Invalidate()
        AddHandler edit.Leave, Sub(sender As Object, e As EventArgs) edit.Invalidate()
    End Sub

    ''' <summary>Gives the editor the skin colours, or with skin off takes them away again.</summary>
    Friend Sub colour(edit As BaseEdit, skin As Boolean)
        ' With skin False, each colour goes back to Color.Empty, which leaves that appearance to
        ' the editor's defaults. The border from attach stays, because its Paint handler is not
        ' removed here.
        edit.Properties.Appearance.BackColor = If(skin, KNOWNCOLORS.SKINFACEPRESSCOLOR, Color.Empty)
        edit.Properties.Appearance.ForeColor = If(skin, KNOWNCOLORS.SKINTEXTCOLOR, Color.Empty)
        edit.Properties.AppearanceReadOnly.ForeColor = If(skin, KNOWNCOLORS.SKINTEXTLOWCOLOR, Color.Empty)
        edit.Invalidate()
    End Sub

    ''' <summary>
    ''' Runs after the editor has painted, so the one-pixel rectangle lies on top of the editor's
    ''' own edge. ContainsFocus is also true when the inner text box, rather than the editor itself,
    ''' has the focus.
    ''' </summary>
    Private Sub paintborder(sender As Object, e As PaintEventArgs)
        Dim edit As BaseEdit = DirectCast(sender, BaseEdit)
        ' Editors without a border, such as a SkinTextBox with InPlaceEditor set, get no
        ' rectangle.
        If edit.BorderStyle = BorderStyles.NoBorder Then Return
        Using pen As New Pen(If(edit.ContainsFocus, KNOWNCOLORS.SKINSELECTCOLORMODERN, KNOWNCOLORS.SKINFACELIGHTCOLOR))
            ' Width - 1 and Height - 1 keep the right and bottom lines inside the control: a 100
            ' by 20 editor gets lines at x 0 and 99 and at y 0 and 19.
            e.Graphics.DrawRectangle(pen, 0, 0, edit.Width - 1, edit.Height - 1)
        End Using
    End Sub

End Module

''' <summary>
''' Skinned single line editor. BlockPaste refuses pasted text, AllowReset lets Escape bring back
''' the text the box had when it took the focus, InPlaceEditor drops the border.
''' </summary>
Public Class SkinTextBox
    Inherits TextEdit

    Public Enum SkinStatus
        NORMAL
    End Enum

    ''' <summary>
    ''' Backing field read by OnKeyDown; its setter also switches the inner text box's shortcuts.
    ''' </summary>
    Private blockpasteproperty As Boolean
    ''' <summary>
    ''' Text captured at the last Enter; Escape with AllowReset puts it back.
    ''' </summary>
    Private entrytext As String = ""

    Public Property AllowReset As Boolean
    Public Property Status As SkinStatus

    Public Sub New()
        attach(Me)
    End Sub

    Public Property BlockPaste As Boolean
        Get
            Return blockpasteproperty
        End Get
        Set(value As Boolean)
            blockpasteproperty = value
            ' ShortcutsEnabled False stops the inner TextBox's own clipboard keys and context
            ' menu. OnKeyDown additionally catches Ctrl+V and Shift+Insert.
            MaskBox.ShortcutsEnabled = Not value
        End Set
    End Property

    Public Property InPlaceEditor As Boolean
        Get
            ' Read back from BorderStyle, so setting BorderStyle to NoBorder directly also makes
            ' this True.
            Return BorderStyle = BorderStyles.NoBorder
        End Get
        Set(value As Boolean)
            BorderStyle = If(value, BorderStyles.NoBorder, BorderStyles.Default)
        End Set
    End Property

    Protected Overrides Sub OnEnter(e As EventArgs)
        ' Saved before the base call, so handlers of Enter already see entrytext holding the text
        ' being entered.
        entrytext = Text
        MyBase.OnEnter(e)
    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        ' Both paste keys are swallowed, and SuppressKeyPress keeps the key from reaching the
        ' inner text box. With BlockPaste on, Ctrl+V does nothing while Ctrl+C still goes on to
        ' the base.
        If blockpasteproperty AndAlso ((e.Control AndAlso e.KeyCode = Keys.V) OrElse (e.Shift AndAlso e.KeyCode = Keys.Insert)) Then
            e.Handled = True
            e.SuppressKeyPress = True
        ElseIf AllowReset AndAlso e.KeyCode = Keys.Escape AndAlso Text <> entrytext Then
            Text = entrytext
            MaskBox.SelectAll()
            e.Handled = True
        End If
        ' The base runs for every key, with Handled already set where a key was consumed.
        MyBase.OnKeyDown(e)
    End Sub

End Class

''' <summary>Skinned single line editor, as SkinTextBox.</summary>
Public Class SkinTextEdit
    Inherits SkinTextBox
End Class

''' <summary>
''' Skinned multi line editor. AutoVerticalScroll shows the vertical scroll bar only while the text
''' is taller than the box; CustomWrap breaks lines only where the text has line breaks.
''' </summary>
Public Class SkinMemoBox
    Inherits MemoEdit

    Private autoverticalscrollproperty As Boolean

    Public Sub New()
        attach(Me)
    End Sub

    Public Property CustomWrap As Boolean
        Get
            Return Not MaskBox.WordWrap
        End Get
        Set(value As Boolean)
            ' CustomWrap is the inverse of WordWrap. Changing the wrapping changes the text's
            ' height, so the scroll bar is checked again.
            MaskBox.WordWrap = Not value
            updatescroll()
        End Set
    End Property

    Public Property AutoVerticalScroll As Boolean
        Get
            Return autoverticalscrollproperty
        End Get
        Set(value As Boolean)
            autoverticalscrollproperty = value
            updatescroll()
        End Set
    End Property

    ''' <summary>
    ''' Measures the text as the inner box lays it out and shows the vertical bar only when that
    ''' height exceeds the client height. For example, text needing 75 pixels in a box 60 pixels
    ''' high gets ScrollBars.Vertical, and at 50 pixels it gets ScrollBars.None. With
    ''' AutoVerticalScroll off, it returns at once and ScrollBars keeps its last value.
    ''' </summary>
    Private Sub updatescroll()
        If Not autoverticalscrollproperty Then Return
        Dim box As TextBox = MaskBox
        ' WordBreak is added only when the box wraps, so the measurement breaks lines where the
        ' box does.
        Dim flags As TextFormatFlags = TextFormatFlags.TextBoxControl Or If(box.WordWrap, TextFormatFlags.WordBreak, TextFormatFlags.Default)
        ' The extra "x" makes a trailing line break count as a line of its own. A width of at
        ' least 1 covers a box not yet laid out, and the unbounded height lets the whole text be
        ' measured.
        Dim needed As Integer = TextRenderer.MeasureText(box.Text & "x", box.Font, New Size(Math.Max(1, box.ClientSize.Width), Integer.MaxValue), flags).Height
        Dim bars As ScrollBars = If(needed > box.ClientSize.Height, ScrollBars.Vertical, ScrollBars.None)
        ' Assigned only on a change, so an unchanged result does not reassign ScrollBars on every
        ' keystroke.
        If Properties.ScrollBars <> bars Then Properties.ScrollBars = bars
    End Sub

    Protected Overrides Sub OnTextChanged(e As EventArgs)
        updatescroll()
        MyBase.OnTextChanged(e)
    End Sub

    Protected Overrides Sub OnSizeChanged(e As EventArgs)
        ' The base runs first, so ClientSize already holds the new size when measured.
        MyBase.OnSizeChanged(e)
        updatescroll()
    End Sub

End Class

''' <summary>
''' Skinned drop-down list. AddItemWithCare adds an item that stays apart from any other item of
''' the same text, so SelectedIndex finds each one; Separator is kept for the designer.
''' </summary>
Public Class SkinComboBox
    Inherits ComboBoxEdit

    ''' <summary>
    ''' True by default, matching the skin colours the constructor applies.
    ''' </summary>
    Private allowskinproperty As Boolean = True

    Public Property Separator As String = ""

    Public Sub New()
        attach(Me)
        ' colour does not touch the drop-down list's appearance, so it is set here and again
        ' whenever AllowSkin changes.
        dropdowncolour()
    End Sub

    Public Property AllowSkin As Boolean
        Get
            Return allowskinproperty
        End Get
        Set(value As Boolean)
            allowskinproperty = value
            ' With False, both the editor and its drop-down revert to Color.Empty, while the skin
            ' border remains.
            colour(Me, value)
            dropdowncolour()
        End Set
    End Property

    Private Sub dropdowncolour()
        Properties.AppearanceDropDown.BackColor = If(allowskinproperty, KNOWNCOLORS.SKINFACEPRESSCOLOR, Color.Empty)
        Properties.AppearanceDropDown.ForeColor = If(allowskinproperty, KNOWNCOLORS.SKINTEXTCOLOR, Color.Empty)
    End Sub

    ''' <summary>
    ''' Returns the index from Items.Add; Nothing is added as an empty item.
    ''' </summary>
    Public Function AddItemWithCare(text As String) As Integer
        Return Properties.Items.Add(New CaredItem(If(text, "")))
    End Function

    ''' <summary>
    ''' Has no Equals override, so two CaredItem objects of the same text compare by reference and
    ''' each keeps its own index. The list shows ToString.
    ''' </summary>
    Private NotInheritable Class CaredItem
        Private ReadOnly text As String

        Public Sub New(text As String)
            Me.text = text
        End Sub

        Public Overrides Function ToString() As String
            Return text
        End Function
    End Class

End Class

''' <summary>Skinned numeric editor.</summary>
Public Class SkinSpinEdit
    Inherits SpinEdit

    Private allowskinproperty As Boolean = True

    Public Sub New()
        attach(Me)
    End Sub

    Public Property AllowSkin As Boolean
        Get
            Return allowskinproperty
        End Get
        Set(value As Boolean)
            allowskinproperty = value
            ' As in SkinComboBox: False reverts the editor's colours to Color.Empty, and the
            ' border remains.
            colour(Me, value)
        End Set
    End Property

End Class

''' <summary>
''' Skinned tree. ShowCheckBoxes shows a check box on every node; Separator, ItemPadding and
''' TextPadding are kept for the designer.
''' </summary>
Public Class SkinTreeList
    Inherits DevExpress.XtraTreeList.TreeList

    Public Property Separator As String = ""
    Public Property ItemPadding As Integer
    Public Property TextPadding As Integer

    Public Sub New()
        ' The arguments must follow the order of skinrows's parameters. All share one type, so a
        ' swap would still compile and colour the wrong part.
        skinrows(Appearance.Empty, Appearance.Row, Appearance.FocusedRow, Appearance.SelectedRow, Appearance.HideSelectionRow, Appearance.HeaderPanel)
    End Sub

    Public Property ShowCheckBoxes As Boolean
        Get
            Return OptionsView.ShowCheckBoxes
        End Get
        Set(value As Boolean)
            OptionsView.ShowCheckBoxes = value
            ' Repaints so the boxes appear or vanish at once.
            Invalidate()
        End Set
    End Property

End Class

''' <summary>Skinned grid view.</summary>
Public Class SkinGridView
    Inherits DevExpress.XtraGrid.Views.Grid.GridView

    Public Sub New()
        skinrows(Appearance.Empty, Appearance.Row, Appearance.FocusedRow, Appearance.SelectedRow, Appearance.HideSelectionRow, Appearance.HeaderPanel)
        ' Grid lines use the same darker colour as the header panel.
        Appearance.HorzLine.BackColor = KNOWNCOLORS.SKINFACEDARKERCOLOR
        Appearance.VertLine.BackColor = KNOWNCOLORS.SKINFACEDARKERCOLOR
    End Sub

End Class

Partial Public Module Skin
    ''' <summary>Row and header colours of the skinned tree and grid.</summary>
    Friend Sub skinrows(empty As DevExpress.Utils.AppearanceObject, row As DevExpress.Utils.AppearanceObject, focusedrow As DevExpress.Utils.AppearanceObject, selectedrow As DevExpress.Utils.AppearanceObject, hideselectionrow As DevExpress.Utils.AppearanceObject, headerpanel As DevExpress.Utils.AppearanceObject)
        ' Empty gets the same back colour as Row, so the space below the last row has the rows'
        ' colour.
        empty.BackColor = KNOWNCOLORS.SKINFACEPRESSCOLOR
        row.BackColor = KNOWNCOLORS.SKINFACEPRESSCOLOR
        row.ForeColor = KNOWNCOLORS.SKINTEXTCOLOR
        focusedrow.BackColor = KNOWNCOLORS.SKINSELECTCOLORMODERN
        focusedrow.ForeColor = KNOWNCOLORS.SKINTEXTCOLOR
        ' Focused and selected rows share the select colour. HideSelectionRow, the selection while
        ' the control lacks the focus, gets the check colour instead.
        selectedrow.BackColor = KNOWNCOLORS.SKINSELECTCOLORMODERN
        selectedrow.ForeColor = KNOWNCOLORS.SKINTEXTCOLOR
        hideselectionrow.BackColor = KNOWNCOLORS.SKINFACECHECKCOLOR
        hideselectionrow.ForeColor = KNOWNCOLORS.SKINTEXTCOLOR
        headerpanel.BackColor = KNOWNCOLORS.SKINFACEDARKERCOLOR
        headerpanel.ForeColor = KNOWNCOLORS.SKINTEXTLOWCOLOR
    End Sub
End Module
