Imports System.IO

''' <summary>
''' Reaches the designer controls of the dialogs by name, as a user reaches them on screen.
''' </summary>
Public Module DialogControls
    Public Function Part(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    Public Sub Press(ByVal form As Form, ByVal name As String)
        Part(Of Button)(form, name).PerformClick()
    End Sub

    ''' <summary>
    ''' Answers the next message box with its first button; the function returns its text.
    ''' </summary>
    Public Function AnswerMessage() As Func(Of String)
        Dim text As String = Nothing
        WhenShown(Of fMessageBox)(Sub(box)
                                      text = Part(Of Control)(box, "messagelabel").Text
                                      Press(box, "firstbutton")
                                  End Sub)
        Return Function() text
    End Function

    ''' <summary>
    ''' Runs test while the server stand-in's log (its standard output) is collected; the function
    ''' given to test returns the log so far.
    ''' </summary>
    Public Sub WithServerLog(ByVal test As Action(Of Func(Of String)))
        Dim log As New StringWriter
        Dim writer As TextWriter = TextWriter.Synchronized(log)
        Dim original As TextWriter = Console.Out
        Console.SetOut(writer)
        Try
            test(Function()
                     SyncLock writer
                         Return log.ToString
                     End SyncLock
                 End Function)
        Finally
            Console.SetOut(original)
        End Try
    End Sub
End Module
