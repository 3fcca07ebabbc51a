''' <summary>
''' Drives fCalendar: WhenShown runs a callback once the dialog shows, the callback sets a selection
''' and presses SButton1, and the selected first date, last date and count are read after
''' ShowDialog. With a limit of 3, selecting first through first+4 brings the limit message and
''' keeps the dialog open, while first through first+3 is accepted as three days ending at first+2.
''' With system version 4.7.9, a longer span gives one day.
''' </summary>
Public Class DialogCalendarTests
    ''' <summary>
    ''' A fixed start keeps the test independent of today's date.
    ''' </summary>
    Private Shared ReadOnly first As New Date(2026, 3, 9)

    <Fact>
    Public Sub ADayIsChosen()
        LoginAs("admin", "admin")
        Using dialog As New fCalendar
            dialog.Setup(first)
            Dim shown As Date
            ' Registered before ShowDialog, which blocks until the press in the callback closes
            ' the dialog.
            WhenShown(Of fCalendar)(Sub(calendar)
                                        shown = calendar.CalendarControl1.SelectionStart
                                        calendar.CalendarControl1.SetSelection(first.AddDays(2))
                                        Press(calendar, "SButton1")
                                    End Sub)
            Assert.Equal(DialogResult.OK, dialog.ShowDialog())
            Assert.Equal(first, shown)
            Assert.Equal(first.AddDays(2), dialog.selectedfirstdate)
            Assert.Equal(first.AddDays(2), dialog.selectedlastdate)
            Assert.Equal(1, dialog.selectedcount)
        End Using
    End Sub

    <Fact>
    Public Sub ARangeLongerThanTheLimitIsRefusedAndOlderSystemsChooseOneDay()
        Dim context = LoginAs("admin", "admin")
        Using dialog As New fCalendar
            dialog.Setup(first, first.AddDays(1), 3)
            Dim shown As Date()
            Dim message As Func(Of String) = Nothing
            Dim stayed As Boolean
            WhenShown(Of fCalendar)(Sub(calendar)
                                        shown = {calendar.CalendarControl1.SelectionStart, calendar.CalendarControl1.SelectionEnd}
                                        calendar.CalendarControl1.SetSelection(first, first.AddDays(4))
                                        ' AnswerMessage is armed before the press, and message()
                                        ' later gives the text of the box that press shows.
                                        message = AnswerMessage()
                                        Press(calendar, "SButton1")
                                        ' Read right after the refused press, so it shows that the
                                        ' dialog stayed open for a second try.
                                        stayed = calendar.Visible
                                        calendar.CalendarControl1.SetSelection(first, first.AddDays(3))
                                        Press(calendar, "SButton1")
                                    End Sub)
            Assert.Equal(DialogResult.OK, dialog.ShowDialog())
            Assert.Equal({first, first.AddDays(2)}, shown)
            Assert.Equal("At most 3 days can be selected.", message())
            Assert.True(stayed)
            Assert.Equal(first.AddDays(2), dialog.selectedlastdate)
            Assert.Equal(3, dialog.selectedcount)
        End Using

        ' With this older version, the six-day span below ends with a count of 1.
        context.systemversion = New atscommon.PlatformVersion(4, 7, 9)
        Using dialog As New fCalendar
            dialog.Setup(first, first.AddDays(1), 3)
            WhenShown(Of fCalendar)(Sub(calendar)
                                        calendar.CalendarControl1.SetSelection(first, first.AddDays(5))
                                        Press(calendar, "SButton1")
                                    End Sub)
            Assert.Equal(DialogResult.OK, dialog.ShowDialog())
            Assert.Equal(1, dialog.selectedcount)
        End Using
    End Sub
End Class
