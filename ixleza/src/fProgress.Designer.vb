<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fProgress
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
    Friend WithEvents SProgressBar1 As atsskin.SkinProgressBar
    Friend WithEvents percentlabel As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SProgressBar1 = New atsskin.SkinProgressBar()
        Me.percentlabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'SProgressBar1
        '
        Me.SProgressBar1.Active = False
        Me.SProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SProgressBar1.BackColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.SProgressBar1.Cursor = System.Windows.Forms.Cursors.Default
        Me.SProgressBar1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.SProgressBar1.Location = New System.Drawing.Point(16, 40)
        Me.SProgressBar1.Maximum = 1000
        Me.SProgressBar1.MaximumSize = New System.Drawing.Size(10000, 8)
        Me.SProgressBar1.Minimum = 0
        Me.SProgressBar1.MinimumSize = New System.Drawing.Size(8, 8)
        Me.SProgressBar1.Name = "SProgressBar1"
        Me.SProgressBar1.Size = New System.Drawing.Size(468, 8)
        Me.SProgressBar1.TabIndex = 0
        Me.SProgressBar1.Value = 0
        '
        'percentlabel
        '
        Me.percentlabel.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.percentlabel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point)
        Me.percentlabel.Location = New System.Drawing.Point(200, 60)
        Me.percentlabel.Name = "percentlabel"
        Me.percentlabel.Size = New System.Drawing.Size(100, 16)
        Me.percentlabel.TabIndex = 1
        Me.percentlabel.Text = "0.00 %"
        Me.percentlabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'fProgress
        '
        Me.AccessibleDescription = "text|1"
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(500, 100)
        Me.Controls.Add(Me.percentlabel)
        Me.Controls.Add(Me.SProgressBar1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fProgress"
        Me.ShowInTaskbar = False
        Me.SkinIcon = My.Resources.admin_general
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "fProgress"
        Me.ResumeLayout(False)

    End Sub

End Class
