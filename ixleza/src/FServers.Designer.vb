Partial Class fServers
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
    Friend WithEvents SButton2 As atsskin.SkinButton
    Friend WithEvents SButton1 As atsskin.SkinButton
    Friend WithEvents TreeList1 As atsskin.SkinTreeList
    Friend WithEvents systemcombo As atsskin.SkinComboBox
    Friend WithEvents treename1 As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents Timer1 As Timer

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.SButton2 = New atsskin.SkinButton()
        Me.SButton1 = New atsskin.SkinButton()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.TreeList1 = New atsskin.SkinTreeList()
        Me.treename1 = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.systemcombo = New atsskin.SkinComboBox()
        CType(Me.TreeList1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.systemcombo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SButton2
        '
        Me.SButton2.AccessibleDescription = "text|3"
        Me.SButton2.AllowDoubleClick = False
        Me.SButton2.AllowEllipsis = False
        Me.SButton2.AllowRightClick = False
        Me.SButton2.AllowRightRepeat = False
        Me.SButton2.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.SButton2.CheckBoxStyle = atsskin.SkinButton.[CheckBoxStyles].NONE
        Me.SButton2.Checked = False
        Me.SButton2.CheckStatus = 0
        Me.SButton2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SButton2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.SButton2.DisabledImage = Nothing
        Me.SButton2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.SButton2.HoverImage = Nothing
        Me.SButton2.PixelAlign = atsskin.SkinButton.IMAGEALIGNMENTS.TOP
        Me.SButton2.ImageOff = Nothing
        Me.SButton2.Index = 0
        Me.SButton2.Location = New System.Drawing.Point(230, 516)
        Me.SButton2.Name = "SButton2"
        Me.SButton2.Size = New System.Drawing.Size(80, 28)
        Me.SButton2.TabIndex = 11
        Me.SButton2.Text = "SButton2"
        Me.SButton2.UseVisualStyleBackColor = False
        '
        'SButton1
        '
        Me.SButton1.AccessibleDescription = "text|2"
        Me.SButton1.AllowDoubleClick = False
        Me.SButton1.AllowEllipsis = False
        Me.SButton1.AllowRightClick = False
        Me.SButton1.AllowRightRepeat = False
        Me.SButton1.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.SButton1.CheckBoxStyle = atsskin.SkinButton.[CheckBoxStyles].NONE
        Me.SButton1.Checked = False
        Me.SButton1.CheckStatus = 0
        Me.SButton1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SButton1.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.SButton1.DisabledImage = Nothing
        Me.SButton1.Enabled = False
        Me.SButton1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.SButton1.HoverImage = Nothing
        Me.SButton1.PixelAlign = atsskin.SkinButton.IMAGEALIGNMENTS.TOP
        Me.SButton1.ImageOff = Nothing
        Me.SButton1.Index = 0
        Me.SButton1.Location = New System.Drawing.Point(134, 516)
        Me.SButton1.Name = "SButton1"
        Me.SButton1.Size = New System.Drawing.Size(80, 28)
        Me.SButton1.TabIndex = 10
        Me.SButton1.Text = "SButton1"
        Me.SButton1.UseVisualStyleBackColor = False
        '
        'Timer1
        '
        Me.Timer1.Interval = 4000
        '
        'TreeList1
        '
        Me.TreeList1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TreeList1.Appearance.FocusedCell.BackColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TreeList1.Appearance.FocusedCell.ForeColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.TreeList1.Appearance.FocusedCell.Options.UseBackColor = True
        Me.TreeList1.Appearance.FocusedCell.Options.UseForeColor = True
        Me.TreeList1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.TreeList1.Columns.AddRange(New DevExpress.XtraTreeList.Columns.TreeListColumn() {Me.treename1})
        Me.TreeList1.ItemPadding = 0
        Me.TreeList1.KeyFieldName = ""
        Me.TreeList1.Location = New System.Drawing.Point(16, 48)
        Me.TreeList1.Name = "TreeList1"
        Me.TreeList1.OptionsCustomization.AllowSort = False
        Me.TreeList1.OptionsFind.ShowClearButton = False
        Me.TreeList1.OptionsFind.ShowFindButton = False
        Me.TreeList1.OptionsView.FocusRectStyle = DevExpress.XtraTreeList.DrawFocusRectStyle.Default
        Me.TreeList1.OptionsView.ShowColumns = False
        Me.TreeList1.OptionsView.ShowHorzLines = False
        Me.TreeList1.OptionsView.ShowIndicator = False
        Me.TreeList1.OptionsView.ShowRoot = False
        Me.TreeList1.OptionsView.ShowVertLines = False
        Me.TreeList1.ParentFieldName = ""
        Me.TreeList1.RowHeight = 24
        Me.TreeList1.Separator = ""
        Me.TreeList1.ShowCheckBoxes = 2
        Me.TreeList1.Size = New System.Drawing.Size(412, 452)
        Me.TreeList1.TabIndex = 1
        Me.TreeList1.TextPadding = 16
        Me.TreeList1.TreeLevelWidth = 16
        '
        'treename1
        '
        Me.treename1.Caption = "treename1"
        Me.treename1.FieldName = "treename1"
        Me.treename1.MinWidth = 32
        Me.treename1.Name = "treename1"
        Me.treename1.UnboundType = DevExpress.XtraTreeList.Data.UnboundColumnType.[String]
        Me.treename1.Visible = True
        Me.treename1.VisibleIndex = 0
        '
        'systemcombo
        '
        Me.systemcombo.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.systemcombo.Location = New System.Drawing.Point(112, 8)
        Me.systemcombo.Name = "systemcombo"
        Me.systemcombo.Properties.AllowFocused = False
        Me.systemcombo.Properties.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer))
        Me.systemcombo.Properties.Appearance.Options.UseBackColor = True
        Me.systemcombo.Properties.AppearanceDropDown.BackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer))
        Me.systemcombo.Properties.AppearanceDropDown.Options.UseBackColor = True
        Me.systemcombo.Properties.AutoHeight = False
        Me.systemcombo.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.systemcombo.Separator = ""
        Me.systemcombo.Size = New System.Drawing.Size(220, 24)
        Me.systemcombo.TabIndex = 0
        '
        'fServers
        '
        Me.AcceptButton = Me.SButton1
        Me.AccessibleDescription = "text|1"
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.CancelButton = Me.SButton2
        Me.ClientSize = New System.Drawing.Size(444, 560)
        Me.Controls.Add(Me.systemcombo)
        Me.Controls.Add(Me.TreeList1)
        Me.Controls.Add(Me.SButton1)
        Me.Controls.Add(Me.SButton2)
        Me.FormBorderStyle2 = atsskin.fSkin.FormStyle.STYLE_DIALOG
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(460, 599)
        Me.Name = "fServers"
        Me.ShowInTaskbar = False
        Me.SkinIcon = Global.ixleza.My.Resources.Resources.camera_general
        Me.SkinText = "|1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "fServers"
        CType(Me.TreeList1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.systemcombo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
