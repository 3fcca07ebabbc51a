Imports System.Windows.Forms
Imports atsskin.Skin

''' <summary>
''' This form supervise longer time lasting operations
''' </summary>
''' <remarks></remarks>
Public Class fProgress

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
    ''' The context invoking the dialog
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Context As Int16

    ''' <summary>
    ''' Setup the initial text
    ''' </summary>
    ''' <param name="text"></param>
    ''' <remarks></remarks>
    Public Sub Setup(ByVal text As String)

        ' set new text
        SkinText = text

    End Sub

    ''' <summary>
    ''' Update the status with a value between 0.00 and 1.00
    ''' </summary>
    ''' <param name="progress"></param>
    ''' <remarks></remarks>
    Public Sub UpdateProgress(ByVal progress As Single)

        ' update
        SProgressBar1.Value = progress * SProgressBar1.Maximum

        ' update label
        percentlabel.Text = Format(progress * 100, "0.00") & " %"

    End Sub

    ''' <summary>
    ''' The accepted flag blocks the form getting unloaded before DialogResult OK is set.
    ''' </summary>
    ''' <remarks></remarks>
    Private accepted As Boolean

    ''' <summary>
    ''' Force the dialog to be closed
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ExternalAccept()

        ' set flag
        accepted = True

        ' dialog result
        DialogResult = System.Windows.Forms.DialogResult.OK

    End Sub

    ''' <summary>
    ''' Do not permit user to cancel on closing
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub fProgress_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Closing is cancelled unless ExternalAccept has run or mastercloseflag is set, so neither
        ' the title bar close button nor Alt+F4 can dismiss the dialog while the operation runs.
        ' ExternalAccept sets accepted before it assigns DialogResult, because on a modal form
        ' that assignment raises this event.
        If Not accepted AndAlso Not mastercloseflag Then e.Cancel = True

    End Sub

    ''' <summary>
    ''' Load associated texts
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub fProgress_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' load
        LoadTexts(Me)

    End Sub

End Class
