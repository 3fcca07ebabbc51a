''' <summary>
''' Holds a latitude and longitude pair as public Double fields.
''' </summary>
Public Structure MetaGPSInfo
    Public latitude As Double
    Public longitude As Double
End Structure
