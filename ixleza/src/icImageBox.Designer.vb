Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class icImageBox
    Inherits System.Windows.Forms.Control

    'Required by the Control Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'icImageBox
        '
        Me.TabStop = False
        Me.TabIndex = 0
        Me.ResumeLayout(False)

    End Sub

End Class
