Option Explicit On

Module CommonCode

    Public _ApiKey As String = "YOUR-API-KEY"
    Public _Suspended As String = "Suspended"
    Public _NoActive As String = "NoActive"
    Public _NotFound As String = "NotFound"

    Public _Strip As String = "-"
    Public _StringKosong As String = ""
    Public _Tambah As String = "+"
    Public _Spasi As String = " "
    Public _UnderScore As String = "_"
    Public _NolDouble As Double = 0.0
    ''' <summary>
    ''' Int32.ToString yields the text 0, so this holds a string, unlike the Double above.
    ''' </summary>
    Public _NolString As String = 0.ToString

    ''' <summary>
    ''' Same pattern as Common.GetDateNow, so strings built with either format match.
    ''' </summary>
    Public _yyyyMMddHHmmss As String = "yyyy-MM-dd HH:mm:ss"
    Public _yyyyMMdd As String = "yyyy-MM-dd"
    Public _ddMMMyyyyHHmm As String = "dd-MMM-yyyy HH:mm"
    ''' <summary>
    ''' Produces eight digits with no separators, which sort in date order as plain text.
    ''' </summary>
    Public _yyyyMMdd_TanpaStrip As String = "yyyyMMdd"

    Public _Login As String = "Login"
    Public _Logout As String = "Logout"
    Public _Success As String = "Success"
    Public _Failed As String = "Failed"
    Public _InputUlang As String = "InputUlang"

    Public _Agent_Profile_Id As String = "Agent"

End Module
