<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fCloseAlarm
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
    Public WithEvents TextBox1 As atsskin.SkinMemoBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents CheckBox1 As atsskin.SkinCheckBox
    Friend WithEvents SComboBox1 As atsskin.SkinComboBox
    Friend WithEvents addbutton As atsskin.SkinButton
    Friend WithEvents SButton3 As atsskin.SkinButton
    Friend WithEvents deletebutton As atsskin.SkinButton
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SButton1 = New atsskin.SkinButton()
        Me.SButton2 = New atsskin.SkinButton()
        Me.TextBox1 = New atsskin.SkinMemoBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.CheckBox1 = New atsskin.SkinCheckBox()
        Me.SComboBox1 = New atsskin.SkinComboBox()
        Me.SButton3 = New atsskin.SkinButton()
        Me.deletebutton = New atsskin.SkinButton()
        Me.addbutton = New atsskin.SkinButton()
        CType(Me.TextBox1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SComboBox1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SButton1
        '
        Me.SButton1.AccessibleDescription = "text|7"
        Me.SButton1.AllowDoubleClick = False
        Me.SButton1.AllowEllipsis = False
        Me.SButton1.AllowRightClick = False
        Me.SButton1.AllowRightRepeat = False
        Me.SButton1.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.SButton1.CheckBoxStyle = atsskin.SkinButton.CHECKBOXSTYLES.NONE
        Me.SButton1.Checked = False
        Me.SButton1.CheckStatus = System.Windows.Forms.CheckState.Unchecked
        Me.SButton1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SButton1.DisabledImage = Nothing
        Me.SButton1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.SButton1.HoverImage = Nothing
        Me.SButton1.PixelAlign = atsskin.SkinButton.IMAGEALIGNMENTS.LEFT
        Me.SButton1.ImageOff = Nothing
        Me.SButton1.Index = 0
        Me.SButton1.Location = New System.Drawing.Point(152, 332)
        Me.SButton1.Name = "SButton1"
        Me.SButton1.Size = New System.Drawing.Size(80, 28)
        Me.SButton1.TabIndex = 21
        Me.SButton1.Text = "SButton1"
        Me.SButton1.UseVisualStyleBackColor = False
        '
        'SButton2
        '
        Me.SButton2.AccessibleDescription = "text|9"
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
        Me.SButton2.PixelAlign = atsskin.SkinButton.IMAGEALIGNMENTS.LEFT
        Me.SButton2.ImageOff = Nothing
        Me.SButton2.Index = 0
        Me.SButton2.Location = New System.Drawing.Point(248, 332)
        Me.SButton2.Name = "SButton2"
        Me.SButton2.Size = New System.Drawing.Size(80, 28)
        Me.SButton2.TabIndex = 22
        Me.SButton2.Text = "SButton2"
        Me.SButton2.UseVisualStyleBackColor = False
        '
        'TextBox1
        '
        Me.TextBox1.CustomWrap = False
        Me.TextBox1.Location = New System.Drawing.Point(16, 132)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Properties.MaxLength = 200
        Me.TextBox1.Properties.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.TextBox1.Size = New System.Drawing.Size(352, 144)
        Me.TextBox1.TabIndex = 10
        '
        'Label10
        '
        Me.Label10.AccessibleDescription = "text|5"
        Me.Label10.ForeColor = System.Drawing.Color.FromArgb(CType(CType(150, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.Label10.Location = New System.Drawing.Point(16, 292)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(220, 16)
        Me.Label10.TabIndex = 11
        Me.Label10.Text = "Label10"
        '
        'Label11
        '
        Me.Label11.ForeColor = System.Drawing.Color.FromArgb(CType(CType(150, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.Label11.Location = New System.Drawing.Point(268, 292)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(100, 16)
        Me.Label11.TabIndex = 12
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CheckBox1
        '
        Me.CheckBox1.AccessibleDescription = "text|4"
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(16, 16)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(86, 16)
        Me.CheckBox1.TabIndex = 0
        Me.CheckBox1.Text = "CheckBox1"
        Me.CheckBox1.UseVisualStyleBackColor = False
        '
        'SComboBox1
        '
        Me.SComboBox1.Location = New System.Drawing.Point(16, 48)
        Me.SComboBox1.Name = "SComboBox1"
        Me.SComboBox1.Properties.AllowFocused = False
        Me.SComboBox1.Properties.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer))
        Me.SComboBox1.Properties.Appearance.Options.UseBackColor = True
        Me.SComboBox1.Properties.AppearanceDropDown.BackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer))
        Me.SComboBox1.Properties.AppearanceDropDown.Options.UseBackColor = True
        Me.SComboBox1.Properties.AutoHeight = False
        Me.SComboBox1.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SComboBox1.Size = New System.Drawing.Size(352, 24)
        Me.SComboBox1.TabIndex = 1
        '
        'SButton3
        '
        Me.SButton3.AccessibleDescription = "text|6"
        Me.SButton3.AllowDoubleClick = False
        Me.SButton3.AllowEllipsis = False
        Me.SButton3.AllowRightClick = False
        Me.SButton3.AllowRightRepeat = False
        Me.SButton3.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.SButton3.CheckBoxStyle = atsskin.SkinButton.CHECKBOXSTYLES.NONE
        Me.SButton3.Checked = False
        Me.SButton3.CheckStatus = System.Windows.Forms.CheckState.Unchecked
        Me.SButton3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SButton3.DisabledImage = Nothing
        Me.SButton3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.SButton3.HoverImage = Nothing
        Me.SButton3.PixelAlign = atsskin.SkinButton.IMAGEALIGNMENTS.LEFT
        Me.SButton3.ImageOff = Nothing
        Me.SButton3.Index = 0
        Me.SButton3.Location = New System.Drawing.Point(56, 332)
        Me.SButton3.Name = "SButton3"
        Me.SButton3.Size = New System.Drawing.Size(80, 28)
        Me.SButton3.TabIndex = 20
        Me.SButton3.Text = "SButton3"
        Me.SButton3.UseVisualStyleBackColor = False
        '
        'deletebutton
        '
        Me.deletebutton.AccessibleDescription = "text|20"
        Me.deletebutton.AllowDoubleClick = False
        Me.deletebutton.AllowEllipsis = False
        Me.deletebutton.AllowRightClick = False
        Me.deletebutton.AllowRightRepeat = False
        Me.deletebutton.CheckBoxStyle = atsskin.SkinButton.CHECKBOXSTYLES.NONE
        Me.deletebutton.Checked = False
        Me.deletebutton.CheckStatus = System.Windows.Forms.CheckState.Unchecked
        Me.deletebutton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.deletebutton.DisabledImage = Nothing
        Me.deletebutton.ForeColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.deletebutton.HoverImage = Nothing
        Me.deletebutton.PixelAlign = atsskin.SkinButton.IMAGEALIGNMENTS.LEFT
        Me.deletebutton.ImageOff = Nothing
        Me.deletebutton.Index = 0
        Me.deletebutton.Location = New System.Drawing.Point(288, 88)
        Me.deletebutton.Name = "deletebutton"
        Me.deletebutton.Size = New System.Drawing.Size(80, 28)
        Me.deletebutton.TabIndex = 3
        Me.deletebutton.Text = "SButton4"
        Me.deletebutton.UseVisualStyleBackColor = False
        '
        'addbutton
        '
        Me.addbutton.AccessibleDescription = "tip|21"
        Me.addbutton.AllowDoubleClick = False
        Me.addbutton.AllowEllipsis = False
        Me.addbutton.AllowRightClick = False
        Me.addbutton.AllowRightRepeat = False
        Me.addbutton.CheckBoxStyle = atsskin.SkinButton.CHECKBOXSTYLES.NONE
        Me.addbutton.Checked = False
        Me.addbutton.CheckStatus = System.Windows.Forms.CheckState.Unchecked
        Me.addbutton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.addbutton.DisabledImage = Nothing
        Me.addbutton.Enabled = False
        Me.addbutton.HoverImage = Nothing
        Me.addbutton.Image = Global.ixleza.My.Resources.Resources.mon_moveup
        Me.addbutton.PixelAlign = atsskin.SkinButton.IMAGEALIGNMENTS.LEFT
        Me.addbutton.ImageOff = Nothing
        Me.addbutton.Index = 0
        Me.addbutton.Location = New System.Drawing.Point(178, 90)
        Me.addbutton.Name = "addbutton"
        Me.addbutton.Size = New System.Drawing.Size(28, 24)
        Me.addbutton.TabIndex = 2
        Me.addbutton.UseVisualStyleBackColor = False
        '
        'fCloseAlarm
        '
        Me.AcceptButton = Me.SButton1
        Me.AccessibleDescription = "text|1"
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.CancelButton = Me.SButton2
        Me.ClientSize = New System.Drawing.Size(384, 376)
        Me.Controls.Add(Me.deletebutton)
        Me.Controls.Add(Me.SButton3)
        Me.Controls.Add(Me.addbutton)
        Me.Controls.Add(Me.SComboBox1)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.SButton1)
        Me.Controls.Add(Me.SButton2)
        Me.Controls.Add(Me.Label10)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fCloseAlarm"
        Me.ShowInTaskbar = False
        Me.SkinIcon = Global.ixleza.My.Resources.Resources.event_close
        Me.SkinText = "|2"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "fCloseAlarm"
        CType(Me.TextBox1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SComboBox1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
