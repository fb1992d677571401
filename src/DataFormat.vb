''' <summary>
''' Shared date format patterns, one with time in 24-hour form and one with the date only.
''' </summary>
Public Module DataFormat
    Public DateTimeLong As String = "dd-MMM-yyyy HH:mm:ss"
    Public DateTimeShort As String = "dd-MMM-yyyy"
End Module
