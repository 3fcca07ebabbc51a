<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fDualLogin
    Inherits atsskin.fSkin

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents loginbutton As atsskin.SkinButton
    Friend WithEvents leavebutton As atsskin.SkinButton
    Friend WithEvents passwordtextbox As atsskin.SkinTextBox
    Friend WithEvents usertextbox As atsskin.SkinTextBox
    Friend WithEvents usernamelabel As System.Windows.Forms.Label
    Friend WithEvents passwordlabel As System.Windows.Forms.Label
    Friend WithEvents loginpanel As atsskin.DPIPanel
    Friend WithEvents statuslabel As System.Windows.Forms.Label
    Friend WithEvents statusimagebox As ixleza.SkinImageBox
    Friend WithEvents loggedpanel As atsskin.DPIPanel
    Friend WithEvents logoutbutton As atsskin.SkinButton
    Friend WithEvents infobutton1 As atsskin.SkinButton
    Friend WithEvents userimagebox As SkinImageBox
    Friend WithEvents userlabel As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.loginbutton = New atsskin.SkinButton()
        Me.leavebutton = New atsskin.SkinButton()
        Me.passwordtextbox = New atsskin.SkinTextBox()
        Me.usertextbox = New atsskin.SkinTextBox()
        Me.usernamelabel = New System.Windows.Forms.Label()
        Me.passwordlabel = New System.Windows.Forms.Label()
        Me.loginpanel = New atsskin.DPIPanel()
        Me.infobutton1 = New atsskin.SkinButton()
        Me.statuslabel = New System.Windows.Forms.Label()
        Me.loggedpanel = New atsskin.DPIPanel()
        Me.userlabel = New System.Windows.Forms.Label()
        Me.userimagebox = New ixleza.SkinImageBox()
        Me.logoutbutton = New atsskin.SkinButton()
        Me.statusimagebox = New ixleza.SkinImageBox()
        CType(Me.passwordtextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.usertextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.loginpanel.SuspendLayout()
        Me.loggedpanel.SuspendLayout()
        Me.SuspendLayout()
        'loginbutton
        Me.loginbutton.AccessibleDescription = "text|6"
        Me.loginbutton.AllowDoubleClick = False
        Me.loginbutton.AllowEllipsis = False
        Me.loginbutton.AllowRightClick = False
        Me.loginbutton.AllowRightRepeat = False
        Me.loginbutton.CheckBoxStyle = atsskin.SkinButton.CHECKBOXSTYLES.NONE
        Me.loginbutton.Checked = False
        Me.loginbutton.checkstatus = 0
        Me.loginbutton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.loginbutton.DisabledImage = Nothing
        Me.loginbutton.ForeColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.loginbutton.HoverImage = Nothing
        Me.loginbutton.ImageOff = Nothing
        Me.loginbutton.Index = 0
        Me.loginbutton.Location = New System.Drawing.Point(192, 104)
        Me.loginbutton.Name = "loginbutton"
        Me.loginbutton.PixelAlign = atsskin.SkinButton.IMAGEALIGNMENTS.NONE
        Me.loginbutton.Size = New System.Drawing.Size(80, 28)
        Me.loginbutton.TabIndex = 5
        Me.loginbutton.Text = "login"
        Me.loginbutton.UseVisualStyleBackColor = False
        'leavebutton
        Me.leavebutton.AccessibleDescription = "text|7"
        Me.leavebutton.AllowDoubleClick = False
        Me.leavebutton.AllowEllipsis = False
        Me.leavebutton.AllowRightClick = False
        Me.leavebutton.AllowRightRepeat = False
        Me.leavebutton.CheckBoxStyle = atsskin.SkinButton.CHECKBOXSTYLES.NONE
        Me.leavebutton.Checked = False
        Me.leavebutton.checkstatus = 0
        Me.leavebutton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.leavebutton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.leavebutton.DisabledImage = Nothing
        Me.leavebutton.ForeColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.leavebutton.HoverImage = Nothing
        Me.leavebutton.ImageOff = Nothing
        Me.leavebutton.Index = 0
        Me.leavebutton.Location = New System.Drawing.Point(288, 104)
        Me.leavebutton.Name = "leavebutton"
        Me.leavebutton.PixelAlign = atsskin.SkinButton.IMAGEALIGNMENTS.NONE
        Me.leavebutton.Size = New System.Drawing.Size(80, 28)
        Me.leavebutton.TabIndex = 6
        Me.leavebutton.Text = "leave"
        Me.leavebutton.UseVisualStyleBackColor = False
        'passwordtextbox
        Me.passwordtextbox.AllowReset = False
        Me.passwordtextbox.BlockPaste = False
        Me.passwordtextbox.InPlaceEditor = False
        Me.passwordtextbox.Location = New System.Drawing.Point(192, 60)
        Me.passwordtextbox.Name = "passwordtextbox"
        Me.passwordtextbox.Properties.AutoHeight = False
        Me.passwordtextbox.Properties.MaxLength = 50
        Me.passwordtextbox.Properties.PasswordChar = Global.Microsoft.VisualBasic.ChrW(9679)
        Me.passwordtextbox.Size = New System.Drawing.Size(176, 28)
        Me.passwordtextbox.Status = atsskin.SkinTextBox.SkinStatus.NORMAL
        Me.passwordtextbox.TabIndex = 3
        'usertextbox
        Me.usertextbox.AllowReset = False
        Me.usertextbox.BlockPaste = False
        Me.usertextbox.InPlaceEditor = False
        Me.usertextbox.Location = New System.Drawing.Point(192, 16)
        Me.usertextbox.Name = "usertextbox"
        Me.usertextbox.Properties.AutoHeight = False
        Me.usertextbox.Properties.MaxLength = 50
        Me.usertextbox.Size = New System.Drawing.Size(176, 28)
        Me.usertextbox.Status = atsskin.SkinTextBox.SkinStatus.NORMAL
        Me.usertextbox.TabIndex = 1
        'usernamelabel
        Me.usernamelabel.AccessibleDescription = "text|4"
        Me.usernamelabel.Location = New System.Drawing.Point(16, 22)
        Me.usernamelabel.Name = "usernamelabel"
        Me.usernamelabel.Size = New System.Drawing.Size(172, 16)
        Me.usernamelabel.TabIndex = 0
        Me.usernamelabel.Text = "username"
        'passwordlabel
        Me.passwordlabel.AccessibleDescription = "text|5"
        Me.passwordlabel.Location = New System.Drawing.Point(16, 66)
        Me.passwordlabel.Name = "passwordlabel"
        Me.passwordlabel.Size = New System.Drawing.Size(172, 16)
        Me.passwordlabel.TabIndex = 2
        Me.passwordlabel.Text = "password"
        'loginpanel
        Me.loginpanel.Buffered = False
        Me.loginpanel.Controls.Add(Me.infobutton1)
        Me.loginpanel.Controls.Add(Me.usertextbox)
        Me.loginpanel.Controls.Add(Me.leavebutton)
        Me.loginpanel.Controls.Add(Me.passwordlabel)
        Me.loginpanel.Controls.Add(Me.loginbutton)
        Me.loginpanel.Controls.Add(Me.usernamelabel)
        Me.loginpanel.Controls.Add(Me.passwordtextbox)
        Me.loginpanel.Location = New System.Drawing.Point(0, 0)
        Me.loginpanel.Name = "loginpanel"
        Me.loginpanel.Size = New System.Drawing.Size(384, 148)
        Me.loginpanel.TabIndex = 0
        'infobutton1
        Me.infobutton1.AllowDoubleClick = False
        Me.infobutton1.AllowEllipsis = False
        Me.infobutton1.AllowRightClick = False
        Me.infobutton1.AllowRightRepeat = False
        Me.infobutton1.CheckBoxStyle = atsskin.SkinButton.CHECKBOXSTYLES.NONE
        Me.infobutton1.Checked = False
        Me.infobutton1.checkstatus = 0
        Me.infobutton1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.infobutton1.DisabledImage = Nothing
        Me.infobutton1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(198, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(198, Byte), Integer))
        Me.infobutton1.HoverImage = Nothing
        Me.infobutton1.Image = Global.ixleza.My.Resources.Resources.message_info
        Me.infobutton1.ImageOff = Nothing
        Me.infobutton1.Index = 0
        Me.infobutton1.Location = New System.Drawing.Point(156, 106)
        Me.infobutton1.Name = "infobutton1"
        Me.infobutton1.PixelAlign = atsskin.SkinButton.IMAGEALIGNMENTS.FLOOR
        Me.infobutton1.Size = New System.Drawing.Size(28, 24)
        Me.infobutton1.TabIndex = 4
        Me.infobutton1.Tag = ""
        Me.infobutton1.UseVisualStyleBackColor = False
        'statuslabel
        Me.statuslabel.AccessibleDescription = "text|20"
        Me.statuslabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.statuslabel.Location = New System.Drawing.Point(52, 164)
        Me.statuslabel.Name = "statuslabel"
        Me.statuslabel.Size = New System.Drawing.Size(316, 16)
        Me.statuslabel.TabIndex = 11
        Me.statuslabel.Text = "statuslabel"
        'loggedpanel
        Me.loggedpanel.Buffered = False
        Me.loggedpanel.Controls.Add(Me.userlabel)
        Me.loggedpanel.Controls.Add(Me.userimagebox)
        Me.loggedpanel.Controls.Add(Me.logoutbutton)
        Me.loggedpanel.Location = New System.Drawing.Point(0, 0)
        Me.loggedpanel.Name = "loggedpanel"
        Me.loggedpanel.Size = New System.Drawing.Size(384, 148)
        Me.loggedpanel.TabIndex = 0
        Me.loggedpanel.Visible = False
        'userlabel
        Me.userlabel.AutoEllipsis = True
        Me.userlabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(150, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.userlabel.Location = New System.Drawing.Point(136, 12)
        Me.userlabel.Name = "userlabel"
        Me.userlabel.Size = New System.Drawing.Size(160, 16)
        Me.userlabel.TabIndex = 1
        Me.userlabel.Text = "userlabel"
        Me.userlabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'userimagebox
        Me.userimagebox.Buffered = False
        Me.userimagebox.ImageMode = ixleza.SkinImageBox.SkinImageMode.DEFAULT
        Me.userimagebox.ImageRatio = 1.0!
        Me.userimagebox.Location = New System.Drawing.Point(104, 8)
        Me.userimagebox.Name = "userimagebox"
        Me.userimagebox.Size = New System.Drawing.Size(24, 24)
        Me.userimagebox.SkinImage = Global.ixleza.My.Resources.Resources.user_general_darker
        Me.userimagebox.TabIndex = 0
        Me.userimagebox.TabStop = False
        'logoutbutton
        Me.logoutbutton.AccessibleDescription = "text|8"
        Me.logoutbutton.AllowDoubleClick = False
        Me.logoutbutton.AllowEllipsis = False
        Me.logoutbutton.AllowRightClick = False
        Me.logoutbutton.AllowRightRepeat = False
        Me.logoutbutton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.logoutbutton.CheckBoxStyle = atsskin.SkinButton.CHECKBOXSTYLES.NONE
        Me.logoutbutton.Checked = False
        Me.logoutbutton.checkstatus = 0
        Me.logoutbutton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.logoutbutton.DisabledImage = Nothing
        Me.logoutbutton.ForeColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.logoutbutton.HoverImage = Nothing
        Me.logoutbutton.ImageOff = Nothing
        Me.logoutbutton.Index = 0
        Me.logoutbutton.Location = New System.Drawing.Point(146, 62)
        Me.logoutbutton.Name = "logoutbutton"
        Me.logoutbutton.PixelAlign = atsskin.SkinButton.IMAGEALIGNMENTS.NONE
        Me.logoutbutton.Size = New System.Drawing.Size(80, 28)
        Me.logoutbutton.TabIndex = 2
        Me.logoutbutton.Text = "logout"
        Me.logoutbutton.UseVisualStyleBackColor = False
        'statusimagebox
        Me.statusimagebox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.statusimagebox.Buffered = False
        Me.statusimagebox.ImageMode = ixleza.SkinImageBox.SkinImageMode.DEFAULT
        Me.statusimagebox.ImageRatio = 1.0!
        Me.statusimagebox.Location = New System.Drawing.Point(16, 160)
        Me.statusimagebox.Name = "statusimagebox"
        Me.statusimagebox.Size = New System.Drawing.Size(24, 24)
        Me.statusimagebox.SkinImage = Global.ixleza.My.Resources.Resources.message_info
        Me.statusimagebox.TabIndex = 10
        Me.statusimagebox.TabStop = False
        'fDualLogin
        Me.AcceptButton = Me.loginbutton
        Me.AccessibleDescription = "text|1"
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.CancelButton = Me.leavebutton
        Me.ClientSize = New System.Drawing.Size(384, 200)
        Me.Controls.Add(Me.statusimagebox)
        Me.Controls.Add(Me.statuslabel)
        Me.Controls.Add(Me.loginpanel)
        Me.Controls.Add(Me.loggedpanel)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fDualLogin"
        Me.ShowInTaskbar = False
        Me.SkinIcon = Global.ixleza.My.Resources.Resources.user_login
        Me.SkinText = "|2"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "fDualLogin"
        Me.TopMost = True
        CType(Me.passwordtextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.usertextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.loginpanel.ResumeLayout(False)
        Me.loggedpanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
