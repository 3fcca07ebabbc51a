''' <summary>
''' A dialog for picking one date or a date range, which hands the choice back through its public
''' fields. The caller calls one Setup overload before showing it, because Load reads the values
''' Setup stores. Load turns on range selection only when more than one day is allowed and the
''' platform version is at least 4.8.0. It then applies the initial selection. The button copies the
''' selection out and closes with OK, unless the range is longer than allowed.
''' </summary>
Public Class fCalendar
    Inherits atsskin.fSkin

    Public selectedfirstdate As Date
    Public selectedlastdate As Date
    Public selectedcount As Integer

    ''' <summary>
    ''' Stays Nothing unless Setup runs, and then Load leaves the calendar as it is.
    ''' </summary>
    Dim initialfirstdate As Date?
    Dim initiallastdate As Date?
    ''' <summary>
    ''' Stays zero without Setup, so range mode is never turned on.
    ''' </summary>
    Dim maxrangesize As Integer

    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        afterinitialize()
    End Sub

    Public Sub Setup(firstdate As Date)
        initialfirstdate = firstdate

        maxrangesize = 1
    End Sub

    Public Sub Setup(firstdate As Date, lastdate As Date, rangesize As Integer)
        initialfirstdate = firstdate
        initiallastdate = lastdate
        maxrangesize = rangesize

        ' Without this, setting EditValue in Load could collapse the selected range to a single
        ' date.
        CalendarControl1.SyncSelectionWithEditValue = False
    End Sub

    Private Sub fCalendar_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LoadTexts(Me)

        If maincontext.systemversion.CompareTo(New atscommon.PlatformVersion(4, 8, 0)) >= 0 AndAlso maxrangesize > 1 Then
            CalendarControl1.SelectionMode = DevExpress.XtraEditors.Repository.CalendarSelectionMode.Multiple
        End If

        If initialfirstdate IsNot Nothing Then
            If maxrangesize = 1 Then
                CalendarControl1.SetSelection(initialfirstdate.Value)
            Else
                ' The end passed here is one day past the last date, which matches the one-day
                ' subtraction in the button handler.
                CalendarControl1.SetSelection(initialfirstdate.Value, initiallastdate.Value.AddDays(1))
            End If

            CalendarControl1.EditValue = initialfirstdate.Value
        End If
    End Sub

    Private Sub SButton1_Click(sender As Object, e As EventArgs) Handles SButton1.Click
        selectedfirstdate = CalendarControl1.SelectionStart
        ' Example: a selection from the 3rd to the 5th has SelectionEnd on the 6th. That gives a
        ' last date of the 5th and, in range mode, a count of 2 + 1 = 3.
        selectedlastdate = CalendarControl1.SelectionEnd.AddDays(-1)
        selectedcount = 1

        If CalendarControl1.SelectionMode = DevExpress.XtraEditors.Repository.CalendarSelectionMode.Multiple Then
            selectedcount = CInt(selectedlastdate.Subtract(selectedfirstdate).TotalDays) + 1

            If selectedcount > maxrangesize Then
                MessageBox(Me, GetText(Name, 50).Replace("<n>", CStr(maxrangesize)), MsgBoxStyle.Critical, msgboxtitle, CType(0, MsgBoxResult))

                Exit Sub
            End If
        End If

        DialogResult = DialogResult.OK
    End Sub

    Private Sub CalendarControl1_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles CalendarControl1.MouseDown
        ' Clicks made with Ctrl held are marked handled, so the calendar ignores them.
        DevExpress.Utils.DXMouseEventArgs.GetMouseArgs(e).Handled = (ModifierKeys And Keys.Control) = Keys.Control
    End Sub

    Private Sub fCalendar_Shown(sender As atsskin.fSkin) Handles Me.Shown
        Width = drawskinsideborder + CalendarControl1.Left + CalendarControl1.Width + CalendarControl1.Left + drawskinsideborder
        ' A fixed strip of 61 pixels, scaled by the vertical DPI factor, is added under the
        ' calendar.
        Height = drawskintopborder + CalendarControl1.Top + CalendarControl1.Height + CInt(61 * atsskin.Skin.monitordpiyfactor) + drawskinbottomborder
    End Sub
End Class
