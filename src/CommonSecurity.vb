Imports System.Data
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Text

Public Module CommonSecurity
    Function SHAHash(StringToEncrypt As String) As String
        Dim sprov As New SHA512CryptoServiceProvider()
        ' SHA-512 is applied to the UTF-8 bytes of the input written twice, and the 64-byte digest
        ' Base64-encodes to 88 characters.
        Dim ba As Byte() = Encoding.UTF8.GetBytes(StringToEncrypt & StringToEncrypt)

        Return Convert.ToBase64String(sprov.ComputeHash(ba))
    End Function


End Module
