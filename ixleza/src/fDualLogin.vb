''' <summary>
''' A dialog that lets a second user log in alongside the master admin of a MasterAdminContext. The
''' login button sends a "duallogin" command tagged with a fresh galvefen.dualloginsessionid.
''' DualLoginCallback accepts only the reply carrying that id. On "ok" it writes the user ids into
''' the context, swaps the panels and raises AfterLoginAction if SetLoginAction queued a window.
''' Logout, disconnect and closing clear those ids and, where a session exists and the admin is
''' online, send "duallogout"; Setup must run first, since every path reads logincontext.
''' </summary>
Public Class fDualLogin

    ''' <summary>
    ''' Context whose commander sends the commands and whose dual user fields receive the login
    ''' result.
    ''' </summary>
    Private logincontext As MasterAdminContext
    Private loginusername As String
    Private loginpassword As String
    '0 disconnected, 1 logging in, 2 logged in
    Private loginstatus As Integer
    ''' <summary>
    ''' Window and action queued by SetLoginAction for the next successful login; zero means nothing
    ''' is queued.
    ''' </summary>
    Private loginwindow As Integer
    Private loginaction As Integer

    ''' <summary>
    ''' Raised only from an "ok" callback, and only while loginwindow is above zero.
    ''' </summary>
    Public Event AfterLoginAction(ByVal window As Integer, ByVal action As Integer)

    ' Methods

    Public Sub New()

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere il codice dopo la chiamata a InitializeComponent().
        Call MyBase.afterinitialize()

    End Sub

    ''' <summary>
    ''' Initial setup, to set the current admin context.
    ''' </summary>
    ''' <param name="context">Current admin context.</param>
    Public Sub Setup(ByVal context As MasterAdminContext)

        ' The context is replaced unless a login is active on a different one: logged in (status
        ' 2) on context id 5, a Setup call for id 7 keeps id 5.
        If Me.logincontext Is Nothing OrElse Me.logincontext.id = context.id OrElse Me.loginstatus <> 2 Then
            Me.logincontext = context
        End If

    End Sub

    ''' <summary>
    ''' Generic disconnected handler.
    ''' </summary>
    ''' <param name="context">Current admin context.</param>
    Public Sub DisconnectedHandler(ByVal context As MasterAdminContext)

        ' Disconnects of other contexts are ignored, so one dual session survives unrelated drops.
        If context.id = Me.logincontext.id Then
            Call resetdualcontext(Me.logincontext)
            Call resetgui()
        End If

    End Sub

    Public Sub SetLoginAction(ByVal window As Integer, ByVal action As Integer)

        Me.loginwindow = window
        Me.loginaction = action

    End Sub

    ''' <summary>
    ''' Handles dual callback command.
    ''' </summary>
    ''' <param name="context">Current admin context.</param>
    ''' <param name="sessionid">The login session id.</param>
    ''' <param name="result">The query result.</param>
    ''' <param name="userid">The login user id.</param>
    ''' <param name="userinternalid">The login user internal id.</param>
    Public Sub DualLoginCallback(ByVal context As MasterAdminContext, ByVal sessionid As Long, ByVal result As String, ByVal userid As Integer, ByVal userinternalid As Long)

        ' Each login click increments the shared session id, so a late reply to an earlier attempt
        ' fails this check: a reply with id 3 arrives after the counter reached 4 and is dropped.
        If context.id <> Me.logincontext.id Then Exit Sub
        If sessionid <> galvefen.dualloginsessionid Then Exit Sub

        ' Any other result changes nothing, leaving loginstatus at 1.
        Select Case result

            Case "ok"

                Me.statuslabel.Text = galvefen.GetText(Me.Name, 22)

                Me.loginpanel.Visible = False
                Me.loggedpanel.Visible = True

                Call setdualcontext(context, userid, userinternalid)

                Me.userlabel.Text = galvefen.GetUserName(context, userinternalid)

                Me.loginstatus = 2

                ' Deactivate clears loginwindow, so the event fires only if the action was queued
                ' and the form was not left before the reply.
                If Me.loginwindow > 0 Then
                    RaiseEvent AfterLoginAction(Me.loginwindow, Me.loginaction)
                End If

            Case "badlogin"

                Me.statuslabel.Text = galvefen.GetText(Me.Name, 21)

                Me.usertextbox.Focus()

                ' The password is cleared so a retry needs it typed again.
                Me.passwordtextbox.Text = ""

        End Select

    End Sub

    Private Sub fDualLogin_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        'load texts
        Call galvefen.LoadTexts(Me)

    End Sub

    Private Sub loginbutton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles loginbutton.Click

        Dim username As String
        Dim password As String

        'retrieve parameters
        username = Me.usertextbox.Text.Trim
        If username = "" Then
            Me.usertextbox.Focus()
            Exit Sub
        End If

        ' The comparison ignores case, so "Admin" is rejected when the master user is "admin".
        If String.Compare(username, Me.logincontext.username, True) = 0 Then

            'login user is same of the master user
            Call galvefen.MessageBox(Me, galvefen.GetText(Me.Name, 30), MsgBoxStyle.Critical, galvefen.msgboxtitle, CType(0, MsgBoxResult))

            Me.usertextbox.Focus()

            Me.passwordtextbox.Text = ""

            Exit Sub

        End If

        password = Me.passwordtextbox.Text
        If password = "" Then
            Me.passwordtextbox.Focus()
            Exit Sub
        End If

        ' When the admin is offline nothing is sent and the status stays unchanged.
        If Me.logincontext.adminisonline Then

            Me.loginusername = username
            Me.loginpassword = password

            ' The counter moves before sending, so this attempt's id is the only one
            ' DualLoginCallback will accept.
            galvefen.dualloginsessionid += 1

            'set as logging in
            Me.statuslabel.Text = galvefen.GetText("fObserver", 16)
            Call sendloginmessage(Me.loginusername, Me.loginpassword)

        End If

    End Sub

    Private Sub sendloginmessage(ByVal username As String, ByVal password As String)

        ' Five slots, indices 0 to 4: target, verb, session id, user, password.
        Dim cmdarray(4) As String

        'build command
        cmdarray(0) = "user"
        cmdarray(1) = "duallogin"
        cmdarray(2) = atscomm.Converter.ToString(galvefen.dualloginsessionid)
        cmdarray(3) = username
        cmdarray(4) = password

        'send command
        If Me.logincontext.admincommander.SendCommand(cmdarray, 0, 0, False, 0, Nothing) = False Then
            Me.statuslabel.Text = galvefen.GetText(Me.Name, 21)
        End If

        Me.loginstatus = 1

    End Sub

    Private Sub sendlogoutmessage()

        Dim cmdarray(1) As String

        'build command
        cmdarray(0) = "user"
        cmdarray(1) = "duallogout"

        'send command
        Me.logincontext.admincommander.SendCommand(cmdarray, 0, 0, False, 0, Nothing)

    End Sub

    Private Sub infobutton1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles infobutton1.Click

        Call galvefen.MessageBox(Me, galvefen.GetText(Me.Name, 30), MsgBoxStyle.Information, galvefen.msgboxtitle, CType(0, MsgBoxResult))

    End Sub

    Private Sub logoutbutton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles logoutbutton.Click

        ' Answering No leaves the dual session untouched.
        If galvefen.MessageBox(Me, galvefen.GetText(Me.Name, 31), MsgBoxStyle.Question + MsgBoxStyle.YesNo, galvefen.msgboxtitle, CType(0, MsgBoxResult)) = MsgBoxResult.No Then Exit Sub

        ' The context ids and the form are reset even when the admin is offline and no logout is
        ' sent.
        If Me.logincontext.adminisonline Then Call sendlogoutmessage()

        Call resetdualcontext(Me.logincontext)
        Call resetgui()

    End Sub

    ''' <summary>
    ''' Returns the form to the disconnected state (status 0) with both fields empty.
    ''' </summary>
    Private Sub resetgui()

        Me.loginstatus = 0
        Me.usertextbox.Text = ""
        Me.passwordtextbox.Text = ""
        Me.loginpanel.Visible = True
        Me.loggedpanel.Visible = False
        Me.usertextbox.Focus()
        Me.statuslabel.Text = galvefen.GetText(Me.Name, 20)

    End Sub

    Private Sub setdualcontext(ByVal context As MasterAdminContext, ByVal userid As Integer, ByVal userinternalid As Long)

        context.dualuserid = userid
        context.dualuserinternalid = userinternalid

    End Sub

    Private Sub resetdualcontext(ByVal context As MasterAdminContext)

        context.dualuserid = 0
        context.dualuserinternalid = 0

    End Sub

    Private Sub fDualLogin_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' Confirmation is asked only for an active login and only when neither global close flag
        ' is set; answering No cancels the close.
        If Me.loginstatus = 2 AndAlso Not atsskin.Skin.mastercloseflag AndAlso Not galvefen.windowcloseflag Then

            If galvefen.MessageBox(Me, galvefen.GetText(Me.Name, 31), MsgBoxStyle.Question + MsgBoxStyle.YesNo, galvefen.msgboxtitle, CType(0, MsgBoxResult)) = MsgBoxResult.No Then
                e.Cancel = True
                Exit Sub
            End If

        End If

        ' Logout is sent for both logging-in (1) and logged-in (2) states.
        If Me.loginstatus > 0 AndAlso Me.logincontext.adminisonline Then Call sendlogoutmessage()

        Call resetdualcontext(Me.logincontext)

    End Sub

    Private Sub leavebutton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles leavebutton.Click

        Me.Close()

    End Sub

    Private Sub fDualLogin_Deactivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate

        ' Leaving the form drops the queued action, so a later login raises no event without a new
        ' SetLoginAction call.
        Me.loginwindow = 0
        Me.loginaction = 0

    End Sub

End Class
