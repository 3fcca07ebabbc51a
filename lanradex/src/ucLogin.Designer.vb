<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucLogin
    Inherits atsskin.SkinUserControl

    'UserControl overrides dispose to clean up the component list.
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

    Friend WithEvents TextBox1 As atsskin.SkinTextBox
    Friend WithEvents TextBox2 As atsskin.SkinTextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents serverbox As atsskin.SkinComboBox
    Friend WithEvents IcImageBox1 As ixleza.SkinImageBox
    Friend WithEvents Label1 As Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TextBox1 = New atsskin.SkinTextBox()
        Me.TextBox2 = New atsskin.SkinTextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.serverbox = New atsskin.SkinComboBox()
        Me.IcImageBox1 = New ixleza.SkinImageBox()
        CType(Me.TextBox1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.serverbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TextBox1
        '
        Me.TextBox1.EditValue = ""
        Me.TextBox1.Location = New System.Drawing.Point(4, 88)
        Me.TextBox1.MaximumSize = New System.Drawing.Size(200, 28)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.BlockPaste = False
        Me.TextBox1.Properties.AutoHeight = False
        Me.TextBox1.Properties.MaxLength = 50
        Me.TextBox1.Size = New System.Drawing.Size(148, 28)
        Me.TextBox1.Status = 0
        Me.TextBox1.TabIndex = 2
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(4, 128)
        Me.TextBox2.MaximumSize = New System.Drawing.Size(200, 28)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.BlockPaste = False
        Me.TextBox2.Properties.AutoHeight = False
        Me.TextBox2.Properties.MaxLength = 50
        Me.TextBox2.Properties.PasswordChar = Global.Microsoft.VisualBasic.ChrW(9679)
        Me.TextBox2.Size = New System.Drawing.Size(148, 28)
        Me.TextBox2.Status = 0
        Me.TextBox2.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(4, 44)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(160, 32)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Label2"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        Me.Label1.Location = New System.Drawing.Point(48, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(124, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Label1"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'serverbox
        '
        Me.serverbox.AllowSkin = True
        Me.serverbox.Location = New System.Drawing.Point(4, 168)
        Me.serverbox.MaximumSize = New System.Drawing.Size(200, 28)
        Me.serverbox.Name = "serverbox"
        Me.serverbox.Properties.AllowFocused = False
        Me.serverbox.Properties.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer))
        Me.serverbox.Properties.Appearance.Options.UseBackColor = True
        Me.serverbox.Properties.AppearanceDropDown.BackColor = System.Drawing.Color.FromArgb(CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer), CType(CType(39, Byte), Integer))
        Me.serverbox.Properties.AppearanceDropDown.Options.UseBackColor = True
        Me.serverbox.Properties.AutoHeight = False
        Me.serverbox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.serverbox.Properties.ImmediatePopup = True
        Me.serverbox.Properties.MaxLength = 50
        Me.serverbox.Properties.ShowPopupShadow = False
        Me.serverbox.Size = New System.Drawing.Size(148, 28)
        Me.serverbox.TabIndex = 4
        '
        'IcImageBox1
        '
        Me.IcImageBox1.SkinImage = My.Resources.Resources.user_login
        Me.IcImageBox1.ImageMode = ixleza.SkinImageBox.SkinImageMode.GROW
        Me.IcImageBox1.ImageRatio = 1.0!
        Me.IcImageBox1.Location = New System.Drawing.Point(4, 0)
        Me.IcImageBox1.Name = "IcImageBox1"
        Me.IcImageBox1.Size = New System.Drawing.Size(32, 32)
        Me.IcImageBox1.TabIndex = 0
        Me.IcImageBox1.TabStop = False
        '
        'ucLogin
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.Controls.Add(Me.IcImageBox1)
        Me.Controls.Add(Me.serverbox)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TextBox2)
        Me.Controls.Add(Me.TextBox1)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.Name = "ucLogin"
        Me.Size = New System.Drawing.Size(172, 208)
        CType(Me.TextBox1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.serverbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
