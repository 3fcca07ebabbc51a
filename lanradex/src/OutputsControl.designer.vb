<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OutputsControl
    Inherits atsskin.SkinUserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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

    Friend WithEvents timespinedit As atsskin.SkinSpinEdit
    Friend WithEvents outputlabel4 As System.Windows.Forms.Label
    Friend WithEvents outputlabel3 As System.Windows.Forms.Label
    Friend WithEvents outputlabel2 As System.Windows.Forms.Label
    Friend WithEvents previousbutton As atsskin.SkinButton
    Friend WithEvents nextbutton As atsskin.SkinButton
    Friend WithEvents outputlabel1 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.outputlabel4 = New System.Windows.Forms.Label()
        Me.outputlabel3 = New System.Windows.Forms.Label()
        Me.outputlabel2 = New System.Windows.Forms.Label()
        Me.outputlabel1 = New System.Windows.Forms.Label()
        Me.timespinedit = New atsskin.SkinSpinEdit()
        Me.previousbutton = New atsskin.SkinButton()
        Me.nextbutton = New atsskin.SkinButton()
        CType(Me.timespinedit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'outputlabel4
        '
        Me.outputlabel4.BackColor = System.Drawing.Color.FromArgb(CType(CType(46, Byte), Integer), CType(CType(46, Byte), Integer), CType(CType(46, Byte), Integer))
        Me.outputlabel4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(81, Byte), Integer), CType(CType(81, Byte), Integer), CType(CType(81, Byte), Integer))
        Me.outputlabel4.Location = New System.Drawing.Point(131, 0)
        Me.outputlabel4.Name = "outputlabel4"
        Me.outputlabel4.Size = New System.Drawing.Size(32, 28)
        Me.outputlabel4.TabIndex = 3
        Me.outputlabel4.Tag = "3"
        Me.outputlabel4.Text = "4"
        Me.outputlabel4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'outputlabel3
        '
        Me.outputlabel3.BackColor = System.Drawing.Color.FromArgb(CType(CType(46, Byte), Integer), CType(CType(46, Byte), Integer), CType(CType(46, Byte), Integer))
        Me.outputlabel3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(81, Byte), Integer), CType(CType(81, Byte), Integer), CType(CType(81, Byte), Integer))
        Me.outputlabel3.Location = New System.Drawing.Point(98, 0)
        Me.outputlabel3.Name = "outputlabel3"
        Me.outputlabel3.Size = New System.Drawing.Size(32, 28)
        Me.outputlabel3.TabIndex = 2
        Me.outputlabel3.Tag = "2"
        Me.outputlabel3.Text = "3"
        Me.outputlabel3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'outputlabel2
        '
        Me.outputlabel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(46, Byte), Integer), CType(CType(46, Byte), Integer), CType(CType(46, Byte), Integer))
        Me.outputlabel2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(81, Byte), Integer), CType(CType(81, Byte), Integer), CType(CType(81, Byte), Integer))
        Me.outputlabel2.Location = New System.Drawing.Point(65, 0)
        Me.outputlabel2.Name = "outputlabel2"
        Me.outputlabel2.Size = New System.Drawing.Size(32, 28)
        Me.outputlabel2.TabIndex = 1
        Me.outputlabel2.Tag = "1"
        Me.outputlabel2.Text = "2"
        Me.outputlabel2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'outputlabel1
        '
        Me.outputlabel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(46, Byte), Integer), CType(CType(46, Byte), Integer), CType(CType(46, Byte), Integer))
        Me.outputlabel1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(81, Byte), Integer), CType(CType(81, Byte), Integer), CType(CType(81, Byte), Integer))
        Me.outputlabel1.Location = New System.Drawing.Point(32, 0)
        Me.outputlabel1.Name = "outputlabel1"
        Me.outputlabel1.Size = New System.Drawing.Size(32, 28)
        Me.outputlabel1.TabIndex = 0
        Me.outputlabel1.Tag = "0"
        Me.outputlabel1.Text = "1"
        Me.outputlabel1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'timespinedit
        '
        Me.timespinedit.AllowSkin = True
        Me.timespinedit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.timespinedit.EditValue = New Decimal(New Integer() {5, 0, 0, 0})
        Me.timespinedit.Location = New System.Drawing.Point(204, 2)
        Me.timespinedit.Name = "timespinedit"
        Me.timespinedit.Properties.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer))
        Me.timespinedit.Properties.Appearance.Options.UseBackColor = True
        Me.timespinedit.Properties.Appearance.Options.UseTextOptions = True
        Me.timespinedit.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.timespinedit.Properties.AutoHeight = False
        Me.timespinedit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Down)})
        Me.timespinedit.Properties.DisplayFormat.FormatString = "# s"
        Me.timespinedit.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom
        Me.timespinedit.Properties.IsFloatValue = False
        Me.timespinedit.Properties.Mask.EditMask = "N00"
        Me.timespinedit.Properties.MaxValue = New Decimal(New Integer() {300, 0, 0, 0})
        Me.timespinedit.Properties.MinValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.timespinedit.Size = New System.Drawing.Size(64, 24)
        Me.timespinedit.TabIndex = 6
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
        Me.previousbutton.DefaultBackColor = System.Drawing.Color.FromArgb(CType(CType(59, Byte), Integer), CType(CType(59, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.previousbutton.DisabledImage = Nothing
        Me.previousbutton.Frozen = False
        Me.previousbutton.HoverImage = Nothing
        Me.previousbutton.Image = Global.lanradex.My.Resources.Resources.mon_stepleft
        Me.previousbutton.ImageDeflate = 1
        Me.previousbutton.ImageOff = Nothing
        Me.previousbutton.Index = 0
        Me.previousbutton.Location = New System.Drawing.Point(0, 2)
        Me.previousbutton.Name = "previousbutton"
        Me.previousbutton.Size = New System.Drawing.Size(28, 24)
        Me.previousbutton.TabIndex = 0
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
        Me.nextbutton.CheckBoxStyle = atsskin.SkinButton.CHECKBOXSTYLES.NONE
        Me.nextbutton.Checked = False
        Me.nextbutton.CheckStatus = System.Windows.Forms.CheckState.Unchecked
        Me.nextbutton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.nextbutton.DefaultBackColor = System.Drawing.Color.FromArgb(CType(CType(59, Byte), Integer), CType(CType(59, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.nextbutton.DisabledImage = Nothing
        Me.nextbutton.Frozen = False
        Me.nextbutton.HoverImage = Nothing
        Me.nextbutton.Image = Global.lanradex.My.Resources.Resources.mon_stepright
        Me.nextbutton.ImageDeflate = 1
        Me.nextbutton.ImageOff = Nothing
        Me.nextbutton.Index = 0
        Me.nextbutton.Location = New System.Drawing.Point(167, 2)
        Me.nextbutton.Name = "nextbutton"
        Me.nextbutton.Size = New System.Drawing.Size(28, 24)
        Me.nextbutton.TabIndex = 4
        Me.nextbutton.Tag = "0"
        Me.nextbutton.UseVisualStyleBackColor = False
        '
        'OutputsControl
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(59, Byte), Integer), CType(CType(59, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Controls.Add(Me.nextbutton)
        Me.Controls.Add(Me.previousbutton)
        Me.Controls.Add(Me.timespinedit)
        Me.Controls.Add(Me.outputlabel4)
        Me.Controls.Add(Me.outputlabel3)
        Me.Controls.Add(Me.outputlabel2)
        Me.Controls.Add(Me.outputlabel1)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.Name = "OutputsControl"
        Me.Size = New System.Drawing.Size(268, 28)
        CType(Me.timespinedit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
