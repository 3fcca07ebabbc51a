''' <summary>
''' Dialog for picking a time span, either from fixed presets (one tick, one second, one minute, ten
''' minutes, one hour) or as a custom count of seconds, minutes, hours or days. The caller passes
''' the starting span to Setup before the form loads. The Load handler then maps that span onto the
''' matching preset radio button or, if none matches, onto the count box and unit combo. Clicking
''' SButton1 writes the chosen span and a display text into the public result fields for the caller
''' to read.
''' </summary>
Public Class fSpanSetup
    Inherits atsskin.fSkin

    Public resulttimespan As TimeSpan
    Public resulttimespantext As String

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        afterinitialize()

    End Sub

    Public Sub Setup(ByVal defaultspan As timespan)
        resulttimespan = defaultspan
    End Sub

   
    Private Sub fSpanSetup_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        galvefen.LoadTexts(Me)

        ' Unit starts at index 0, which SButton1_Click treats as seconds, so presets and spans
        ' with no whole larger unit keep it.
        SComboBox1.selectedIndex = 0

        If resulttimespan.ticks = 1 Then
            RadioButton6.Checked = True
        ElseIf resulttimespan.totalseconds = 1 Then
            RadioButton1.Checked = True
        ElseIf resulttimespan.totalminutes = 1 Then
            RadioButton2.Checked = True
        ElseIf resulttimespan.totalminutes = 10 Then
            RadioButton3.Checked = True
        ElseIf resulttimespan.totalhours = 1 Then
            RadioButton4.Checked = True
        Else
            RadioButton5.Checked = True
            ' Converting to Integer drops any sub-second part by rounding.
            Dim totalseconds As Integer = resulttimespan.TotalSeconds
            ' The largest unit that divides evenly wins: 7200 seconds is not a multiple of 86400
            ' but is of 3600, giving 2 with index 2 (hours).
            If totalseconds Mod 86400 = 0 Then
                SComboBox1.selectedIndex = 3
                NumericUpDown1.Value = totalseconds \ 86400
            Else
                If totalseconds Mod 3600 = 0 Then
                    SComboBox1.selectedIndex = 2
                    NumericUpDown1.Value = totalseconds \ 3600
                Else
                    If totalseconds Mod 60 = 0 Then
                        SComboBox1.selectedIndex = 1
                        NumericUpDown1.Value = totalseconds \ 60
                    Else
                        NumericUpDown1.Value = totalseconds
                    End If
                End If
            End If
        End If

    End Sub

 

    Private Sub RadioButton5_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles RadioButton5.CheckedChanged
        ' Count and unit only matter for the custom choice, so they are usable only while it is
        ' checked.
        NumericUpDown1.Enabled = RadioButton5.Checked
        SComboBox1.Enabled = RadioButton5.Checked
    End Sub

    Private Sub SButton1_Click(sender As System.Object, e As System.EventArgs) Handles SButton1.Click
        If RadioButton6.Checked Then
            resulttimespan = New TimeSpan(1)
            resulttimespantext = RadioButton6.Text
        ElseIf RadioButton1.Checked Then
            resulttimespan = New TimeSpan(0, 0, 1)
            resulttimespantext = RadioButton1.Text
        ElseIf RadioButton2.Checked Then
            resulttimespan = New TimeSpan(0, 1, 0)
            resulttimespantext = RadioButton2.Text
        ElseIf RadioButton3.Checked Then
            resulttimespan = New TimeSpan(0, 10, 0)
            resulttimespantext = RadioButton3.Text
        ElseIf RadioButton4.Checked Then
            resulttimespan = New TimeSpan(1, 0, 0)
            resulttimespantext = RadioButton4.Text
        Else
            Dim value As Integer = NumericUpDown1.Value

            Select Case SComboBox1.selectedindex
                Case Is = 0
                    resulttimespan = New TimeSpan(0, 0, value)
                Case Is = 1
                    resulttimespan = New TimeSpan(0, value, 0)
                Case Is = 2
                    resulttimespan = New TimeSpan(value, 0, 0)
                Case Is = 3
                    resulttimespan = New TimeSpan(value, 0, 0, 0)
            End Select
            ' Text joins the count and the selected unit item with a space.
            resulttimespantext = value & " " & SComboBox1.selecteditem
        End If
    End Sub
End Class
