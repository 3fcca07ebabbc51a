' Dialog that collects how an alarm is closed: confirming with typed text sets closedescription
' and closestage 2, while SButton3 sets closestage 1 with no text, and both return DialogResult OK
' for the caller to read. Setup must run before the form loads, because the Load handler reads its
' flags to enable CheckBox1 and SButton3. SComboBox1 mirrors the EVENTTEXT rows of the admin
' dataset behind a header item at index 0, so item i maps to customtextid(i - 1), and choosing an
' item copies its text into TextBox1. The add and delete buttons only send commands, and the list
' is rebuilt when EventTextCallback receives ADD or REMOVE.
Imports atscomm
Imports atscommon

''' <summary>
''' Form to get close information.
''' </summary>
Public Class fCloseAlarm
    Inherits atsskin.fSkin
    Public closedescription As String
    Public closestage As Integer

    Private setupnocomment As Boolean
    Private setupaccept As Boolean

    ''' <summary>
    ''' Stored text ids in combo order, offset by one because of the header item.
    ''' </summary>
    Private customtextid As Integer()

    ''' <summary>
    ''' While False, selection changes in SComboBox1 do not overwrite TextBox1, so callback
    ''' reselection keeps the user's typed text.
    ''' </summary>
    Private copytextflag As Boolean = True
    ''' <summary>
    ''' Records whether the version and permission check passed, so CheckBox1 can re-enable
    ''' add/delete only in that case.
    ''' </summary>
    Private allowbuttons As Boolean

    Public Sub New()
        InitializeComponent()
        MyBase.afterinitialize()
    End Sub

    ''' <summary>
    ''' Setup.
    ''' </summary>
    Public Sub Setup(ByVal nocomment As Boolean, ByVal accept As Boolean)
        setupnocomment = nocomment
        setupaccept = accept
    End Sub

    Public Sub EventTextCallback(ByVal action As String, ByVal textid As Integer, ByVal result As String)
        ' Capture the selected id before the list is rebuilt, because a rebuild can shift the
        ' indexes.
        Dim selectedid As Integer = 0
        If SComboBox1.SelectedIndex > 0 Then selectedid = customtextid(SComboBox1.SelectedIndex - 1)

        copytextflag = False
        Select Case action
            Case "ADD", "REMOVE"
                refreshcustomtexts()
                ' Reset to the header, then restore the previous selection by id if it still
                ' exists; e.g. id 7 at item 3 moves to item 2 after an earlier row is removed.
                SComboBox1.SelectedIndex = 0
                If selectedid > 0 Then
                    Dim index As Integer = Array.IndexOf(customtextid, selectedid)
                    If index > -1 Then SComboBox1.SelectedIndex = index + 1
                End If
            Case "SELECT"
                Dim index As Integer = Array.IndexOf(customtextid, textid)
                If index > -1 Then SComboBox1.SelectedIndex = index + 1
        End Select
        copytextflag = True
    End Sub

    Private Sub fCloseAlarm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        LoadTexts(Me)

        Me.TextBox1.Properties.AppearanceReadOnly.ForeColor = atsskin.Skin.KNOWNCOLORS.SKINFACELIGHTCOLOR

        ' SButton1 gets a different caption unless the no-comment mode was requested.
        If Not setupnocomment Then Me.SButton1.Text = GetText(MyBase.Name, 8)

        ' Run the handler once so the counter label is filled before any typing.
        TextBox1_TextChanged(Me.TextBox1, New EventArgs)

        Me.CheckBox1.Enabled = setupnocomment
        Me.SButton3.Enabled = setupaccept
        ' Add and delete are enabled only on system version 5.0.2 or newer and with the VPMODAL
        ' common permission.
        If maincontext.systemversion.CompareTo(New PlatformVersion(5, 0, 2)) >= 0 AndAlso maincontext.security.GetCommonPermission(atscommon.SecurityCommon.CommonPermissions.VPMODAL, True) = True Then
            allowbuttons = True
            Me.addbutton.Enabled = True
            Me.deletebutton.Enabled = True
        End If

        refreshcustomtexts()
        SComboBox1.SelectedIndex = 0
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        ' Shows remaining and maximum length; e.g. MaxLength 200 with 50 characters typed gives
        ' "150 (200)".
        Me.Label11.Text = (TextBox1.Properties.MaxLength - Me.TextBox1.Text.Length) & " (" & TextBox1.Properties.MaxLength & ")"
    End Sub

    Private Sub SButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SButton1.Click
        closedescription = validateinput()
        ' Blank or whitespace-only input keeps the dialog open.
        If closedescription = "" Then
            Me.TextBox1.Focus()
            Exit Sub
        End If
        closestage = 2
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        ' Checking fills a fixed read-only text and locks the stored-text controls; unchecking
        ' clears the text for fresh input.
        Me.TextBox1.ReadOnly = CheckBox1.Checked
        Me.SComboBox1.Enabled = Not CheckBox1.Checked
        Me.addbutton.Enabled = allowbuttons AndAlso Not CheckBox1.Checked
        Me.deletebutton.Enabled = allowbuttons AndAlso Not CheckBox1.Checked
        Me.SComboBox1.SelectedIndex = 0
        If Me.TextBox1.ReadOnly Then
            Me.TextBox1.Text = GetText(MyBase.Name, 18)
        Else
            Me.TextBox1.Text = ""
            Me.SComboBox1.Focus()
        End If
    End Sub

    Private Sub SComboBox1_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles SComboBox1.Popup
        Dim popup As DevExpress.Utils.Win.IPopupControl = sender
        ' Keep the drop-down no wider than the combo box.
        If popup.PopupWindow.Width > SComboBox1.Width Then popup.PopupWindow.Width = SComboBox1.Width
    End Sub

    Private Sub SComboBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SComboBox1.SelectedIndexChanged
        If copytextflag AndAlso SComboBox1.SelectedIndex >= 1 Then
            Dim value As String = getcustomdescription(customtextid(SComboBox1.SelectedIndex - 1))
            Me.TextBox1.Text = value
        End If
    End Sub

    Private Sub refreshcustomtexts()
        Dim rows() As MainAdministratorDataSet.EVENTTEXTRow = maincontext.admindataset.EVENTTEXT.Select()
        ' With no rows this yields an empty array, leaving only the header item.
        ReDim customtextid(rows.Length - 1)
        Me.SComboBox1.Properties.Items.Clear()
        Me.SComboBox1.Properties.Items.BeginUpdate()
        Me.SComboBox1.Properties.Items.Add("--- " & GetText(MyBase.Name, 19) & " ---")
        For i As Integer = 0 To rows.Length - 1
            customtextid(i) = rows(i).id
            ' Items read "id - description", with line breaks flattened to spaces so each fits on
            ' one line.
            Dim s As String = Converter.ToString(customtextid(i)) & " - " & rows(i).description.Replace(vbCrLf, " ")
            Me.SComboBox1.Properties.Items.Add(s)
        Next
        Me.SComboBox1.Properties.Items.EndUpdate()
    End Sub

    Private Function getcustomdescription(ByVal id As Integer) As String
        Dim rows() As MainAdministratorDataSet.EVENTTEXTRow = maincontext.admindataset.EVENTTEXT.Select("id=" & Converter.ToString(id))
        ' Any result other than exactly one matching row gives an empty string.
        If rows.Length = 1 Then
            Return rows(0).description
        Else
            Return ""
        End If
    End Function

    Private Function validateinput() As String
        Dim result As String = Me.TextBox1.Text
        result = result.Trim(" "c, vbCr, vbLf, vbTab)
        If result = "" Then
            Return ""
        Else
            Return result
        End If
    End Function

    Private Sub addbutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles addbutton.Click
        Dim description As String = validateinput()
        If description = "" Then Exit Sub
        Dim id As Integer
        ' Sends id 0 when the header is selected, otherwise the selected text's id.
        If SComboBox1.SelectedIndex = 0 Then
            id = 0
        Else
            id = customtextid(SComboBox1.SelectedIndex - 1)
        End If
        ' On failure only a message is shown; the list changes only through EventTextCallback.
        If Not maincontext.admincommander.SendCommand(New String() {"eventex", "addtext", Converter.ToString(id), description}, 0, 0, False, 0, Nothing) Then
            MessageBox(Me, GetText("common", 1), MsgBoxStyle.Critical, msgboxtitle, Nothing)
        End If
    End Sub

    Private Sub fCloseAlarm_Shown(ByVal sender As atsskin.fSkin) Handles MyBase.Shown
        SComboBox1.Focus()
    End Sub

    Private Sub SButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SButton3.Click
        closestage = 1
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub deletebutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles deletebutton.Click
        ' The header item has no stored text to remove.
        If Me.SComboBox1.SelectedIndex = 0 Then Exit Sub
        Dim id As Integer = customtextid(SComboBox1.SelectedIndex - 1)
        If Not maincontext.admincommander.SendCommand(New String() {"eventex", "removetext", Converter.ToString(id)}, 0, 0, False, 0, Nothing) Then
            MessageBox(Me, GetText("common", 1), MsgBoxStyle.Critical, msgboxtitle, Nothing)
        End If
    End Sub

End Class
