Imports System.Net
Imports System.Runtime.Serialization.Json
Imports System.Text

''' <summary>
''' Client of the DIPASS gate: tells it of a refunded passenger. Throws when the gate refuses the
''' request or can't be reached.
''' </summary>
Public Module DipassApi
    Public Sub PostDipassRefund(Pnr As String, Nik As String, Nama As String, Jekel As String, Phone As String, WaktuAsal As String, Jam As String, Kursi As String, KotaAsal As String, KotaTiba As String, Umur As String)
        Dim Penumpang As New DipassPenumpang With {.Pnr = Pnr, .Nik = Nik, .Nama = Nama, .Jekel = Jekel, .Phone = Phone,
            .WaktuAsal = WaktuAsal, .Jam = Jam, .Kursi = Kursi, .KotaAsal = KotaAsal, .KotaTiba = KotaTiba, .Umur = Umur}
        Dim Body As New IO.MemoryStream
        Dim Serializer As New DataContractJsonSerializer(GetType(DipassPenumpang))
        Serializer.WriteObject(Body, Penumpang)
        Using Client As New WebClient
            Client.Headers(HttpRequestHeader.ContentType) = "application/json"
            Client.Headers("X-Dipass-Key") = Common.DipassKey
            Client.UploadString(My.Settings.DipassRefundUrl, "POST", Encoding.UTF8.GetString(Body.ToArray()))
        End Using
    End Sub
End Module
