<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fMessageBox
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
    Friend WithEvents messagelabel As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents secondbutton As atsskin.SkinButton
    Friend WithEvents mainimage As SkinImageBox
    Friend WithEvents autotimer As System.Windows.Forms.Timer
    Friend WithEvents suppresscheck As atsskin.SkinCheckBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.messagelabel = New System.Windows.Forms.Label()
        Me.secondbutton = New atsskin.SkinButton()
        Me.firstbutton = New atsskin.SkinButton()
        Me.autotimer = New System.Windows.Forms.Timer(Me.components)
        Me.suppresscheck = New atsskin.SkinCheckBox()
        Me.mainimage = New ixleza.SkinImageBox()
        Me.SuspendLayout()
        '
        'messagelabel
        '
        Me.messagelabel.AutoSize = True
        Me.messagelabel.Location = New System.Drawing.Point(52, 20)
        Me.messagelabel.Name = "messagelabel"
        Me.messagelabel.Size = New System.Drawing.Size(10, 13)
        Me.messagelabel.TabIndex = 1
        Me.messagelabel.Text = "."
        '
        'secondbutton
        '
        Me.secondbutton.AllowDoubleClick = False
        Me.secondbutton.AllowEllipsis = False
        Me.secondbutton.AllowRightClick = False
        Me.secondbutton.AllowRightRepeat = False
        Me.secondbutton.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.secondbutton.CheckBoxStyle = atsskin.SkinButton.CHECKBOXSTYLES.NONE
        Me.secondbutton.Checked = False
        Me.secondbutton.CheckStatus = System.Windows.Forms.CheckState.Unchecked
        Me.secondbutton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.secondbutton.DisabledImage = Nothing
        Me.secondbutton.ForeColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.secondbutton.HoverImage = Nothing
        Me.secondbutton.ImageOff = Nothing
        Me.secondbutton.Index = 0
        Me.secondbutton.Location = New System.Drawing.Point(112, 68)
        Me.secondbutton.Name = "secondbutton"
        Me.secondbutton.PixelAlign = atsskin.SkinButton.IMAGEALIGNMENTS.NONE
        Me.secondbutton.Size = New System.Drawing.Size(80, 28)
        Me.secondbutton.TabIndex = 1
        Me.secondbutton.Text = "second"
        Me.secondbutton.UseVisualStyleBackColor = False
        Me.secondbutton.Visible = False
        '
        'firstbutton
        '
        Me.firstbutton.AllowDoubleClick = False
        Me.firstbutton.AllowEllipsis = False
        Me.firstbutton.AllowRightClick = False
        Me.firstbutton.AllowRightRepeat = False
        Me.firstbutton.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.firstbutton.CheckBoxStyle = atsskin.SkinButton.CHECKBOXSTYLES.NONE
        Me.firstbutton.Checked = False
        Me.firstbutton.CheckStatus = System.Windows.Forms.CheckState.Unchecked
        Me.firstbutton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.firstbutton.DisabledImage = Nothing
        Me.firstbutton.ForeColor = System.Drawing.Color.FromArgb(CType(CType(245, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(245, Byte), Integer))
        Me.firstbutton.HoverImage = Nothing
        Me.firstbutton.ImageOff = Nothing
        Me.firstbutton.Index = 0
        Me.firstbutton.Location = New System.Drawing.Point(16, 68)
        Me.firstbutton.Name = "firstbutton"
        Me.firstbutton.PixelAlign = atsskin.SkinButton.IMAGEALIGNMENTS.NONE
        Me.firstbutton.Size = New System.Drawing.Size(80, 28)
        Me.firstbutton.TabIndex = 0
        Me.firstbutton.Text = "first"
        Me.firstbutton.UseVisualStyleBackColor = False
        Me.firstbutton.Visible = False
        '
        'autotimer
        '
        Me.autotimer.Interval = 8000
        '
        'suppresscheck
        '
        Me.suppresscheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.suppresscheck.AutoSize = True
        Me.suppresscheck.Location = New System.Drawing.Point(16, 80)
        Me.suppresscheck.Name = "suppresscheck"
        Me.suppresscheck.Size = New System.Drawing.Size(100, 16)
        Me.suppresscheck.TabIndex = 2
        Me.suppresscheck.Text = "suppresscheck"
        Me.suppresscheck.UseVisualStyleBackColor = True
        Me.suppresscheck.Visible = False
        '
        'mainimage
        '
        Me.mainimage.Buffered = False
        Me.mainimage.ImageMode = ixleza.SkinImageBox.SkinImageMode.DEFAULT
        Me.mainimage.ImageRatio = 1!
        Me.mainimage.Location = New System.Drawing.Point(8, 8)
        Me.mainimage.Name = "mainimage"
        Me.mainimage.Size = New System.Drawing.Size(32, 32)
        Me.mainimage.SkinImage = Nothing
        Me.mainimage.TabIndex = 0
        Me.mainimage.TabStop = False
        '
        'fMessageBox
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(224, 112)
        Me.ControlBox = False
        Me.Controls.Add(Me.mainimage)
        Me.Controls.Add(Me.firstbutton)
        Me.Controls.Add(Me.secondbutton)
        Me.Controls.Add(Me.messagelabel)
        Me.Controls.Add(Me.suppresscheck)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(240, 151)
        Me.Name = "fMessageBox"
        Me.ShowInTaskbar = False
        Me.SkinText = "NORTEVIO"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "fMessageBox"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents firstbutton As atsskin.SkinButton
End Class
