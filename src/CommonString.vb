''' <summary>
''' Splits text: Abrev joins the first letter of each space-separated word, while SplitString and
''' GetCellValue split on a whole separator string and differ only in what they return on failure.
''' </summary>
Public Module CommonString
    Public Function Abrev(Text As String) As String
        Dim TextSplitBySpace() As String
        ' Repeated spaces yield empty items, which the check below skips: "New  York city" gives
        ' "NYc".
        TextSplitBySpace = Text.Split(" ")

        Dim TextResult As String
        TextResult = ""
        For Each Item In TextSplitBySpace
            If Item.Length > 0 Then
                TextResult &= Item.Substring(0, 1)
            End If
        Next

        Return TextResult
    End Function


    Public Function SplitString(StringToSplit As String, Separator As String) As String()
        Dim Str() As String = {Separator}
        Try
            ' Any exception, such as a null input, returns Nothing.
            Return StringToSplit.Split(Str, StringSplitOptions.None)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function SplitString(StringToSplit As String, Separator As String, CellIndex As Integer) As String
        Dim Str() As String = {Separator}
        Try
            Return StringToSplit.Split(Str, StringSplitOptions.None)(CellIndex)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function GetCellValue(StringToSplit As String, Separator As String, CellIndex As Integer) As String
        Dim stringsplitted() As String = {Separator}

        Try
            Return StringToSplit.Split(stringsplitted, StringSplitOptions.None)(CellIndex)
        Catch
            ' Failures, e.g. index 2 of "a|b", return an empty string rather than Nothing.
            Return ""
        End Try
    End Function
End Module
