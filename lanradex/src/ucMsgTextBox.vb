''' <summary>
''' Shows a one-line or wrapped message beside an icon chosen by the Style number. Setting Text or
''' resizing the label re-measures the text, and updatepadding adds top padding only when it fits on
''' one line. OnHandleCreated forces the first layout pass, because OnSizeChanged does nothing
''' before the handle exists.
''' </summary>
Public Class ucMsgTextBox
    Inherits atsskin.SkinUserControl

#Region " Private data "
    Private styleproperty As Integer
#End Region

#Region " Class Code "

#Region " Properties "
    Public Property Style As Integer
        Get
            Return styleproperty
        End Get
        Set(value As Integer)
            styleproperty = value
            ' A value matching none of the four cases is still stored, but the icon stays as it
            ' was.
            Select Case styleproperty
                Case messagetypes.clear
                    IcImageBox1.SkinImage = Nothing

                Case messagetypes.information
                    IcImageBox1.SkinImage = My.Resources.message_info

                Case messagetypes.warning
                    IcImageBox1.SkinImage = My.Resources.message_warning

                Case messagetypes.critical
                    IcImageBox1.SkinImage = My.Resources.message_critical

            End Select
        End Set
    End Property

    <System.ComponentModel.Browsable(True)>
    Public Overrides Property Text As String
        Get
            Return Label1.Text
        End Get
        Set(value As String)
            Label1.Text = value
            updatepadding()
        End Set
    End Property
#End Region

#Region " Public Methods "
    Public Sub Clear()
        Me.Style = messagetypes.clear
        Me.Label1.Text = ""
        ' Sets the single-line padding directly, since the empty text would measure as one line
        ' anyway.
        Label1.Padding = New Padding(0, CInt(4 * atsskin.Skin.monitordpiyfactor), 0, 0)
    End Sub
#End Region

#Region " Protected Methods "
    Protected Overrides Sub OnSizeChanged(e As EventArgs)
        ' Skipping the base call also keeps SizeChanged from being raised before the handle
        ' exists.
        If IsHandleCreated Then
            MyBase.OnSizeChanged(e)
            ' The label fills the rest of the control, less 4 scaled pixels on the right and 2 at
            ' the bottom.
            Label1.Size = New Size(Width - Label1.Left - CInt(4 * atsskin.Skin.monitordpixfactor), Height - Label1.Top - CInt(2 * atsskin.Skin.monitordpiyfactor))
        End If
    End Sub

    Protected Overrides Sub OnHandleCreated(e As EventArgs)
        MyBase.OnHandleCreated(e)
        OnSizeChanged(e)
    End Sub
#End Region

#Region " Private Methods "
    Private Sub updatepadding()
        Dim g As Graphics = CreateGraphics()
        Dim fmt As New StringFormat
        Dim charactersfitted, linesfilled As Integer
        fmt.Alignment = StringAlignment.Near
        fmt.LineAlignment = StringAlignment.Near
        ' Measures within the label's current size, so linesfilled counts lines after wrapping at
        ' that width.
        g.MeasureString(Label1.Text, Label1.Font, Label1.Size, fmt, charactersfitted, linesfilled)
        fmt.Dispose()
        g.Dispose()
        ' Wrapped text uses the full height, while one line is pushed down 4 scaled pixels.
        If linesfilled > 1 Then
            Label1.Padding = New Padding(0, 0, 0, 0)
        Else
            Label1.Padding = New Padding(0, CInt(4 * atsskin.Skin.monitordpiyfactor), 0, 0)
        End If
    End Sub
#End Region

#Region " Event Handlers "
    Private Sub Label1_SizeChanged(sender As Object, e As EventArgs) Handles Label1.SizeChanged
        ' A width change can change wrapping, so the padding is worked out again.
        updatepadding()
    End Sub
#End Region

#End Region

End Class
