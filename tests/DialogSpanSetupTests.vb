''' <summary>
''' Checks that fSpanSetup turns the TimeSpan given to Setup into either a preset radio button or a
''' custom count and unit. It also checks that OK returns resulttimespan together with a matching
''' text.
''' </summary>
Public Class DialogSpanSetupTests
    <Fact>
    Public Sub ACustomSpanIsBuiltFromCountAndUnit()
        Address()
        Using dialog As New fSpanSetup
            dialog.Setup(TimeSpan.FromMinutes(10))
            Dim preset As Boolean
            WhenShown(Of fSpanSetup)(Sub(span)
                                         preset = Part(Of RadioButton)(span, "RadioButton3").Checked
                                         ' RadioButton5 is the custom choice; a count of 12 with
                                         ' unit index 2 gives 12 hours.
                                         Part(Of RadioButton)(span, "RadioButton5").Checked = True
                                         Part(Of DevExpress.XtraEditors.SpinEdit)(span, "NumericUpDown1").Value = 12
                                         Part(Of DevExpress.XtraEditors.ComboBoxEdit)(span, "SComboBox1").SelectedIndex = 2
                                         Press(span, "SButton1")
                                     End Sub)
            Assert.Equal(DialogResult.OK, dialog.ShowDialog())
            Assert.True(preset)
            Assert.Equal(TimeSpan.FromHours(12), dialog.resulttimespan)
            Assert.Equal("12 hours", dialog.resulttimespantext)
        End Using
    End Sub

    <Fact>
    Public Sub ASpanOpensOnItsPresetOrOnTheLargestWholeUnit()
        Address()
        ' Each tuple holds the span, the radio button expected to be checked, the unit index or -1
        ' for a preset, and the expected text.
        For Each example In {(New TimeSpan(1), "RadioButton6", -1, "1 frame"), (TimeSpan.FromHours(1), "RadioButton4", -1, "1 hour"),
                             (TimeSpan.FromDays(2), "RadioButton5", 3, "2 days"), (TimeSpan.FromSeconds(7200), "RadioButton5", 2, "2 hours"),
                             (TimeSpan.FromSeconds(120), "RadioButton5", 1, "2 minutes"), (TimeSpan.FromSeconds(45), "RadioButton5", 0, "45 seconds")}
            Using dialog As New fSpanSetup
                dialog.Setup(example.Item1)
                dialog.Show()
                Assert.True(Part(Of RadioButton)(dialog, example.Item2).Checked, example.Item4)
                Dim custom As Boolean = example.Item3 >= 0
                ' The unit combo is enabled for the custom cases and disabled for the presets.
                Assert.Equal(custom, Part(Of Control)(dialog, "SComboBox1").Enabled)
                If custom Then Assert.Equal(example.Item3, Part(Of DevExpress.XtraEditors.ComboBoxEdit)(dialog, "SComboBox1").SelectedIndex)
                ' Pressing OK without changes must hand back the same span and text.
                Press(dialog, "SButton1")
                Assert.Equal(example.Item1, dialog.resulttimespan)
                Assert.Equal(example.Item4, dialog.resulttimespantext)
            End Using
        Next
    End Sub
End Class
