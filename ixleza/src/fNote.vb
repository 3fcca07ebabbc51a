Public Class fNote
    Inherits atsskin.fSkin

#Region " Local data "

    ''' <summary>
    ''' The name entered by the user
    ''' </summary>
    Public resultname As String

    ''' <summary>
    ''' The note entered by the user
    ''' </summary>
    Public resultnote As String

    ''' <summary>
    ''' Setup value for name
    ''' </summary>
    ''' <remarks></remarks>
    Private setupname As String

    ''' <summary>
    ''' Setup value for note
    ''' </summary>
    ''' <remarks></remarks>
    Private setupnote As String

    Private setupallowname As Boolean

#End Region

#Region " Constructor "

    Public Sub New()
        InitializeComponent()
        ' Runs after InitializeComponent so the base form sees the created controls.
        MyBase.afterinitialize()
    End Sub

#End Region

#Region " Public setup "

    ''' <summary>
    ''' Setup the window
    ''' </summary>
    ''' <param name="name">Initial name</param>
    ''' <param name="note">Initial note</param>
    ''' <param name="allowname">Allows to name change (otherwise it closes on load)</param>
    ''' <remarks></remarks>
    Public Sub Setup(ByVal name As String, ByVal note As String, ByVal allowname As Boolean)
        ' Must be called before showing; Load reads Length of name and note, so Nothing is not
        ' accepted.
        setupname = name
        setupnote = note
        setupallowname = allowname
    End Sub

#End Region

#Region " Load "

    Private Sub fNote_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        ' Load language texts
        Call galvefen.LoadTexts(Me)

        ' Resize notebox to help for the name changing
        If Not setupallowname Then
            ' The note box moves up over the name box and grows by the gap, 56 - 16 = 40, to 220
            ' high. The name box stays on the form and is still filled, so resultname returns the
            ' trimmed setup name.
            Dim deltatop As Integer = notetextbox.Top - nametextbox.Top
            notetextbox.Top = nametextbox.Top
            notetextbox.Height += deltatop
            notetextbox.BringToFront()
        End If

        ' limit the length of texts
        If setupname.Length > nametextbox.Properties.MaxLength Then
            ' Texts are cut to MaxLength (100 and 1000) so the remaining count never goes below
            ' zero.
            setupname = setupname.Substring(0, nametextbox.Properties.MaxLength)
        End If
        If setupnote.Length > notetextbox.Properties.MaxLength Then
            setupnote = setupnote.Substring(0, notetextbox.Properties.MaxLength)
        End If

        ' set initial values
        nametextbox.Text = setupname
        notetextbox.Text = setupnote

        ' Called directly so the count shows even when setting the text raises no change, e.g.
        ' "1000 (1000)" for an empty note.
        notetextbox_TextChanged(notetextbox, New System.EventArgs())

    End Sub

#End Region

#Region " Text changing "

    Private Sub notetextbox_TextChanged(sender As System.Object, e As System.EventArgs) Handles notetextbox.TextChanged
        ' Shows remaining then maximum, e.g. 250 characters typed gives "750 (1000)".
        countlabel.Text = (notetextbox.Properties.MaxLength - notetextbox.Text.Length) & " (" & notetextbox.Properties.MaxLength & ")"
    End Sub

    Private Sub SButton1_Click(sender As System.Object, e As System.EventArgs) Handles SButton1.Click
        ' Results are set only by the OK button; on cancel they stay Nothing.
        resultname = nametextbox.Text.Trim()
        resultnote = notetextbox.Text.Trim()
    End Sub


#End Region

    ''' <summary>
    ''' Focus on load
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <remarks></remarks>
    Private Sub fNote_Shown(sender As atsskin.fSkin) Handles Me.Shown
        If Not setupallowname Then
            Me.notetextbox.Focus()
        End If
    End Sub

End Class
