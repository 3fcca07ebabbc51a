''' <summary>
''' The observer main window: the event grid of the logged-in system. Ctrl+F shows or hides its
''' find panel, Enter closes or accepts the selected alarm; a link clicked in an event message opens
''' in a window of its own.
''' </summary>
Public Class fObserver
    Inherits atsskin.fSkin

    Private WithEvents grid As New MainEventGrid With {.Dock = DockStyle.Fill}

    Public Sub New()
        Name = "fObserver"
        ClientSize = New Size(1000, 400)
        FormBorderStyle2 = FormStyle.STYLE_DIALOG
        KeyPreview = True
        Controls.Add(grid)
        afterinitialize()
        SkinText = maincontext.administratorservername & " - " & maincontext.username
        Text = SkinText
        observergrid = grid
        grid.LoadGrid()
    End Sub

    Private Sub fObserver_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F AndAlso e.Control Then grid.ToggleSearch()
        If e.KeyCode = Keys.Enter Then grid.CloseAlarm()
    End Sub

    Private Sub fObserver_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        atsskin.Skin.mastercloseflag = True
    End Sub

    Private Sub grid_OpenContent(context As MasterAdminContext, url As String) Handles grid.OpenContent
        Dim window As New atsskin.fSkin With {.Name = "fContent", .ClientSize = New Size(800, 600), .FormBorderStyle2 = FormStyle.STYLE_DIALOG}
        Dim browser As New Gecko.GeckoWebBrowser With {.Dock = DockStyle.Fill}
        window.Controls.Add(browser)
        window.afterinitialize()
        window.SkinText = url
        window.Show(Me)
        browser.Navigate(url)
    End Sub
End Class
