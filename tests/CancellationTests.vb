Imports System.Data
Imports System.Text.Json.Nodes
Imports Xunit

<Collection("Service")>
Public Class CancellationTests
    ''' <summary>
    ''' One shared instance, so the gate setting this class switches off must be restored before the
    ''' next test runs.
    ''' </summary>
    Private ReadOnly Service As Service

    Public Sub New(pService As Service)
        Service = pService
    End Sub

    ''' <summary>
    ''' Every cancellation is sent with a single key, so bookings owned by other keys are expected
    ''' to come back NOT_FOUND.
    ''' </summary>
    Private Function Cancel(BookingId As String) As JsonNode
        Return Service.PostJson("key-redbus-gm", "cancellation", New With {.booking_id = BookingId})
    End Function

    ''' <summary>
    ''' Joins status, code and result with spaces so each case is one string comparison. A missing
    ''' field shows as an empty part.
    ''' </summary>
    Private Function Cancelled(BookingId As String) As String
        Dim Answer = Cancel(BookingId)
        Return $"{Answer("status")} {Answer("status_code")} {Answer("result")}"
    End Function

    ' The refund row of a ticket's seat (each test ticket has its own seat).
    Private Function Refund(Seat As String) As DataRow
        ' Rows(0) throws when the seat has no refund row, which fails the calling test.
        Return Service.Sql("SELECT KodeRefund, NomorBangku, Harga, RefundValue, KodeAgen FROM Process_Refund WHERE NomorBangku = @p0", Seat).Rows(0)
    End Function

    <Fact>
    Public Sub Cancellation_RefundsAnIssuedRedBusTicketAndTellsTheGate()
        Dim Answer = Cancel("BO-RB-50H")
        ' cancelledPNR echoes the booking id that was cancelled.
        Assert.Equal("SUCCESS 0 CANCELLED BO-RB-50H", $"{Answer("status")} {Answer("status_code")} {Answer("result")} {Answer("cancelledPNR")}")
        ' 50 hours ahead falls in the third band (over 24 hours): 10% of 200000 is kept.
        Assert.Equal(20000.0, CDbl(Answer("cancellationCharges")))
        Dim Row = Refund("C5")
        ' Refund codes are "RF", the year and month, and four digits.
        Assert.Matches("^RF" & Date.Now.ToString("yyMM") & "\d{4}$", CStr(Row("KodeRefund")))
        ' RefundValue equals the 20000 charge reported in the answer, kept out of the 200000
        ' price.
        Assert.Equal("C5 200000 20000 RDB0000", $"{Row("NomorBangku")} {CDbl(Row("Harga"))} {CDbl(Row("RefundValue"))} {Row("KodeAgen")}")
        Dim Ticket = Service.Sql("SELECT BookingStatus, Refund FROM Process_Tiket WHERE KodeTiket = 'KT-RB-50H'").Rows(0)
        Assert.Equal("CANCELLED Yes", $"{Ticket("BookingStatus")} {Ticket("Refund")}")
        ' Reads the departure from the database so the expected gate line uses the same instant,
        ' formatted as yyyy-MM-dd and HH:mm:ss.
        Dim Departure = CDate(Service.Sql("SELECT WaktuKeberangkatan FROM Process_Jadwal WHERE KodePerjalanan = 'BS-RB-50H'").Rows(0)(0))
        ' EndsWith because the gate line begins with "refund " and more text. GateRefund waits up
        ' to 10 seconds for it.
        Assert.EndsWith($"Pnr=KT-RB-50H Nama=Fajar Kursi=C5 KotaAsal=Jakarta KotaTiba=Malang WaktuAsal={Departure:yyyy-MM-dd} Jam={Departure:HH:mm:ss}", Service.GateRefund("KT-RB-50H", 10))
        ' Once cancelled, the same booking is no longer found for cancellation.
        Assert.Equal("NOT_FOUND", CStr(Cancel("BO-RB-50H")("result")))
    End Sub

    <Fact>
    Public Sub Cancellation_ChargesByTheBandOfHoursLeftAndNumbersRefunds()
        ' Five and eighteen hours ahead fall in earlier bands than 50 hours and are charged
        ' differently.
        Assert.Equal(100000.0, CDbl(Cancel("BO-RB-5H")("cancellationCharges")))
        Assert.Equal(50000.0, CDbl(Cancel("BO-RB-18H")("cancellationCharges")))
        ' Substring(6) leaves the four-digit running number. The refund cancelled second is
        ' numbered one after the first.
        Assert.Equal(CInt(CStr(Refund("C3")("KodeRefund")).Substring(6)) + 1, CInt(CStr(Refund("C4")("KodeRefund")).Substring(6)))
    End Sub

    <Fact>
    Public Sub Cancellation_RefusesExpiredScannedBookedAndOtherPartnersTickets()
        Assert.Equal("FAILED 500 Jadwal Keberangkatan sudah Expired. Tidak bisa melakukan refund.", Cancelled("BO-RB-PAST"))
        Assert.Equal("FAILED 500 Tiket sudah di-scan keberangkatan. Tidak bisa di-refund.", Cancelled("BO-RB-SCAN"))
        ' A booking not yet issued, and one belonging to another key, both answer 404 NOT_FOUND.
        Assert.Equal("FAILED 404 NOT_FOUND", Cancelled("BO-RB-BOOKED"))
        Assert.Equal("FAILED 404 NOT_FOUND", Cancelled("BO-ISSUED"))
        ' None of the refused cancellations left a refund row for its seat.
        Assert.Equal(0, Service.Sql("SELECT KodeRefund FROM Process_Refund WHERE NomorBangku IN ('C6', 'C7', 'C8')").Rows.Count)
    End Sub

    <Fact>
    Public Sub Cancellation_TellsTheGateOnlyWhenItIsUsedAndSucceedsWithoutIt()
        ' The Finally switches the gate back on even if the assertion fails, since later tests in
        ' the collection expect it on.
        Service.Sql("UPDATE Security_AppConfig SET ConfigValue = 'No' WHERE ConfigKey = 'Use DIPASS Gate'")
        Try
            Assert.Equal("SUCCESS 0 CANCELLED", Cancelled("BO-RB-NOGATE"))
        Finally
            Service.Sql("UPDATE Security_AppConfig SET ConfigValue = 'Yes' WHERE ConfigKey = 'Use DIPASS Gate'")
        End Try
        ' With the gate off, no refund line for this ticket appears within two seconds.
        Assert.Null(Service.GateRefund("KT-RB-NOGATE", 2))
        ' Kills the gate so the cancellation runs with nothing listening. It must still succeed,
        ' and the Finally starts a new gate for later tests.
        Service.StopGate()
        Try
            Assert.Equal("SUCCESS 0 CANCELLED", Cancelled("BO-RB-GATEDOWN"))
        Finally
            Service.StartGate()
        End Try
    End Sub
End Class
