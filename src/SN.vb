''' <summary>
''' Each field holds text equal to its own name, so using the field or the literal gives the same
''' string.
''' </summary>
Public Module SN
    Public SNUserId As String = "SNUserId"
    Public SNUserProfile As String = "SNUserProfile"
    Public SNFullName As String = "SNFullName"
    Public SNLoginTime As String = "SNLoginTime"
    Public _SN_BRANCHCODE As String = "_SN_BRANCHCODE"
    Public _SN_COMPANYCODE As String = "_SN_COMPANYCODE"
    Public _SN_HEADOFFICE As String = "_SN_HEADOFFICE"
    Public _SN_HOLDINGCOMPANY As String = "_SN_HOLDINGCOMPANY"
End Module
