Imports System.Drawing
Imports System.Globalization

''' <summary>
''' Culture-invariant text for numbers and dates, so that stored and sent values read the same on
''' every machine. With failsafe True, text that is not a number gives 0 instead of an exception.
''' </summary>
Public NotInheritable Class Converter
    Private Shared ReadOnly invariant As CultureInfo = CultureInfo.InvariantCulture

    Public Overloads Shared Function ToString(ByVal value As Short) As String
        Return value.ToString(invariant)
    End Function

    Public Overloads Shared Function ToString(ByVal value As Integer) As String
        Return value.ToString(invariant)
    End Function

    Public Overloads Shared Function ToString(ByVal value As Long) As String
        Return value.ToString(invariant)
    End Function

    ''' <summary>
    ''' "R" keeps every digit, so ToDouble gives back the same value.
    ''' </summary>
    Public Overloads Shared Function ToString(ByVal value As Double) As String
        Return value.ToString("R", invariant)
    End Function

    ''' <summary>
    ''' Sortable form with all seven fraction digits, e.g. 2024-03-05T14:07:09.0000000.
    ''' </summary>
    Public Overloads Shared Function ToString(ByVal value As Date) As String
        Return value.ToString("yyyy-MM-ddTHH:mm:ss.fffffff", invariant)
    End Function

    Public Shared Function ToShort(ByVal text As String, Optional ByVal failsafe As Boolean = False) As Short
        Dim value As Short
        If failsafe Then
            Short.TryParse(text, NumberStyles.Integer, invariant, value)
            Return value
        End If
        Return Short.Parse(text, NumberStyles.Integer, invariant)
    End Function

    Public Shared Function ToInteger(ByVal text As String, Optional ByVal failsafe As Boolean = False) As Integer
        Dim value As Integer
        If failsafe Then
            Integer.TryParse(text, NumberStyles.Integer, invariant, value)
            Return value
        End If
        Return Integer.Parse(text, NumberStyles.Integer, invariant)
    End Function

    Public Shared Function ToLong(ByVal text As String, Optional ByVal failsafe As Boolean = False) As Long
        Dim value As Long
        If failsafe Then
            Long.TryParse(text, NumberStyles.Integer, invariant, value)
            Return value
        End If
        Return Long.Parse(text, NumberStyles.Integer, invariant)
    End Function

    Public Shared Function ToDouble(ByVal text As String, Optional ByVal failsafe As Boolean = False) As Double
        Dim value As Double
        If failsafe Then
            Double.TryParse(text, NumberStyles.Float, invariant, value)
            Return value
        End If
        Return Double.Parse(text, NumberStyles.Float, invariant)
    End Function

    ''' <summary>
    ''' Gives back a colour stored as its ARGB value (Color.ToArgb).
    ''' </summary>
    Public Shared Function RestoreColor(ByVal argb As Integer) As Color
        Return Color.FromArgb(argb)
    End Function
End Class
