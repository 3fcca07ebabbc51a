''' <summary>
''' Holds one position as latitude and longitude in double precision.
''' </summary>
Public Structure sGPSData
    Public latitude As Double
    Public longitude As Double
End Structure
