Imports atsskin
Imports ixleza
Imports atscommon

''' <summary>
''' Only one login form is shown at a time. In login mode (mode 0) it collects a user name, a
''' password and a server, then raises Login. After ChangePassword it switches to change-password
''' mode (mode 1), checks the new password and raises Password.
''' </summary>
Public Class ucLogin
    Inherits SkinUserControl


    ''' <summary>
    ''' validatedata raises this with the trimmed user name, the password as typed, the trimmed
    ''' server name, and forced True only when ForceLogin started it.
    ''' </summary>
    Public Event Login(ByVal username As String, ByVal password As String, ByVal servername As String, ByVal forced As Boolean)
    ''' <summary>
    ''' Raised only in mode 1, after validatenewpassword accepts the entry. Shadows hides any
    ''' inherited member with the same name.
    ''' </summary>
    Public Shadows Event Password(ByVal password As String)

    ''' <summary>
    ''' ForceLogin puts this value in the password box. validatedata replaces it with zeros if the
    ''' user has typed in the box since then.
    ''' </summary>
    Private Const RESERVED As String = "reserved_nortevio2202"

    ''' <summary>
    ''' Gates the Enter-key paths into validation. validatedata and validatenewpassword clear it
    ''' before raising their events, so the host must set it True again before another attempt.
    ''' </summary>
    Public Property LoginEnabled() As Boolean
        Get
            Return loginenabledproperty
        End Get
        Set(value As Boolean)
            loginenabledproperty = value
            ' Setting Tag before the clear makes TextBox2_TextChanged skip setting
            ' blockreservedflag. A clear done by code therefore does not count as user typing.
            TextBox2.Tag = "tagged"
            TextBox2.Text = ""
            TextBox2.Tag = ""
        End Set
    End Property

    Private loginenabledproperty As Boolean = True

    Public Sub LoadTexts()

        label1.Text = galvefen.GetText("ucLogin", 1)
        label2.Text = galvefen.GetText("ucLogin", 2)

    End Sub

    ''' <summary>
    ''' Appends every entry to the server list and shows the first one. An empty list leaves the
    ''' current server text unchanged.
    ''' </summary>
    Public Sub LoadHistory(ByVal history As List(Of String))

        Dim cntHistory As Integer

        For cntHistory = 0 To history.Count - 1

            serverbox.Properties.Items.Add(history(cntHistory))

        Next

        If history.Count > 0 Then

            serverbox.Text = history(0)

        End If


    End Sub

    ''' <summary>
    ''' 0 (the Integer default) means login mode and 1 means change-password mode. TextBox2's Enter
    ''' handler uses it to choose which validation runs.
    ''' </summary>
    Private mode As Integer
    Private userpolicyparam1 As Integer
    Private userpolicyparam2 As Integer
    Private userhashpassword As String
    ''' <summary>
    ''' Stores the policy values used by validatenewpassword: param1 is the minimum length, param2 =
    ''' 1 requires a strong password, and hashpassword is the MD5 the new password must not match
    ''' (empty skips that check). It then masks the first box and hides the server box.
    ''' </summary>
    Public Sub ChangePassword(ByVal param1 As Integer, ByVal param2 As Integer, ByVal hashpassword As String)

        userpolicyparam1 = param1
        userpolicyparam2 = param2
        userhashpassword = hashpassword
        label1.Text = galvefen.GetText("ucLogin", 3)
        label2.Text = galvefen.GetText("ucLogin", 4)

        TextBox1.Text = ""
        TextBox1.Properties.PasswordChar = "●"
        TextBox2.Text = ""

        serverbox.Visible = False
        TextBox1.Focus()

        mode = 1

    End Sub

    ''' <summary>
    ''' Does nothing when no server is chosen. Otherwise it fills in the user name and the sentinel
    ''' password and submits with forced set to True.
    ''' </summary>
    Public Sub ForceLogin(ByVal username As String)

        If serverbox.Text = "" Then

            Exit Sub

        End If

        TextBox1.Text = username

        ' Tag keeps this assignment from setting blockreservedflag. Clearing the flag afterwards
        ' lets the sentinel reach Login unchanged.
        TextBox2.Tag = "tagged"
        TextBox2.Text = RESERVED
        TextBox2.Tag = ""
        blockreservedflag = False

        Me.Refresh()

        validatedata(True)

    End Sub

    Protected Overrides Sub OnSizeChanged(e As EventArgs)

        ' Layout is skipped until the handle exists. OnHandleCreated then calls this method once
        ' to size the fields.
        If Me.IsHandleCreated = False Then
            Exit Sub
        End If

        MyBase.OnSizeChanged(e)

        label1.Width = Me.Width - label1.Left

        ' Widths reach the right edge minus a DPI-scaled margin. For example, a 400-pixel control
        ' with TextBox1.Left = 100 and a factor of 1.5 gives 400 - 100 - 30 = 270 for all three
        ' inputs.
        label2.Width = Me.Width - label2.Left - CInt(8 * Skin.monitordpixfactor)

        TextBox1.Width = Me.Width - TextBox1.Left - CInt(20 * Skin.monitordpixfactor)
        TextBox2.Width = TextBox1.Width
        serverbox.Width = TextBox1.Width

    End Sub

    Protected Overrides Sub OnHandleCreated(e As EventArgs)
        MyBase.OnHandleCreated(e)
        OnSizeChanged(e)
    End Sub

    Private Sub resetpasswords()


        TextBox1.Text = ""
        TextBox2.Text = ""

        TextBox1.Focus()

    End Sub

    Private Sub TextBox1_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown

        If e.KeyValue = Keys.Enter Then

            If TextBox1.Text.Length > 0 Then

                TextBox2.Focus()

            End If

        End If

    End Sub

    ''' <summary>
    ''' An empty server box takes focus first. After that, only an enabled control runs the check
    ''' that matches the current mode.
    ''' </summary>
    Private Sub TextBox2_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles TextBox2.KeyDown

        If e.KeyValue = Keys.Enter Then

            If TextBox2.Text.Length > 0 Then

                If serverbox.Text.Length = 0 Then

                    serverbox.Focus()

                    Exit Sub

                End If

                If loginenabledproperty = True Then

                    If mode = 0 Then

                        validatedata(False)

                    End If

                    If mode = 1 Then

                        validatenewpassword()

                    End If

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' This handler always runs the login check and never looks at mode.
    ''' </summary>
    Private Sub serverbox_KeyDown(sender As Object, e As KeyEventArgs) Handles serverbox.KeyDown

        If e.KeyValue = Keys.Enter Then

            If serverbox.Text.Length > 0 Then

                If loginenabledproperty = True Then

                    validatedata(False)

                End If

            End If


        End If

    End Sub

    ''' <summary>
    ''' The fields are checked in the order user, password, server. The first empty one gets focus
    ''' and Login is not raised. The password is passed without trimming.
    ''' </summary>
    Private Sub validatedata(ByVal forced As Boolean)

        If TextBox1.Text = "" Then

            TextBox1.Focus()

            Exit Sub

        End If

        If TextBox2.Text = "" Then

            TextBox2.Focus()

            Exit Sub

        End If

        If serverbox.Text.Trim() = "" Then

            serverbox.Focus()

            Exit Sub

        End If

        ' Blocks further Enter submits until the host sets LoginEnabled again.
        loginenabledproperty = False

        ' If the user typed in the box after ForceLogin, text equal to the sentinel is swapped for
        ' the same number of "0" characters.
        If blockreservedflag = True And TextBox2.Text = RESERVED Then

            TextBox2.Text = StrDup(RESERVED.Length, "0"c)

        End If

        RaiseEvent Login(TextBox1.Text.Trim(), TextBox2.Text, serverbox.Text.Trim(), forced)

    End Sub

    ''' <summary>
    ''' Mismatched entries fail first. If the entry is not the sentinel, it is then checked for
    ''' length, for matching the current user name (case-insensitive), for strength when required,
    ''' and against the old hash. Each failure shows a message and clears both boxes. For example,
    ''' with param1 = 8, a 6-character entry fails and text 5 shows "&lt;n&gt;" replaced by 8. An
    ''' entry equal to the sentinel raises nothing.
    ''' </summary>
    Private Sub validatenewpassword()

        If TextBox1.Text = "" Then

            TextBox1.Focus()

            Exit Sub

        End If

        If TextBox2.Text = "" Then

            TextBox2.Focus()

            Exit Sub

        End If

        If TextBox1.Text <> TextBox2.Text Then

            galvefen.MsgBox2(ParentForm, galvefen.GetText("ucLogin", 6), MsgBoxStyle.Critical, galvefen.msgboxtitle, Nothing, False)

            resetpasswords()

            Exit Sub

        End If

        If TextBox1.Text <> RESERVED Then

            If TextBox1.Text.Length < userpolicyparam1 Then

                galvefen.MsgBox2(ParentForm, galvefen.GetText("ucLogin", 5).Replace("<n>", CStr(userpolicyparam1)), MsgBoxStyle.Critical, galvefen.msgboxtitle, Nothing, False)

                resetpasswords()

                Exit Sub

            End If

            If String.Compare(galvefen.maincontext.username, TextBox1.Text, True) = 0 Then

                galvefen.MsgBox2(ParentForm, galvefen.GetText("ucLogin", 7), MsgBoxStyle.Critical, galvefen.msgboxtitle, Nothing, False)

                resetpasswords()

                Exit Sub

            End If

            If userpolicyparam2 = 1 Then

                If cCommon.IsStrongPassword(TextBox1.Text) = False Then

                    galvefen.MsgBox2(ParentForm, galvefen.GetText("ucLogin", 8), MsgBoxStyle.Critical, galvefen.msgboxtitle, Nothing, False)

                    resetpasswords()

                    Exit Sub

                End If

            End If

            If userhashpassword <> "" Then

                If ispasswordreallynew(userhashpassword, TextBox1.Text) = False Then

                    galvefen.MsgBox2(ParentForm, galvefen.GetText("ucLogin", 9), MsgBoxStyle.Critical, galvefen.msgboxtitle, Nothing, False)

                    resetpasswords()

                    Exit Sub

                End If

            End If

            loginenabledproperty = False

            RaiseEvent Password(TextBox1.Text)

        End If

    End Sub

    ''' <summary>
    ''' Set by user edits of the password box and cleared only by ForceLogin.
    ''' </summary>
    Private blockreservedflag As Boolean

    Private Sub TextBox2_TextChanged(sender As Object, e As EventArgs) Handles TextBox2.TextChanged

        If CStr(TextBox2.Tag) <> "tagged" Then

            blockreservedflag = True

        End If

    End Sub

    ''' <summary>
    ''' Returns True when the MD5 of the candidate differs from the stored string, using plain
    ''' string inequality.
    ''' </summary>
    Private Function ispasswordreallynew(ByVal hashstring As String, password As String) As Boolean

        Return hashstring <> HashHelper.MD5Hash(password)

    End Function

    Private Sub ucLogin_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' The Standard style lets the user type a server name that is not in the list.
        serverbox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard

    End Sub

End Class
