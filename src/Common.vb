''' <summary>
''' Holds process-wide settings read by the other modules, such as the connection string from
''' application settings and the command timeout the SQL runner applies, plus small string helpers.
''' </summary>
Public Module Common

    Public ApplicationName As String = "FENLEREN SERVICE"
    Public CommandTimeout As Integer = 60
    Public ConnectionString As String = My.Settings.POJALDEBEXConnectionString
    Public GemboxLicense As String = "YOUR-GEMBOX-LICENSE-KEY"
    Public DipassKey As String = "YOUR-DIPASS-KEY"

    Public Function NewTempGuid() As String
        ' Format N gives 32 hexadecimal digits with no hyphens or braces.
        Return System.Guid.NewGuid.ToString("N")
    End Function

    Public Function ReplaceColumnName(Dt As DataTable, SubColNameList As List(Of SubsColName)) As DataTable
        Return CommonGrid.ReplaceColumnName(Dt, SubColNameList)
    End Function

    Public Function GetDateNow() As String
        Return DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
    End Function


End Module
