''' <summary>
''' Shows fProgress modally with a handler that runs once it appears. The handler pushes 0.25
''' through UpdateProgress, reads the percent label and the bar, tries Close, and then ends the
''' dialog with ExternalAccept.
''' </summary>
Public Class DialogProgressTests
    <Fact>
    Public Sub ProgressIsShownAndOnlyExternalAcceptCloses()
        Address()
        Using dialog As New fProgress
            dialog.Setup("Copying")
            Dim percent As String = Nothing, value As Integer, stayed As Boolean
            WhenShown(Of fProgress)(Sub(progress)
                                        progress.UpdateProgress(0.25)
                                        percent = Part(Of Control)(progress, "percentlabel").Text
                                        value = Part(Of atsskin.SkinProgressBar)(progress, "SProgressBar1").Value
                                        progress.Close()
                                        ' Close leaves the form visible, and only the
                                        ' ExternalAccept that follows produces OK.
                                        stayed = progress.Visible
                                        progress.ExternalAccept()
                                    End Sub)
            Assert.Equal(DialogResult.OK, dialog.ShowDialog())
            Assert.Equal("Copying", dialog.SkinText)
            Assert.Equal(Format(25, "0.00") & " %", percent)
            ' 0.25 becomes 250 on the bar and "25.00 %" in the label, formatted in the current
            ' culture.
            Assert.Equal(250, value)
            Assert.True(stayed)
        End Using
    End Sub
End Class
