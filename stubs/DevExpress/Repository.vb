' Stands in for DevExpress (DevExpress.XtraEditors.Repository and .Controls): the Properties
' objects of the editors, their buttons and item lists, and the small editor types.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls

Namespace XtraEditors.Controls

  Public Enum BorderStyles
    NoBorder
    Simple
    [Default]
  End Enum

  Public Enum TextEditStyles
    Standard
    DisableTextEditor
    HideTextEditor
  End Enum

  Public Enum ButtonPredefines
    Glyph
    Down
    Up
    Combo
  End Enum

  Public Class EditorButton
    Public Property Kind As ButtonPredefines

    Public Sub New()
    End Sub

    Public Sub New(kind As ButtonPredefines)
      Me.Kind = kind
    End Sub
  End Class

  Public Class EditorButtonCollection
    Inherits Collection(Of EditorButton)

    Public Sub AddRange(buttons() As EditorButton)
      For Each button As EditorButton In buttons
        Add(button)
      Next
    End Sub
  End Class

  Public Class ComboBoxItemCollection
    Inherits Collection(Of Object)

    Public Shadows Function Add(item As Object) As Integer
      MyBase.Add(item)
      Return Count - 1
    End Function

    ''' <summary>
    ''' The list is read when the drop-down opens, so there is nothing to defer.
    ''' </summary>
    Public Sub BeginUpdate()
    End Sub

    ''' <summary>
    ''' Like BeginUpdate, this does nothing in this stub. In DevExpress, BeginUpdate and EndUpdate
    ''' group item changes so the editor is notified once at the end.
    ''' </summary>
    Public Sub EndUpdate()
    End Sub
  End Class

  Public Class QueryProcessKeyEventArgs
    Inherits EventArgs
    Public ReadOnly Property KeyData As Keys
    Public Property IsNeededKey As Boolean

    Public Sub New(keydata As Keys, isneededkey As Boolean)
      Me.KeyData = keydata
      Me.IsNeededKey = isneededkey
    End Sub
  End Class

  Public Class BaseContainerValidateEditorEventArgs
    Inherits EventArgs
    Public Property Value As Object
    Public Property Valid As Boolean = True
    Public Property ErrorText As String = ""

    Public Sub New(value As Object)
      Me.Value = value
    End Sub
  End Class

End Namespace

Namespace XtraEditors.Repository

  Public Enum CalendarSelectionMode
    [Single]
    Multiple
  End Enum

  Public Class MaskProperties
    ''' <summary>
    ''' EditMask is only stored. Nothing in this stub applies it to typed text, whereas in
    ''' DevExpress a mask together with its mask type restricts what the user can enter.
    ''' </summary>
    Public Property EditMask As String = ""
  End Class

  ''' <summary>
  ''' Settings of an editor. Changes that the editor must show are passed on to the owning
  ''' editor unless an update is open.
  ''' </summary>
  Public Class RepositoryItem
    Inherits Component
    Implements ISupportInitialize
    Public Event QueryProcessKey(sender As Object, e As QueryProcessKeyEventArgs)
    Friend owneredit As BaseEdit
    Private updatecount As Integer
    Private readonlycore As Boolean
    Public ReadOnly Property Appearance As New AppearanceObject
    Public ReadOnly Property AppearanceReadOnly As New AppearanceObject
    Public ReadOnly Property DisplayFormat As New FormatInfo
    Public Property AutoHeight As Boolean = True
    Public Property AllowFocused As Boolean = True
    Public Property AccessibleDescription As String

    Public Sub New()
      AddHandler Appearance.Changed, AddressOf appearancechanged
      AddHandler AppearanceReadOnly.Changed, AddressOf appearancechanged
    End Sub

    Public Property [ReadOnly] As Boolean
      Get
        Return readonlycore
      End Get
      Set(value As Boolean)
        readonlycore = value
        OnPropertiesChanged()
      End Set
    End Property

    Private Sub appearancechanged(sender As Object, e As EventArgs)
      OnPropertiesChanged()
    End Sub

    Protected Sub OnPropertiesChanged()
      If updatecount = 0 Then owneredit?.OnPropertiesChanged()
    End Sub

    Public Sub BeginUpdate()
      updatecount += 1
    End Sub

    Public Sub EndUpdate()
      updatecount = Math.Max(0, updatecount - 1)
      OnPropertiesChanged()
    End Sub

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
      BeginUpdate()
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
      EndUpdate()
    End Sub

    ''' <summary>
    ''' Asks the handlers whether the editor keeps a key instead of the container.
    ''' </summary>
    Public Function IsNeededKey(keydata As Keys, defaultvalue As Boolean) As Boolean
      Dim e As New QueryProcessKeyEventArgs(keydata, defaultvalue)
      RaiseEvent QueryProcessKey(Me, e)
      Return e.IsNeededKey
    End Function
  End Class

  Public Class RepositoryItemTextEdit
    Inherits RepositoryItem
    Private maxlengthcore As Integer
    Private passwordcharcore As Char
    Private promptcore As String = ""
    Public ReadOnly Property Mask As New MaskProperties
    Public Property NullValuePromptShowForEmptyValue As Boolean

    Public Property MaxLength As Integer
      Get
        Return maxlengthcore
      End Get
      Set(value As Integer)
        maxlengthcore = value
        OnPropertiesChanged()
      End Set
    End Property

    Public Property PasswordChar As Char
      Get
        Return passwordcharcore
      End Get
      Set(value As Char)
        passwordcharcore = value
        OnPropertiesChanged()
      End Set
    End Property

    Public Property NullValuePrompt As String
      Get
        Return promptcore
      End Get
      Set(value As String)
        promptcore = If(value, "")
        OnPropertiesChanged()
      End Set
    End Property
  End Class

  Public Class RepositoryItemButtonEdit
    Inherits RepositoryItemTextEdit
    Private stylecore As TextEditStyles
    Public ReadOnly Property Buttons As New EditorButtonCollection

    Public Property TextEditStyle As TextEditStyles
      Get
        Return stylecore
      End Get
      Set(value As TextEditStyles)
        stylecore = value
        OnPropertiesChanged()
      End Set
    End Property
  End Class

  Public Class RepositoryItemComboBox
    Inherits RepositoryItemButtonEdit
    Public ReadOnly Property Items As New ComboBoxItemCollection
    Public ReadOnly Property AppearanceDropDown As New AppearanceObject
    Public Property ImmediatePopup As Boolean
    Public Property ShowPopupShadow As Boolean = True
    Public Property DropDownRows As Integer = 7
  End Class

  Public Class RepositoryItemSpinEdit
    Inherits RepositoryItemButtonEdit
    Public Property MinValue As Decimal
    Public Property MaxValue As Decimal
    Public Property IsFloatValue As Boolean = True
    Public Property Increment As Decimal = 1D

    ''' <summary>
    ''' Rounds a value when only whole numbers are allowed and keeps it within MinValue and
    ''' MaxValue; both 0 means no limit.
    ''' </summary>
    Public Function CheckValue(value As Decimal) As Decimal
      If Not IsFloatValue Then value = Math.Round(value)
      If MinValue <> 0D OrElse MaxValue <> 0D Then value = Math.Min(MaxValue, Math.Max(MinValue, value))
      Return value
    End Function
  End Class

  Public Class RepositoryItemMemoEdit
    Inherits RepositoryItemTextEdit
    Private scrollbarscore As ScrollBars = ScrollBars.Vertical

    Public Property ScrollBars As ScrollBars
      Get
        Return scrollbarscore
      End Get
      Set(value As ScrollBars)
        scrollbarscore = value
        OnPropertiesChanged()
      End Set
    End Property
  End Class

End Namespace
