''' <summary>
''' Parses date strings into nullable DateTime values, returning Nothing rather than throwing when
''' the text does not fit the expected shape or names an impossible date.
''' </summary>
Module CommonDateTime
    Public Function ConvertYYYYMMDDHHMMSSIII(StringToConvert As String, Optional DateSeparator As String = "-", Optional DateTimeSeparator As String = " ") As Nullable(Of DateTime)
        Try
            Dim DateSplitArr() As String = CommonString.SplitString(StringToConvert, DateTimeSeparator)
            Dim yyyy As Integer = CommonString.SplitString(DateSplitArr(0), DateSeparator, 0)
            Dim MM As Integer = CommonString.SplitString(DateSplitArr(0), DateSeparator, 1)
            Dim dd As Integer = CommonString.SplitString(DateSplitArr(0), DateSeparator, 2)
            Dim HH As Integer = CommonString.SplitString(DateSplitArr(1), ":", 0)
            Dim mi As Integer = CommonString.SplitString(DateSplitArr(1), ":", 1)
            ' The third time part holds seconds and fraction together, so it is split again on the
            ' dot; the fraction digits become a whole millisecond count, so .123 gives 123 and .5
            ' gives 5.
            Dim ss As Integer = CommonString.SplitString(CommonString.SplitString(DateSplitArr(1), ":", 2), ".", 0)
            Dim iii As Integer = CommonString.SplitString(CommonString.SplitString(DateSplitArr(1), ":", 2), ".", 1)
            Dim Result As New DateTime(yyyy, MM, dd, HH, mi, ss, iii)
            Return Result
        Catch wx As Exception
            Return Nothing
        End Try
    End Function

    Public Function ConvertYYYYMMDD(StringToConvert As String, Optional Separator As String = "-") As Nullable(Of DateTime)

        Dim StrArr() As String = CommonString.SplitString(StringToConvert, Separator)

        If StrArr.Length <> 3 Then
            Return Nothing
        End If

        Try
            Dim RetDateTime As DateTime = New DateTime(StrArr(0), StrArr(1), StrArr(2))
            Return RetDateTime
        Catch wx As Exception
            Return Nothing
        End Try

    End Function
End Module
