<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucMsgTextBox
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

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents IcImageBox1 As ixleza.SkinImageBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.IcImageBox1 = New ixleza.SkinImageBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(28, 2)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(84, 20)
        Me.Label1.TabIndex = 1
        '
        'IcImageBox1
        '
        Me.IcImageBox1.SkinImage = Nothing
        Me.IcImageBox1.ImageMode = ixleza.SkinImageBox.SkinImageMode.DEFAULT
        Me.IcImageBox1.ImageRatio = 1.0!
        Me.IcImageBox1.Location = New System.Drawing.Point(0, 0)
        Me.IcImageBox1.Name = "IcImageBox1"
        Me.IcImageBox1.Size = New System.Drawing.Size(24, 24)
        Me.IcImageBox1.TabIndex = 0
        Me.IcImageBox1.TabStop = False
        '
        'ucMsgTextBox
        '
        Me.Controls.Add(Me.IcImageBox1)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ucMsgTextBox"
        Me.Size = New System.Drawing.Size(116, 24)
        Me.ResumeLayout(False)

    End Sub

End Class
