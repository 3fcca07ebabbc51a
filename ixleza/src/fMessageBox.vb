Imports System.Drawing
Imports System.Windows.Forms
Imports atsskin.Skin

''' <summary>
''' Custom dialog used by YesNoBox and dialog box.
''' </summary>
''' <remarks></remarks>
Public Class fMessageBox

    ' result from operator
    Friend messagesuppress As Boolean
    ''' <summary>
    ''' Set before DialogResult OK and read by the caller afterwards.
    ''' </summary>
    Friend messageresult As MsgBoxResult

    ' constants
    Const BUTTONSPACER As Integer = 20
    Const BORDER As Integer = 100
    Const ADDWIDTH As Integer = 20
    Const ADDHEIGHT As Integer = 75

    ' fields
    Private messagecaller As Form
    Private messagestyle As MsgBoxStyle
    Private messageautoresult As MsgBoxResult
    ''' <summary>
    ''' Stays False until Setup, so label resizes during InitializeComponent do not run SetLayout.
    ''' Setup sets it before assigning the prompt, so the new text sizes and places the form.
    ''' </summary>
    Private setupflag As Boolean

    ''' <summary>
    ''' Create the form and apply the skin
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' designer
        InitializeComponent()

        ' skin
        afterinitialize()

    End Sub

    ''' <summary>
    ''' Handles the message box setup.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Setup(ByVal caller As Form, _
                     ByVal prompt As Object, _
                     ByVal style As MsgBoxStyle, _
                     ByVal title As Object, _
                     ByVal autoresult As MsgBoxResult, _
                     ByVal suppress As Boolean)

        ' store
        messagecaller = caller
        messagestyle = style
        messageautoresult = autoresult

        ' limit width to .7 of horizontal resolution
        messagelabel.MaximumSize = New System.Drawing.Size(monitorhresolution * 0.7, 1000)

        ' text in title is visible too (without the splash strip)
        Text = title

        ' also this text goes into the base title for the skin
        SkinText = Text

        ' set flag to assure that fully layout when message sets up
        setupflag = True

        ' message
        messagelabel.Text = prompt

        ' pre
        Dim buttonlayout As Integer
        Dim buttonx As Integer

        ' buttons
        If (style And MsgBoxStyle.OkOnly) = 0 Then
            ' MsgBoxStyle.OkOnly is zero, so this test always passes. One centred button is the
            ' default, and the YesNo test below replaces it.
            buttonlayout = 1
            buttonx = (ClientSize.Width - firstbutton.Width) / 2.0
        End If
        If (style And MsgBoxStyle.YesNo) = MsgBoxStyle.YesNo Then
            buttonlayout = 2
            ' For example, width 224, button 80 and factor 1 give (224 - 160 - 20) / 2 = 22.
            buttonx = (ClientSize.Width - 2 * firstbutton.Width - BUTTONSPACER * monitordpixfactor) / 2.0
        End If

        ' If the check reaches within a scaled 40 px of the first button, the form grows by twice
        ' the overlap plus 40, because the buttons are centred. For example, Right 120 and buttonx
        ' 22 at factor 1 grow Width by 2 * 98 + 40 = 236.
        If suppress Then

            ' suppress show
            suppresscheck.Text = GetText(Name, 4)
            ' The handlers report suppression only while the check is visible.
            suppresscheck.Visible = True

            ' check fit
            If suppresscheck.Right > (buttonx - CInt(40 * monitordpixfactor)) Then

                ' extend
                Width += (2 * (suppresscheck.Right - buttonx) + CInt(40 * monitordpixfactor))

            End If

        End If

        ' layout buttons
        Select Case buttonlayout

            Case 1
                firstbutton.Left = (ClientSize.Width - firstbutton.Width) / 2.0

            Case 2
                firstbutton.Left = (ClientSize.Width - 2 * firstbutton.Width - BUTTONSPACER * monitordpixfactor) / 2.0
                secondbutton.Left = firstbutton.Left + firstbutton.Width + CInt(BUTTONSPACER * monitordpixfactor)

        End Select

        ' display first button
        firstbutton.Text = GetText(Name, 1)
        firstbutton.Visible = True
        ' The click handlers copy this Tag into messageresult.
        firstbutton.Tag = MsgBoxResult.Ok

        ' display both buttons if appropriate
        If (style And MsgBoxStyle.YesNo) = MsgBoxStyle.YesNo Then

            ' yes
            firstbutton.Text = GetText(Name, 2)

            ' no
            secondbutton.Text = GetText(Name, 3)

            ' results
            firstbutton.Tag = MsgBoxResult.Yes
            secondbutton.Tag = MsgBoxResult.No
            firstbutton.Visible = True
            secondbutton.Visible = True

        End If

        ' start timer if auto return
        If autoresult > 0 Then autotimer.Enabled = True

        ' mainimage image
        If (style And MsgBoxStyle.Information) = MsgBoxStyle.Information Then
            mainimage.SkinImage = My.Resources.message_info
        ElseIf (style And MsgBoxStyle.Exclamation) = MsgBoxStyle.Exclamation Then
            ' Exclamation (48) contains the bits of Critical (16) and Question (32), so it must be
            ' tested before them, or a warning would show the critical icon. With no icon flag the
            ' image stays Nothing.
            mainimage.SkinImage = My.Resources.message_warning
        ElseIf (style And MsgBoxStyle.Critical) = MsgBoxStyle.Critical Then
            mainimage.SkinImage = My.Resources.message_critical
        ElseIf (style And MsgBoxStyle.Question) = MsgBoxStyle.Question Then
            mainimage.SkinImage = My.Resources.message_question
        End If

    End Sub

    ''' <summary>
    ''' Respond to button clicks
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub firstbutton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles firstbutton.Click

        ' result
        messageresult = firstbutton.Tag

        ' supress result
        messagesuppress = suppresscheck.Visible AndAlso suppresscheck.Checked

        ' accepted
        DialogResult = System.Windows.Forms.DialogResult.OK

    End Sub

    ''' <summary>
    ''' Respond to button clicks
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub secondbutton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles secondbutton.Click

        ' result
        messageresult = secondbutton.Tag

        ' supress result
        messagesuppress = suppresscheck.Visible AndAlso suppresscheck.Checked

        ' accepted
        DialogResult = System.Windows.Forms.DialogResult.OK

    End Sub

    ''' <summary>
    ''' Called when label size changes.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub messagelabel_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles messagelabel.SizeChanged

        ' check setup
        If setupflag Then SetLayout()

    End Sub

    ''' <summary>
    ''' Set form and label positioning.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetLayout()

        ' defer
        SuspendLayout()

        ' form size
        Width = drawskinsideborder + messagelabel.Left + messagelabel.Width + CInt(ADDWIDTH * monitordpixfactor) + drawskinsideborder
        ' For example, label top 20 and height 13 at factor 1 give 108 plus the skin borders.
        Height = drawskintopborder + messagelabel.Top + messagelabel.Height + CInt(ADDHEIGHT * monitordpiyfactor) + drawskinbottomborder

        ' location
        Dim locationx As Integer
        Dim locationy As Integer

        ' apply algorithm if statrt windows state
        If messagecaller Is Nothing OrElse Not messagecaller.IsHandleCreated OrElse messagecaller.WindowState = FormWindowState.Minimized Then

            ' put on main screen
            locationx = Screen.PrimaryScreen.Bounds.Left + CInt((Screen.PrimaryScreen.Bounds.Width - Width) / 2.0)
            ' The primary screen is used when there is no caller, the caller has no handle, or the
            ' caller is minimized.
            locationy = Screen.PrimaryScreen.Bounds.Top + CInt((Screen.PrimaryScreen.Bounds.Height - Height) / 2.0)

        Else

            ' put center on caller with limitation to the entity of screens
            locationx = messagecaller.Left + CInt((messagecaller.Width - Width) / 2.0)
            locationy = messagecaller.Top + CInt((messagecaller.Height - Height) / 2.0)
            ' The horizontal limit spans monitorhresolution times atslocal.monitors, while the
            ' vertical one uses a single height. For example, 1920, two monitors and width 300
            ' allow Left up to 3840 - 100 - 300 = 3440.
            If locationx + Width > monitorhresolution * atslocal.monitors - BORDER Then locationx = monitorhresolution * atslocal.monitors - BORDER - Width
            ' This runs after the right limit, so a dialog wider than the space starts at BORDER.
            If locationx < BORDER Then locationx = BORDER
            If locationy + Height > monitorvresolution - BORDER Then locationy = monitorvresolution - BORDER - Height
            If locationy < BORDER Then locationy = BORDER

        End If

        ' location
        Left = locationx
        Top = locationy

        ' set layout
        ResumeLayout()

    End Sub

    ''' <summary>
    ''' Default response after timer times out.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub autotimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles autotimer.Tick

        ' turn off
        autotimer.Enabled = False

        ' result
        messageresult = messageautoresult

        ' supress result
        messagesuppress = suppresscheck.Visible AndAlso suppresscheck.Checked

        ' accepted
        DialogResult = System.Windows.Forms.DialogResult.OK

    End Sub

    ''' <summary>
    ''' Cease all actives if form closes
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub fMessageBox_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' turn off
        autotimer.Enabled = False

    End Sub

End Class
