''' <summary>
''' Drives fDualLogin, which logs a second operator in beside the admin session through the server.
''' Controls are found by name through Part and pressed with Press, and Pump waits for replies that
''' arrive later; WithServerLog supplies a function reading the server log. A wrong password gives
''' status 21, keeps the user name and clears the password, while the right one sets the dual user
''' ids and shows the logged-in panel and status 22. Logging out or closing clears dualuserid, and
''' the server log then shows a duallogout from admin.
''' </summary>
Public Class DialogDualLoginTests
    ''' <summary>
    ''' Fills both fields and presses login as a user would; the server reply comes later, so
    ''' callers pump for its effects.
    ''' </summary>
    Private Shared Sub login(ByVal dialog As fDualLogin, ByVal username As String, ByVal password As String)
        Part(Of Control)(dialog, "usertextbox").Text = username
        Part(Of Control)(dialog, "passwordtextbox").Text = password
        Press(dialog, "loginbutton")
    End Sub

    Private Shared Function status(ByVal dialog As fDualLogin) As String
        Return Part(Of Control)(dialog, "statuslabel").Text
    End Function

    <Fact>
    Public Sub ASecondOperatorLogsInThroughTheServerAndOut()
        Dim context = LoginAs("admin", "admin")
        WithServerLog(Sub(log)
                          Using dialog As New fDualLogin
                              dialog.Setup(context)
                              dialog.Show()
                              ' Text 20 is the status before any attempt.
                              Assert.Equal(galvefen.GetText("fDualLogin", 20), status(dialog))
                              login(dialog, "second", "wrong")
                              Assert.True(Pump(Function() status(dialog) = galvefen.GetText("fDualLogin", 21)))
                              Assert.Equal(0, context.dualuserid)
                              Assert.Equal("second", Part(Of Control)(dialog, "usertextbox").Text)
                              Assert.Equal("", Part(Of Control)(dialog, "passwordtextbox").Text)
                              login(dialog, "second", "second")
                              ' The accepted login sets both ids: 3 as dualuserid and 1003 as
                              ' dualuserinternalid.
                              Assert.True(Pump(Function() context.dualuserid = 3))
                              Assert.Equal(1003L, context.dualuserinternalid)
                              Assert.Equal(galvefen.GetText("fDualLogin", 22), status(dialog))
                              Assert.Equal("second", Part(Of Control)(dialog, "userlabel").Text)
                              Assert.True(Part(Of Control)(dialog, "loggedpanel").Visible)
                              ' Logout asks for confirmation, so the handler is set before the
                              ' press and answers with firstbutton.
                              WhenShown(Of fMessageBox)(Sub(box) Press(box, "firstbutton"))
                              Press(dialog, "logoutbutton")
                              Assert.Equal(0, context.dualuserid)
                              Assert.True(Part(Of Control)(dialog, "loginpanel").Visible)
                              Assert.True(Pump(Function() log().Contains("admin: user duallogout")))
                          End Using
                      End Sub)
    End Sub

    <Fact>
    Public Sub TheSameUserIsRefusedAStaleReplyIgnoredAndClosingLogsOut()
        Dim context = LoginAs("admin", "admin")
        WithServerLog(Sub(log)
                          Using dialog As New fDualLogin
                              dialog.Setup(context)
                              dialog.Show()
                              Dim session As Long = galvefen.dualloginsessionid
                              Dim message = AnswerMessage()
                              ' The admin's own name, in other case, is refused at once with
                              ' message 30, and no new session id is taken.
                              login(dialog, "ADMIN", "admin")
                              Assert.Equal(galvefen.GetText("fDualLogin", 30), message())
                              Assert.Equal(session, galvefen.dualloginsessionid)
                              Assert.Equal("", Part(Of Control)(dialog, "passwordtextbox").Text)

                              ' The right password is answered "ok", but a second attempt raised the
                              ' session id before that answer came, so only the refusal counts.
                              login(dialog, "second", "second")
                              login(dialog, "second", "wrong")
                              Assert.True(Pump(Function() status(dialog) = galvefen.GetText("fDualLogin", 21)))
                              Assert.Equal(0, context.dualuserid)

                              login(dialog, "second", "second")
                              Assert.True(Pump(Function() context.dualuserid = 3))
                              message = AnswerMessage()
                              ' Closing with a second operator logged in shows message 31 and logs
                              ' that operator out before the form hides.
                              dialog.Close()
                              Assert.Equal(galvefen.GetText("fDualLogin", 31), message())
                              Assert.False(dialog.Visible)
                              Assert.Equal(0, context.dualuserid)
                              Assert.True(Pump(Function() log().Contains("admin: user duallogout")))
                          End Using
                      End Sub)
    End Sub
End Class
