Partial Class ucDynamicLineChart
    Inherits atsskin.SkinUserControl

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        normalpen.Dispose()
        linespen.Dispose()
        thresholdpen.Dispose()

        runtimer?.Dispose()

        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Friend WithEvents runtimer As System.Windows.Forms.Timer
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.runtimer = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'ucDynamicLineChart
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(46, Byte), Integer), CType(CType(46, Byte), Integer), CType(CType(46, Byte), Integer))
        Me.ForeColor = System.Drawing.Color.Black
        Me.Name = "ucDynamicLineChart"
        Me.Size = New System.Drawing.Size(368, 100)
        Me.ResumeLayout(False)

    End Sub

End Class
