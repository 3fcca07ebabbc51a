''' <summary>
''' Drives fNote through its name and note boxes and its buttons, checking trimming, cancelling and
''' length limits. Each case calls Setup with a name, a note and a flag before showing the dialog.
''' The modal cases register a WhenShown handler first, so it can type and press buttons while
''' ShowDialog waits, and then read resultname and resultnote after it returns.
''' </summary>
Public Class DialogNoteTests
    <Fact>
    Public Sub TheNameAndNoteAreGivenBackTrimmedOnlyOnOK()
        Address()
        Using dialog As New fNote
            dialog.Setup("Gate", "Open", True)
            WhenShown(Of fNote)(Sub(note)
                                    Part(Of Control)(note, "nametextbox").Text = " North gate "
                                    Part(Of Control)(note, "notetextbox").Text = "Left open  "
                                    Press(note, "SButton1")
                                End Sub)
            ' SButton1 closes with OK, and both results come back without their leading and
            ' trailing spaces.
            Assert.Equal(DialogResult.OK, dialog.ShowDialog())
            Assert.Equal("North gate", dialog.resultname)
            Assert.Equal("Left open", dialog.resultnote)
        End Using
        Using dialog As New fNote
            dialog.Setup("Gate", "Open", True)
            ' SButton2 closes with Cancel and leaves resultnote Nothing.
            WhenShown(Of fNote)(Sub(note) Press(note, "SButton2"))
            Assert.Equal(DialogResult.Cancel, dialog.ShowDialog())
            Assert.Null(dialog.resultnote)
        End Using
    End Sub

    <Fact>
    Public Sub LongTextsAreCutAndTheCounterShowsWhatIsLeft()
        Address()
        Using dialog As New fNote
            ' Setup cuts 150 and 1200 characters to 100 and 1000, so the counter starts with 0 of
            ' 1000 characters left.
            dialog.Setup(New String("n"c, 150), New String("x"c, 1200), False)
            dialog.Show()
            Dim name = Part(Of Control)(dialog, "nametextbox"), note = Part(Of Control)(dialog, "notetextbox"), count = Part(Of Control)(dialog, "countlabel")
            Assert.Equal(100, name.Text.Length)
            Assert.Equal(1000, note.Text.Length)
            Assert.Equal("0 (1000)", count.Text)
            Assert.Equal(name.Top, note.Top)
            ' With the flag False, the note box sits level with the name box and is 220 pixels
            ' tall.
            Assert.Equal(220, note.Height)
            note.Text = New String("x"c, 250)
            ' 250 characters leave 1000 - 250 = 750.
            Assert.Equal("750 (1000)", count.Text)
            Press(dialog, "SButton1")
            Assert.Equal(100, dialog.resultname.Length)
            Assert.Equal(250, dialog.resultnote.Length)
        End Using
    End Sub
End Class
