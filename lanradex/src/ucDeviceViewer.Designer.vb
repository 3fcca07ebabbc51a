<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucDeviceViewer
    Inherits atsskin.SkinUserControl

    Friend WithEvents serverlabel As System.Windows.Forms.Label
    Friend WithEvents idlabel As System.Windows.Forms.Label
    Friend WithEvents devicelabel As System.Windows.Forms.Label
    Friend WithEvents devicepanel As DevExpress.XtraEditors.XtraScrollableControl
    Friend WithEvents devicecontrol As lanradex.DrawControl
    Friend WithEvents previousbutton As atsskin.SkinButton
    Friend WithEvents nextbutton As atsskin.SkinButton
    Friend WithEvents docker As atsskin.DPIPanel
    Friend WithEvents searchtextbox As atsskin.SkinTextBox
    Friend WithEvents searchtimer As System.Windows.Forms.Timer
    Friend WithEvents autofillimage As ixleza.SkinImageBox

    'Component overrides dispose to clean up the component list.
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

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

        Me.components = New System.ComponentModel.Container()
        Me.serverlabel = New System.Windows.Forms.Label()
        Me.idlabel = New System.Windows.Forms.Label()
        Me.devicelabel = New System.Windows.Forms.Label()
        Me.autofillimage = New ixleza.SkinImageBox()
        Me.devicepanel = New DevExpress.XtraEditors.XtraScrollableControl()
        Me.devicecontrol = New lanradex.DrawControl()
        Me.previousbutton = New atsskin.SkinButton()
        Me.nextbutton = New atsskin.SkinButton()
        Me.docker = New atsskin.DPIPanel()
        Me.searchtextbox = New atsskin.SkinTextBox()
        Me.searchtimer = New System.Windows.Forms.Timer(Me.components)
        Me.devicepanel.SuspendLayout()
        Me.docker.SuspendLayout()
        CType(Me.searchtextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'serverlabel
        '
        Me.serverlabel.AutoEllipsis = True
        Me.serverlabel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.serverlabel.Location = New System.Drawing.Point(272, 92)
        Me.serverlabel.Name = "serverlabel"
        Me.serverlabel.Size = New System.Drawing.Size(100, 16)
        Me.serverlabel.TabIndex = 4
        Me.serverlabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'idlabel
        '
        Me.idlabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.idlabel.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold)
        Me.idlabel.Location = New System.Drawing.Point(0, 92)
        Me.idlabel.Name = "idlabel"
        Me.idlabel.Size = New System.Drawing.Size(32, 16)
        Me.idlabel.TabIndex = 1
        Me.idlabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'devicelabel
        '
        Me.devicelabel.AutoEllipsis = True
        Me.devicelabel.Location = New System.Drawing.Point(40, 92)
        Me.devicelabel.Name = "devicelabel"
        Me.devicelabel.Size = New System.Drawing.Size(100, 16)
        Me.devicelabel.TabIndex = 2
        Me.devicelabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'autofillimage
        '
        Me.autofillimage.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.autofillimage.Buffered = False
        Me.autofillimage.Cursor = System.Windows.Forms.Cursors.Hand
        Me.autofillimage.Enabled = False
        Me.autofillimage.SkinImage = Nothing
        Me.autofillimage.ImageMode = ixleza.SkinImageBox.SkinImageMode.FILL
        Me.autofillimage.ImageRatio = 1.0!
        Me.autofillimage.Location = New System.Drawing.Point(16, 16)
        Me.autofillimage.Name = "autofillimage"
        Me.autofillimage.Size = New System.Drawing.Size(6, 3)
        Me.autofillimage.TabIndex = 0
        Me.autofillimage.TabStop = False
        Me.autofillimage.Visible = False
        '
        'devicepanel
        '
        Me.devicepanel.AlwaysScrollActiveControlIntoView = False
        Me.devicepanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.devicepanel.Controls.Add(Me.autofillimage)
        Me.devicepanel.Controls.Add(Me.devicecontrol)
        Me.devicepanel.Location = New System.Drawing.Point(0, 0)
        Me.devicepanel.Name = "devicepanel"
        Me.devicepanel.Size = New System.Drawing.Size(400, 80)
        Me.devicepanel.TabIndex = 0
        '
        'devicecontrol
        '
        Me.devicecontrol.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.devicecontrol.Location = New System.Drawing.Point(0, 0)
        Me.devicecontrol.Name = "devicecontrol"
        Me.devicecontrol.ResizeRedraw = False
        Me.devicecontrol.Size = New System.Drawing.Size(400, 28)
        Me.devicecontrol.TabIndex = 0
        '
        'previousbutton
        '
        Me.previousbutton.AllowDoubleClick = False
        Me.previousbutton.AllowEllipsis = False
        Me.previousbutton.AllowRightClick = False
        Me.previousbutton.AllowRightRepeat = False
        Me.previousbutton.AllowSkin = False
        Me.previousbutton.CheckBoxStyle = atsskin.SkinButton.CHECKBOXSTYLES.NONE
        Me.previousbutton.Checked = False
        Me.previousbutton.CheckStatus = System.Windows.Forms.CheckState.Unchecked
        Me.previousbutton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.previousbutton.DefaultBackColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.previousbutton.DisabledImage = Nothing
        Me.previousbutton.Frozen = False
        Me.previousbutton.HoverImage = Nothing
        Me.previousbutton.Image = My.Resources.Resources.mon_stepleft
        Me.previousbutton.ImageDeflate = 1
        Me.previousbutton.ImageOff = Nothing
        Me.previousbutton.Index = 0
        Me.previousbutton.Location = New System.Drawing.Point(244, 88)
        Me.previousbutton.Name = "previousbutton"
        Me.previousbutton.Size = New System.Drawing.Size(20, 24)
        Me.previousbutton.TabIndex = 3
        Me.previousbutton.Tag = "0"
        Me.previousbutton.UseVisualStyleBackColor = False
        '
        'nextbutton
        '
        Me.nextbutton.AllowDoubleClick = False
        Me.nextbutton.AllowEllipsis = False
        Me.nextbutton.AllowRightClick = False
        Me.nextbutton.AllowRightRepeat = False
        Me.nextbutton.AllowSkin = False
        Me.nextbutton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nextbutton.CheckBoxStyle = atsskin.SkinButton.CHECKBOXSTYLES.NONE
        Me.nextbutton.Checked = False
        Me.nextbutton.CheckStatus = System.Windows.Forms.CheckState.Unchecked
        Me.nextbutton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.nextbutton.DefaultBackColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.nextbutton.DisabledImage = Nothing
        Me.nextbutton.Frozen = False
        Me.nextbutton.HoverImage = Nothing
        Me.nextbutton.Image = My.Resources.Resources.mon_stepright
        Me.nextbutton.ImageDeflate = 1
        Me.nextbutton.ImageOff = Nothing
        Me.nextbutton.Index = 0
        Me.nextbutton.Location = New System.Drawing.Point(380, 88)
        Me.nextbutton.Name = "nextbutton"
        Me.nextbutton.Size = New System.Drawing.Size(20, 24)
        Me.nextbutton.TabIndex = 5
        Me.nextbutton.Tag = "0"
        Me.nextbutton.UseVisualStyleBackColor = False
        '
        'docker
        '
        Me.docker.Buffered = False
        Me.docker.Controls.Add(Me.searchtextbox)
        Me.docker.Controls.Add(Me.devicepanel)
        Me.docker.Controls.Add(Me.nextbutton)
        Me.docker.Controls.Add(Me.idlabel)
        Me.docker.Controls.Add(Me.previousbutton)
        Me.docker.Controls.Add(Me.devicelabel)
        Me.docker.Controls.Add(Me.serverlabel)
        Me.docker.Dock = System.Windows.Forms.DockStyle.Fill
        Me.docker.Location = New System.Drawing.Point(0, 0)
        Me.docker.Name = "docker"
        Me.docker.Size = New System.Drawing.Size(400, 112)
        Me.docker.TabIndex = 0
        '
        'searchtextbox
        '
        Me.searchtextbox.BlockPaste = False
        Me.searchtextbox.Location = New System.Drawing.Point(70, 0)
        Me.searchtextbox.Name = "searchtextbox"
        Me.searchtextbox.Properties.AutoHeight = False
        Me.searchtextbox.Properties.MaxLength = 100
        Me.searchtextbox.Size = New System.Drawing.Size(260, 24)
        Me.searchtextbox.Status = atsskin.SkinTextBox.SkinStatus.NORMAL
        Me.searchtextbox.TabIndex = 20
        Me.searchtextbox.Visible = False
        '
        'searchtimer
        '
        Me.searchtimer.Interval = 500
        '
        'ucDeviceViewer
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.Controls.Add(Me.docker)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.Name = "ucDeviceViewer"
        Me.Size = New System.Drawing.Size(400, 112)
        Me.devicepanel.ResumeLayout(False)
        Me.docker.ResumeLayout(False)
        CType(Me.searchtextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
