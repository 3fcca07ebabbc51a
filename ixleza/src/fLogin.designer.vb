Partial Class fLogin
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
    Friend WithEvents TextBox2 As atsskin.SkinTextBox
    Friend WithEvents TextBox1 As atsskin.SkinTextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SButton1 = New atsskin.SkinButton()
        Me.TextBox2 = New atsskin.SkinTextBox()
        Me.TextBox1 = New atsskin.SkinTextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        CType(Me.TextBox2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SButton1
        '
        Me.SButton1.AccessibleDescription = "text|6"
        Me.SButton1.AllowDoubleClick = False
        Me.SButton1.AllowEllipsis = False
        Me.SButton1.AllowRightClick = False
        Me.SButton1.AllowRightRepeat = False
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
        Me.SButton1.Location = New System.Drawing.Point(180, 104)
        Me.SButton1.Name = "SButton1"
        Me.SButton1.Size = New System.Drawing.Size(80, 28)
        Me.SButton1.TabIndex = 5
        Me.SButton1.Text = "SButton1"
        Me.SButton1.UseVisualStyleBackColor = False
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(180, 60)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.BlockPaste = False
        Me.TextBox2.Properties.AutoHeight = False
        Me.TextBox2.Properties.MaxLength = 50
        Me.TextBox2.Properties.PasswordChar = Global.Microsoft.VisualBasic.ChrW(9679)
        Me.TextBox2.Size = New System.Drawing.Size(208, 28)
        Me.TextBox2.Status = atsskin.SkinTextBox.SkinStatus.NORMAL
        Me.TextBox2.TabIndex = 3
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(180, 16)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.BlockPaste = False
        Me.TextBox1.Properties.AutoHeight = False
        Me.TextBox1.Properties.MaxLength = 50
        Me.TextBox1.Size = New System.Drawing.Size(208, 28)
        Me.TextBox1.Status = atsskin.SkinTextBox.SkinStatus.NORMAL
        Me.TextBox1.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AccessibleDescription = "text|4"
        Me.Label2.Location = New System.Drawing.Point(16, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(160, 16)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Label2"
        '
        'Label3
        '
        Me.Label3.AccessibleDescription = "text|5"
        Me.Label3.Location = New System.Drawing.Point(16, 66)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(160, 16)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Label3"
        '
        'fLogin
        '
        Me.AcceptButton = Me.SButton1
        Me.AccessibleDescription = "text|1"
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(404, 148)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.SButton1)
        Me.Controls.Add(Me.TextBox2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fLogin"
        Me.ShowInTaskbar = False
        Me.SkinIcon = My.Resources.Resources.user_login
        Me.SkinText = "|2"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "fLogin"
        Me.TopMost = True
        CType(Me.TextBox2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
