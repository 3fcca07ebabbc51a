''' <summary>
''' A login dialog that closes with OK only when both fields are filled in, storing their values in
''' the Friend fields for the caller. SetURL, called before the form loads, adds the URL to the
''' title.
''' </summary>
Public Class fLogin
    Inherits atsskin.fSkin

    Friend loginusername As String
    Friend loginpassword As String
    Dim authurl As String

    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        afterinitialize()
    End Sub

    Public Sub SetURL(url As String)
        authurl = url
    End Sub

    Private Sub fLogin_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LoadTexts(Me)

        ' An empty or Nothing URL leaves the title unchanged.
        If authurl <> "" Then
            SkinText &= " - " + authurl
        End If
    End Sub

    Private Sub SButton1_Click(sender As Object, e As EventArgs) Handles SButton1.Click
        ' Only the user name is trimmed, so spaces in the password are kept.
        Dim username As String = TextBox1.Text.Trim

        If username = "" Then
            TextBox1.Focus()
            Exit Sub
        End If

        Dim password As String = TextBox2.Text

        If password = "" Then
            TextBox2.Focus()
            Exit Sub
        End If

        loginusername = username
        loginpassword = password

        DialogResult = DialogResult.OK
    End Sub
End Class
