' Stand-in for the DIPASS gate (the operator's boarding-gate system), for running and testing the
' service where the gate can't be had. It takes the refund that DipassApi posts: a passenger as
' JSON, with the gate key in the X-Dipass-Key header. A wrong key is refused (401); an accepted
' refund is kept, printed and answered 200.
' Usage: DipassGateStandIn PORT KEY
Imports System.Net
Imports System.Text.Json

Module Program
    Private ReadOnly Refunds As New List(Of Dictionary(Of String, String))

    Sub Main(args As String())
        Dim Listener As New HttpListener
        Listener.Prefixes.Add($"http://127.0.0.1:{args(0)}/")
        Listener.Start()
        Console.WriteLine("DIPASS gate stand-in listening at http://127.0.0.1:{0}/", args(0))
        Do
            Dim Context = Listener.GetContext()
            Dim Request = Context.Request
            Dim Status = 404
            If Request.HttpMethod = "POST" AndAlso Request.Url.AbsolutePath = "/refund" Then
                Status = 401
                If Request.Headers("X-Dipass-Key") = args(1) Then
                    Dim Body = New IO.StreamReader(Request.InputStream).ReadToEnd()
                    Dim Passenger = JsonSerializer.Deserialize(Of Dictionary(Of String, String))(Body)
                    Refunds.Add(Passenger)
                    Console.WriteLine("refund {0}: Pnr={1} Nama={2} Kursi={3} KotaAsal={4} KotaTiba={5} WaktuAsal={6} Jam={7}", Refunds.Count,
                        Passenger("Pnr"), Passenger("Nama"), Passenger("Kursi"), Passenger("KotaAsal"), Passenger("KotaTiba"), Passenger("WaktuAsal"), Passenger("Jam"))
                    Status = 200
                End If
            End If
            Context.Response.StatusCode = Status
            Context.Response.Close()
        Loop
    End Sub
End Module
