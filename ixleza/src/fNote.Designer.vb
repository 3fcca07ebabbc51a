<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fNote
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
    Friend WithEvents notetextbox As atsskin.SkinMemoBox
    Friend WithEvents maxlabel As System.Windows.Forms.Label
    Friend WithEvents nametextbox As atsskin.SkinTextBox
    Friend WithEvents countlabel As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SButton1 = New atsskin.SkinButton()
        Me.SButton2 = New atsskin.SkinButton()
        Me.notetextbox = New atsskin.SkinMemoBox()
        Me.maxlabel = New System.Windows.Forms.Label()
        Me.countlabel = New System.Windows.Forms.Label()
        Me.nametextbox = New atsskin.SkinTextBox()
        CType(Me.notetextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nametextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SButton1
        '
        Me.SButton1.AccessibleDescription = "text|10"
        Me.SButton1.AllowDoubleClick = False
        Me.SButton1.AllowEllipsis = False
        Me.SButton1.AllowRightClick = False
        Me.SButton1.AllowRightRepeat = False
        Me.SButton1.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.SButton1.CheckBoxStyle = atsskin.SkinButton.CHECKBOXSTYLES.NONE
        Me.SButton1.Checked = False
        Me.SButton1.CheckStatus = System.Windows.Forms.CheckState.Unchecked
        Me.SButton1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SButton1.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.SButton1.DisabledImage = Nothing
        Me.SButton1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.SButton1.HoverImage = Nothing
        Me.SButton1.ImageOff = Nothing
        Me.SButton1.Index = 0
        Me.SButton1.Location = New System.Drawing.Point(148, 284)
        Me.SButton1.Name = "SButton1"
        Me.SButton1.PixelAlign = atsskin.SkinButton.IMAGEALIGNMENTS.LEFT
        Me.SButton1.Size = New System.Drawing.Size(80, 28)
        Me.SButton1.TabIndex = 10
        Me.SButton1.Text = "SButton1"
        Me.SButton1.UseVisualStyleBackColor = False
        '
        'SButton2
        '
        Me.SButton2.AccessibleDescription = "text|11"
        Me.SButton2.AllowDoubleClick = False
        Me.SButton2.AllowEllipsis = False
        Me.SButton2.AllowRightClick = False
        Me.SButton2.AllowRightRepeat = False
        Me.SButton2.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.SButton2.CheckBoxStyle = atsskin.SkinButton.CHECKBOXSTYLES.NONE
        Me.SButton2.Checked = False
        Me.SButton2.CheckStatus = System.Windows.Forms.CheckState.Unchecked
        Me.SButton2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SButton2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.SButton2.DisabledImage = Nothing
        Me.SButton2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.SButton2.HoverImage = Nothing
        Me.SButton2.ImageOff = Nothing
        Me.SButton2.Index = 0
        Me.SButton2.Location = New System.Drawing.Point(244, 284)
        Me.SButton2.Name = "SButton2"
        Me.SButton2.PixelAlign = atsskin.SkinButton.IMAGEALIGNMENTS.LEFT
        Me.SButton2.Size = New System.Drawing.Size(80, 28)
        Me.SButton2.TabIndex = 11
        Me.SButton2.Text = "SButton2"
        Me.SButton2.UseVisualStyleBackColor = False
        '
        'notetextbox
        '
        Me.notetextbox.AutoVerticalScroll = True
        Me.notetextbox.CustomWrap = False
        Me.notetextbox.Location = New System.Drawing.Point(16, 56)
        Me.notetextbox.Name = "notetextbox"
        Me.notetextbox.Properties.MaxLength = 1000
        Me.notetextbox.Properties.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.notetextbox.Size = New System.Drawing.Size(440, 180)
        Me.notetextbox.TabIndex = 1
        '
        'maxlabel
        '
        Me.maxlabel.AccessibleDescription = "text|3"
        Me.maxlabel.Location = New System.Drawing.Point(16, 252)
        Me.maxlabel.Name = "maxlabel"
        Me.maxlabel.Size = New System.Drawing.Size(240, 16)
        Me.maxlabel.TabIndex = 2
        Me.maxlabel.Text = "Label1"
        '
        'countlabel
        '
        Me.countlabel.Location = New System.Drawing.Point(364, 252)
        Me.countlabel.Name = "countlabel"
        Me.countlabel.Size = New System.Drawing.Size(88, 16)
        Me.countlabel.TabIndex = 3
        Me.countlabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'nametextbox
        '
        Me.nametextbox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.nametextbox.BlockPaste = False
        Me.nametextbox.Location = New System.Drawing.Point(16, 16)
        Me.nametextbox.Name = "nametextbox"
        Me.nametextbox.Properties.AutoHeight = False
        Me.nametextbox.Properties.MaxLength = 100
        Me.nametextbox.Size = New System.Drawing.Size(440, 24)
        Me.nametextbox.Status = atsskin.SkinTextBox.SkinStatus.NORMAL
        Me.nametextbox.TabIndex = 0
        '
        'fNote
        '
        Me.AcceptButton = Me.SButton1
        Me.AccessibleDescription = "text|1"
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.CancelButton = Me.SButton2
        Me.ClientSize = New System.Drawing.Size(472, 328)
        Me.Controls.Add(Me.notetextbox)
        Me.Controls.Add(Me.nametextbox)
        Me.Controls.Add(Me.countlabel)
        Me.Controls.Add(Me.SButton1)
        Me.Controls.Add(Me.SButton2)
        Me.Controls.Add(Me.maxlabel)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fNote"
        Me.ShowInTaskbar = False
        Me.SkinIcon = My.Resources.Resources.mon_signbase
        Me.SkinText = "|2"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "fNote"
        CType(Me.notetextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nametextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
