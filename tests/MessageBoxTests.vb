''' <summary>
''' Drives fMessageBox without a person: WhenShown is registered before each blocking call, and its
''' timer finds the modal box and clicks buttons found by control name. Address is called first so
''' that the server is started and the settings are loaded. With an information style, the first
''' button reads "OK" and gives Ok; with YesNo, the second button reads "No" and the first gives
''' Yes. The suppress flag passed by reference comes back False when the check box is left alone and
''' True when it is ticked. When a default result is given, the box closes by itself with that
''' result after 7 to 20 seconds.
''' </summary>
Public Class MessageBoxTests
    Private Shared Function button(ByVal box As Form, ByVal name As String) As Button
        Return CType(box.Controls.Find(name, True)(0), Button)
    End Function

    <Fact>
    Public Sub ButtonsGiveTheirResultsAndTheSuppressCheck()
        Address()
        Dim suppress As Boolean = False
        Dim shown As String = Nothing
        WhenShown(Of fMessageBox)(Sub(box As Form)
                      shown = button(box, "firstbutton").Text
                      button(box, "firstbutton").PerformClick()
                  End Sub)
        Assert.Equal(MsgBoxResult.Ok, galvefen.MsgBox2(Nothing, "Saved.", MsgBoxStyle.Information, "t", 0, suppress))
        Assert.Equal("OK", shown)
        Assert.False(suppress)

        suppress = True
        WhenShown(Of fMessageBox)(Sub(box As Form)
                      CType(box.Controls.Find("suppresscheck", True)(0), CheckBox).Checked = True
                      shown = button(box, "secondbutton").Text
                      button(box, "secondbutton").PerformClick()
                  End Sub)
        Assert.Equal(MsgBoxResult.No, galvefen.MsgBox2(Nothing, "Delete?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "t", 0, suppress))
        Assert.Equal("No", shown)
        Assert.True(suppress)

        WhenShown(Of fMessageBox)(Sub(box As Form) button(box, "firstbutton").PerformClick())
        Assert.Equal(MsgBoxResult.Yes, galvefen.MessageBox(Nothing, "Delete?", MsgBoxStyle.YesNo, "t"))
    End Sub

    <Fact>
    Public Sub TimerGivesTheAutoResult()
        Address()
        Dim started As Date = Now
        WhenShown(Of fMessageBox)(Sub(box As Form) Assert.Contains("Waiting", box.Controls.Find("messagelabel", True)(0).Text))
        Assert.Equal(MsgBoxResult.No, galvefen.MessageBox(Nothing, "Waiting for the operator", MsgBoxStyle.YesNo, "t", MsgBoxResult.No))
        Assert.InRange((Now - started).TotalSeconds, 7, 20)
    End Sub
End Class
