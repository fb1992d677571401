''' <summary>
''' Yes/No option text; GetList returns a new array of the same two words on each call.
''' </summary>
Public Module EYesNo
    Public Yes As String = "Yes"
    Public No As String = "No"

    Public Function GetList() As String()
        Return New String() {"Yes", "No"}
    End Function
End Module
