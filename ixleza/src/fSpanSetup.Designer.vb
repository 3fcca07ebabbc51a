<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fSpanSetup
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

    Friend WithEvents SButton1 As atsskin.SkinButton
    Friend WithEvents SButton2 As atsskin.SkinButton
    Friend WithEvents RadioButton2 As atsskin.SkinRadioButton
    Friend WithEvents RadioButton3 As atsskin.SkinRadioButton
    Friend WithEvents RadioButton4 As atsskin.SkinRadioButton
    Friend WithEvents RadioButton5 As atsskin.SkinRadioButton
    Friend WithEvents NumericUpDown1 As atsskin.SkinSpinEdit
    Friend WithEvents RadioButton1 As atsskin.SkinRadioButton
    Friend WithEvents RadioButton6 As atsskin.SkinRadioButton
    Friend WithEvents SComboBox1 As atsskin.SkinComboBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SButton1 = New atsskin.SkinButton()
        Me.SButton2 = New atsskin.SkinButton()
        Me.RadioButton2 = New atsskin.SkinRadioButton()
        Me.RadioButton3 = New atsskin.SkinRadioButton()
        Me.RadioButton4 = New atsskin.SkinRadioButton()
        Me.RadioButton5 = New atsskin.SkinRadioButton()
        Me.NumericUpDown1 = New atsskin.SkinSpinEdit()
        Me.SComboBox1 = New atsskin.SkinComboBox()
        Me.RadioButton1 = New atsskin.SkinRadioButton()
        Me.RadioButton6 = New atsskin.SkinRadioButton()
        CType(Me.NumericUpDown1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SComboBox1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SButton1
        '
        Me.SButton1.AccessibleDescription = "text|9"
        Me.SButton1.AllowDoubleClick = False
        Me.SButton1.AllowEllipsis = False
        Me.SButton1.AllowRightClick = False
        Me.SButton1.AllowRightRepeat = False
        Me.SButton1.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.SButton1.CheckBoxStyle = atsskin.SkinButton.CHECKBOXSTYLES.NONE
        Me.SButton1.Checked = False
        Me.SButton1.CheckStatus = System.Windows.Forms.CheckState.Unchecked
        Me.SButton1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SButton1.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.SButton1.DisabledImage = Nothing
        Me.SButton1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.SButton1.HoverImage = Nothing
        Me.SButton1.PixelAlign = False
        Me.SButton1.ImageOff = Nothing
        Me.SButton1.Index = 0
        Me.SButton1.Location = New System.Drawing.Point(26, 260)
        Me.SButton1.Name = "SButton1"
        Me.SButton1.Size = New System.Drawing.Size(80, 28)
        Me.SButton1.TabIndex = 10
        Me.SButton1.Text = "SButton1"
        Me.SButton1.UseVisualStyleBackColor = False
        '
        'SButton2
        '
        Me.SButton2.AccessibleDescription = "text|10"
        Me.SButton2.AllowDoubleClick = False
        Me.SButton2.AllowEllipsis = False
        Me.SButton2.AllowRightClick = False
        Me.SButton2.AllowRightRepeat = False
        Me.SButton2.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.SButton2.CheckBoxStyle = atsskin.SkinButton.CHECKBOXSTYLES.NONE
        Me.SButton2.Checked = False
        Me.SButton2.CheckStatus = System.Windows.Forms.CheckState.Unchecked
        Me.SButton2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SButton2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.SButton2.DisabledImage = Nothing
        Me.SButton2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.SButton2.HoverImage = Nothing
        Me.SButton2.PixelAlign = False
        Me.SButton2.ImageOff = Nothing
        Me.SButton2.Index = 0
        Me.SButton2.Location = New System.Drawing.Point(122, 260)
        Me.SButton2.Name = "SButton2"
        Me.SButton2.Size = New System.Drawing.Size(80, 28)
        Me.SButton2.TabIndex = 11
        Me.SButton2.Text = "SButton2"
        Me.SButton2.UseVisualStyleBackColor = False
        '
        'RadioButton2
        '
        Me.RadioButton2.AccessibleDescription = "text|4"
        Me.RadioButton2.Location = New System.Drawing.Point(16, 80)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(196, 16)
        Me.RadioButton2.TabIndex = 2
        Me.RadioButton2.Text = "RadioButton2"
        Me.RadioButton2.UseVisualStyleBackColor = False
        '
        'RadioButton3
        '
        Me.RadioButton3.AccessibleDescription = "text|5"
        Me.RadioButton3.Location = New System.Drawing.Point(16, 116)
        Me.RadioButton3.Name = "RadioButton3"
        Me.RadioButton3.Size = New System.Drawing.Size(196, 16)
        Me.RadioButton3.TabIndex = 3
        Me.RadioButton3.Text = "RadioButton3"
        Me.RadioButton3.UseVisualStyleBackColor = False
        '
        'RadioButton4
        '
        Me.RadioButton4.AccessibleDescription = "text|6"
        Me.RadioButton4.Location = New System.Drawing.Point(16, 152)
        Me.RadioButton4.Name = "RadioButton4"
        Me.RadioButton4.Size = New System.Drawing.Size(196, 16)
        Me.RadioButton4.TabIndex = 4
        Me.RadioButton4.Text = "RadioButton4"
        Me.RadioButton4.UseVisualStyleBackColor = False
        '
        'RadioButton5
        '
        Me.RadioButton5.AccessibleDescription = "text|7"
        Me.RadioButton5.Location = New System.Drawing.Point(16, 188)
        Me.RadioButton5.Name = "RadioButton5"
        Me.RadioButton5.Size = New System.Drawing.Size(196, 16)
        Me.RadioButton5.TabIndex = 5
        Me.RadioButton5.Text = "RadioButton5"
        Me.RadioButton5.UseVisualStyleBackColor = False
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.EditValue = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericUpDown1.Enabled = False
        Me.NumericUpDown1.Location = New System.Drawing.Point(16, 220)
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Properties.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer))
        Me.NumericUpDown1.Properties.Appearance.Options.UseBackColor = True
        Me.NumericUpDown1.Properties.Appearance.Options.UseTextOptions = True
        Me.NumericUpDown1.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.NumericUpDown1.Properties.AutoHeight = False
        Me.NumericUpDown1.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.NumericUpDown1.Properties.IsFloatValue = False
        Me.NumericUpDown1.Properties.Mask.EditMask = "N00"
        Me.NumericUpDown1.Properties.MaxValue = New Decimal(New Integer() {60, 0, 0, 0})
        Me.NumericUpDown1.Properties.MinValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown1.Size = New System.Drawing.Size(60, 24)
        Me.NumericUpDown1.TabIndex = 6
        '
        'SComboBox1
        '
        Me.SComboBox1.Enabled = False
        Me.SComboBox1.Location = New System.Drawing.Point(92, 220)
        Me.SComboBox1.Name = "SComboBox1"
        Me.SComboBox1.Properties.AccessibleDescription = "combo|8"
        Me.SComboBox1.Properties.AllowFocused = False
        Me.SComboBox1.Properties.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer))
        Me.SComboBox1.Properties.Appearance.Options.UseBackColor = True
        Me.SComboBox1.Properties.AppearanceDropDown.BackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer))
        Me.SComboBox1.Properties.AppearanceDropDown.Options.UseBackColor = True
        Me.SComboBox1.Properties.AutoHeight = False
        Me.SComboBox1.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SComboBox1.Size = New System.Drawing.Size(120, 24)
        Me.SComboBox1.TabIndex = 7
        '
        'RadioButton1
        '
        Me.RadioButton1.AccessibleDescription = "text|3"
        Me.RadioButton1.Location = New System.Drawing.Point(16, 48)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(196, 16)
        Me.RadioButton1.TabIndex = 1
        Me.RadioButton1.Text = "RadioButton1"
        Me.RadioButton1.UseVisualStyleBackColor = False
        '
        'RadioButton6
        '
        Me.RadioButton6.AccessibleDescription = "text|11"
        Me.RadioButton6.Location = New System.Drawing.Point(16, 16)
        Me.RadioButton6.Name = "RadioButton6"
        Me.RadioButton6.Size = New System.Drawing.Size(196, 16)
        Me.RadioButton6.TabIndex = 0
        Me.RadioButton6.Text = "RadioButton6"
        Me.RadioButton6.UseVisualStyleBackColor = False
        '
        'fSpanSetup
        '
        Me.AcceptButton = Me.SButton1
        Me.AccessibleDescription = "text|1"
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.CancelButton = Me.SButton2
        Me.ClientSize = New System.Drawing.Size(228, 304)
        Me.Controls.Add(Me.RadioButton6)
        Me.Controls.Add(Me.RadioButton1)
        Me.Controls.Add(Me.SComboBox1)
        Me.Controls.Add(Me.NumericUpDown1)
        Me.Controls.Add(Me.RadioButton5)
        Me.Controls.Add(Me.RadioButton4)
        Me.Controls.Add(Me.RadioButton3)
        Me.Controls.Add(Me.RadioButton2)
        Me.Controls.Add(Me.SButton1)
        Me.Controls.Add(Me.SButton2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fSpanSetup"
        Me.ShowInTaskbar = False
        Me.SkinIcon = My.Resources.Resources.time_general
        Me.SkinText = "|1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "fSpanSetup"
        CType(Me.NumericUpDown1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SComboBox1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
