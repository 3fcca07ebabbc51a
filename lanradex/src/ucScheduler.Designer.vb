<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucScheduler
    Inherits atsskin.SkinUserControl

    'ucScheduler overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        userdispose()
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

    Friend WithEvents Label64 As System.Windows.Forms.Label
    Friend WithEvents Label65 As System.Windows.Forms.Label
    Friend WithEvents tiplabel As System.Windows.Forms.Label
    Friend WithEvents RadioButton1 As atsskin.SkinRadioButton
    Friend WithEvents RadioButton2 As atsskin.SkinRadioButton
    Friend WithEvents RadioButton3 As atsskin.SkinRadioButton
    Friend WithEvents Label66 As System.Windows.Forms.Label
    Friend WithEvents RadioButton5 As atsskin.SkinRadioButton
    Friend WithEvents RadioButton4 As atsskin.SkinRadioButton
    Friend WithEvents Label68 As System.Windows.Forms.Label
    Friend WithEvents SComboBox1 As atsskin.SkinComboBox
    Friend WithEvents SComboBox2 As atsskin.SkinComboBox
    Friend WithEvents SComboBox3 As atsskin.SkinComboBox
    Friend WithEvents SComboBox4 As atsskin.SkinComboBox
    Friend WithEvents SComboBox5 As atsskin.SkinComboBox
    Friend WithEvents docker As CoreFixPanel
    Friend WithEvents infobutton As atsskin.SkinButton
    Friend WithEvents Label67 As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.Label64 = New System.Windows.Forms.Label()
        Me.Label65 = New System.Windows.Forms.Label()
        Me.RadioButton1 = New atsskin.SkinRadioButton()
        Me.RadioButton2 = New atsskin.SkinRadioButton()
        Me.tiplabel = New System.Windows.Forms.Label()
        Me.RadioButton3 = New atsskin.SkinRadioButton()
        Me.Label66 = New System.Windows.Forms.Label()
        Me.RadioButton5 = New atsskin.SkinRadioButton()
        Me.Label68 = New System.Windows.Forms.Label()
        Me.RadioButton4 = New atsskin.SkinRadioButton()
        Me.Label67 = New System.Windows.Forms.Label()
        Me.SComboBox1 = New atsskin.SkinComboBox()
        Me.SComboBox2 = New atsskin.SkinComboBox()
        Me.SComboBox3 = New atsskin.SkinComboBox()
        Me.SComboBox4 = New atsskin.SkinComboBox()
        Me.SComboBox5 = New atsskin.SkinComboBox()
        Me.docker = New lanradex.CoreFixPanel()
        Me.infobutton = New atsskin.SkinButton()
        CType(Me.SComboBox1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SComboBox2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SComboBox3.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SComboBox4.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SComboBox5.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.docker.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label64
        '
        Me.Label64.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label64.BackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer))
        Me.Label64.Location = New System.Drawing.Point(16, 134)
        Me.Label64.Name = "Label64"
        Me.Label64.Size = New System.Drawing.Size(12, 12)
        Me.Label64.TabIndex = 0
        Me.Label64.Tag = "0"
        Me.Label64.Visible = False
        '
        'Label65
        '
        Me.Label65.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label65.BackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer))
        Me.Label65.Location = New System.Drawing.Point(16, 170)
        Me.Label65.Name = "Label65"
        Me.Label65.Size = New System.Drawing.Size(12, 12)
        Me.Label65.TabIndex = 0
        Me.Label65.Tag = "1"
        Me.Label65.Visible = False
        '
        'RadioButton1
        '
        Me.RadioButton1.AllowSkin = True
        Me.RadioButton1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.RadioButton1.Checked = True
        Me.RadioButton1.Location = New System.Drawing.Point(44, 132)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(388, 16)
        Me.RadioButton1.TabIndex = 10
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Tag = "0"
        Me.RadioButton1.Text = "RadioButton1"
        Me.RadioButton1.UseVisualStyleBackColor = False
        Me.RadioButton1.Visible = False
        '
        'RadioButton2
        '
        Me.RadioButton2.AllowSkin = True
        Me.RadioButton2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.RadioButton2.Location = New System.Drawing.Point(44, 168)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(388, 16)
        Me.RadioButton2.TabIndex = 11
        Me.RadioButton2.Tag = "1"
        Me.RadioButton2.Text = "RadioButton2"
        Me.RadioButton2.UseVisualStyleBackColor = False
        Me.RadioButton2.Visible = False
        '
        'tiplabel
        '
        Me.tiplabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(150, Byte), Integer), CType(CType(205, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.tiplabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.tiplabel.Location = New System.Drawing.Point(4, 4)
        Me.tiplabel.Name = "tiplabel"
        Me.tiplabel.Size = New System.Drawing.Size(40, 14)
        Me.tiplabel.TabIndex = 100
        Me.tiplabel.Text = "23 : 45"
        Me.tiplabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.tiplabel.Visible = False
        '
        'RadioButton3
        '
        Me.RadioButton3.AllowSkin = True
        Me.RadioButton3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.RadioButton3.Location = New System.Drawing.Point(44, 204)
        Me.RadioButton3.Name = "RadioButton3"
        Me.RadioButton3.Size = New System.Drawing.Size(388, 16)
        Me.RadioButton3.TabIndex = 12
        Me.RadioButton3.Tag = "2"
        Me.RadioButton3.Text = "RadioButton3"
        Me.RadioButton3.UseVisualStyleBackColor = False
        Me.RadioButton3.Visible = False
        '
        'Label66
        '
        Me.Label66.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label66.BackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer))
        Me.Label66.Location = New System.Drawing.Point(16, 206)
        Me.Label66.Name = "Label66"
        Me.Label66.Size = New System.Drawing.Size(12, 12)
        Me.Label66.TabIndex = 0
        Me.Label66.Tag = "2"
        Me.Label66.Visible = False
        '
        'RadioButton5
        '
        Me.RadioButton5.AllowSkin = True
        Me.RadioButton5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.RadioButton5.Location = New System.Drawing.Point(480, 168)
        Me.RadioButton5.Name = "RadioButton5"
        Me.RadioButton5.Size = New System.Drawing.Size(388, 16)
        Me.RadioButton5.TabIndex = 14
        Me.RadioButton5.Tag = "4"
        Me.RadioButton5.Text = "RadioButton5"
        Me.RadioButton5.UseVisualStyleBackColor = False
        Me.RadioButton5.Visible = False
        '
        'Label68
        '
        Me.Label68.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label68.BackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer))
        Me.Label68.Location = New System.Drawing.Point(452, 170)
        Me.Label68.Name = "Label68"
        Me.Label68.Size = New System.Drawing.Size(12, 12)
        Me.Label68.TabIndex = 0
        Me.Label68.Tag = "4"
        Me.Label68.Visible = False
        '
        'RadioButton4
        '
        Me.RadioButton4.AllowSkin = True
        Me.RadioButton4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.RadioButton4.Location = New System.Drawing.Point(480, 132)
        Me.RadioButton4.Name = "RadioButton4"
        Me.RadioButton4.Size = New System.Drawing.Size(388, 16)
        Me.RadioButton4.TabIndex = 13
        Me.RadioButton4.Tag = "3"
        Me.RadioButton4.Text = "RadioButton4"
        Me.RadioButton4.UseVisualStyleBackColor = False
        Me.RadioButton4.Visible = False
        '
        'Label67
        '
        Me.Label67.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label67.BackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer))
        Me.Label67.Location = New System.Drawing.Point(452, 134)
        Me.Label67.Name = "Label67"
        Me.Label67.Size = New System.Drawing.Size(12, 12)
        Me.Label67.TabIndex = 0
        Me.Label67.Tag = "3"
        Me.Label67.Visible = False
        '
        'SComboBox1
        '
        Me.SComboBox1.AllowSkin = True
        Me.SComboBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.SComboBox1.Location = New System.Drawing.Point(72, 128)
        Me.SComboBox1.Name = "SComboBox1"
        Me.SComboBox1.Properties.AllowFocused = False
        Me.SComboBox1.Properties.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer))
        Me.SComboBox1.Properties.Appearance.Options.UseBackColor = True
        Me.SComboBox1.Properties.AppearanceDropDown.BackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer))
        Me.SComboBox1.Properties.AppearanceDropDown.Options.UseBackColor = True
        Me.SComboBox1.Properties.AutoHeight = False
        Me.SComboBox1.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Down)})
        Me.SComboBox1.Size = New System.Drawing.Size(180, 24)
        Me.SComboBox1.TabIndex = 20
        Me.SComboBox1.Tag = "0"
        Me.SComboBox1.Visible = False
        '
        'SComboBox2
        '
        Me.SComboBox2.AllowSkin = True
        Me.SComboBox2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.SComboBox2.Location = New System.Drawing.Point(72, 164)
        Me.SComboBox2.Name = "SComboBox2"
        Me.SComboBox2.Properties.AllowFocused = False
        Me.SComboBox2.Properties.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer))
        Me.SComboBox2.Properties.Appearance.Options.UseBackColor = True
        Me.SComboBox2.Properties.AppearanceDropDown.BackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer))
        Me.SComboBox2.Properties.AppearanceDropDown.Options.UseBackColor = True
        Me.SComboBox2.Properties.AutoHeight = False
        Me.SComboBox2.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Down)})
        Me.SComboBox2.Size = New System.Drawing.Size(180, 24)
        Me.SComboBox2.TabIndex = 21
        Me.SComboBox2.Tag = "1"
        Me.SComboBox2.Visible = False
        '
        'SComboBox3
        '
        Me.SComboBox3.AllowSkin = True
        Me.SComboBox3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.SComboBox3.Location = New System.Drawing.Point(72, 200)
        Me.SComboBox3.Name = "SComboBox3"
        Me.SComboBox3.Properties.AllowFocused = False
        Me.SComboBox3.Properties.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer))
        Me.SComboBox3.Properties.Appearance.Options.UseBackColor = True
        Me.SComboBox3.Properties.AppearanceDropDown.BackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer))
        Me.SComboBox3.Properties.AppearanceDropDown.Options.UseBackColor = True
        Me.SComboBox3.Properties.AutoHeight = False
        Me.SComboBox3.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Down)})
        Me.SComboBox3.Size = New System.Drawing.Size(180, 24)
        Me.SComboBox3.TabIndex = 22
        Me.SComboBox3.Tag = "2"
        Me.SComboBox3.Visible = False
        '
        'SComboBox4
        '
        Me.SComboBox4.AllowSkin = True
        Me.SComboBox4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.SComboBox4.Location = New System.Drawing.Point(508, 128)
        Me.SComboBox4.Name = "SComboBox4"
        Me.SComboBox4.Properties.AllowFocused = False
        Me.SComboBox4.Properties.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer))
        Me.SComboBox4.Properties.Appearance.Options.UseBackColor = True
        Me.SComboBox4.Properties.AppearanceDropDown.BackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer))
        Me.SComboBox4.Properties.AppearanceDropDown.Options.UseBackColor = True
        Me.SComboBox4.Properties.AutoHeight = False
        Me.SComboBox4.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Down)})
        Me.SComboBox4.Size = New System.Drawing.Size(180, 24)
        Me.SComboBox4.TabIndex = 23
        Me.SComboBox4.Tag = "3"
        Me.SComboBox4.Visible = False
        '
        'SComboBox5
        '
        Me.SComboBox5.AllowSkin = True
        Me.SComboBox5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.SComboBox5.Location = New System.Drawing.Point(508, 164)
        Me.SComboBox5.Name = "SComboBox5"
        Me.SComboBox5.Properties.AllowFocused = False
        Me.SComboBox5.Properties.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer))
        Me.SComboBox5.Properties.Appearance.Options.UseBackColor = True
        Me.SComboBox5.Properties.AppearanceDropDown.BackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer))
        Me.SComboBox5.Properties.AppearanceDropDown.Options.UseBackColor = True
        Me.SComboBox5.Properties.AutoHeight = False
        Me.SComboBox5.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Down)})
        Me.SComboBox5.Size = New System.Drawing.Size(180, 24)
        Me.SComboBox5.TabIndex = 24
        Me.SComboBox5.Tag = "4"
        Me.SComboBox5.Visible = False
        '
        'docker
        '
        Me.docker.Controls.Add(Me.infobutton)
        Me.docker.Controls.Add(Me.tiplabel)
        Me.docker.Controls.Add(Me.SComboBox5)
        Me.docker.Controls.Add(Me.RadioButton5)
        Me.docker.Controls.Add(Me.SComboBox4)
        Me.docker.Controls.Add(Me.RadioButton4)
        Me.docker.Controls.Add(Me.SComboBox3)
        Me.docker.Controls.Add(Me.RadioButton3)
        Me.docker.Controls.Add(Me.SComboBox2)
        Me.docker.Controls.Add(Me.RadioButton2)
        Me.docker.Controls.Add(Me.SComboBox1)
        Me.docker.Controls.Add(Me.RadioButton1)
        Me.docker.Controls.Add(Me.Label68)
        Me.docker.Controls.Add(Me.Label64)
        Me.docker.Controls.Add(Me.Label67)
        Me.docker.Controls.Add(Me.Label65)
        Me.docker.Controls.Add(Me.Label66)
        Me.docker.DesignCollapsed = False
        Me.docker.DesignColumn = 0
        Me.docker.DesignColumnCount = 0
        Me.docker.DesignEndOffset = New System.Drawing.Size(0, 0)
        Me.docker.DesignIndex = 0
        Me.docker.DesignRow = 0
        Me.docker.DesignRowCount = 0
        Me.docker.DesignStartOffset = New System.Drawing.Size(0, 0)
        Me.docker.Dock = System.Windows.Forms.DockStyle.Fill
        Me.docker.Location = New System.Drawing.Point(0, 0)
        Me.docker.Name = "docker"
        Me.docker.RoundedCorners = 0
        Me.docker.Size = New System.Drawing.Size(872, 240)
        Me.docker.TabIndex = 0
        '
        'infobutton
        '
        Me.infobutton.AllowDoubleClick = False
        Me.infobutton.AllowEllipsis = False
        Me.infobutton.AllowRightClick = False
        Me.infobutton.AllowRightRepeat = False
        Me.infobutton.AllowSkin = False
        Me.infobutton.CheckBoxStyle = atsskin.SkinButton.CHECKBOXSTYLES.CHECKBOX
        Me.infobutton.Checked = False
        Me.infobutton.CheckStatus = System.Windows.Forms.CheckState.Unchecked
        Me.infobutton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.infobutton.DefaultBackColor = System.Drawing.Color.FromArgb(CType(CType(59, Byte), Integer), CType(CType(59, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.infobutton.DisabledImage = Nothing
        Me.infobutton.Frozen = False
        Me.infobutton.HoverImage = Nothing
        Me.infobutton.Image = My.Resources.Resources.message_info
        Me.infobutton.ImageDeflate = -2
        Me.infobutton.ImageOff = Nothing
        Me.infobutton.Index = 0
        Me.infobutton.Location = New System.Drawing.Point(836, 208)
        Me.infobutton.Name = "infobutton"
        Me.infobutton.Size = New System.Drawing.Size(28, 24)
        Me.infobutton.TabIndex = 99
        Me.infobutton.Tag = ""
        Me.infobutton.UseVisualStyleBackColor = False
        '
        'ucScheduler
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(59, Byte), Integer), CType(CType(59, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Controls.Add(Me.docker)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.Name = "ucScheduler"
        Me.Size = New System.Drawing.Size(872, 240)
        CType(Me.SComboBox1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SComboBox2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SComboBox3.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SComboBox4.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SComboBox5.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.docker.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
