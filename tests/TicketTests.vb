Imports System.Text.Json.Nodes
Imports Xunit

<Collection("Service")>
Public Class TicketTests
    Private ReadOnly Service As Service

    Public Sub New(pService As Service)
        Service = pService
    End Sub

    Private Function Post(ApiKey As String, Path As String, BookingId As String) As JsonNode
        ' The three booking-state endpoints here all take only a booking id.
        Return Service.PostJson(ApiKey, Path, New With {.booking_id = BookingId})
    End Function

    Private Shared Sub AssertAnswer(Answer As JsonNode, Status As String, Code As String, Result As String)
        ' One comparison covers status, code and result. A missing field interpolates as an empty
        ' string, which is how the empty results below pass.
        Assert.Equal($"{Status} {Code} {Result}", $"{Answer("status")} {Answer("status_code")} {Answer("result")}")
    End Sub

    <Fact>
    Public Sub CheckBooking_TellsTheBookingsStatus()
        AssertAnswer(Post("key-traveloka-gm", "checkbooking", "BO-ISSUED"), "SUCCESS", "0", "ISSUED")
        AssertAnswer(Post("key-traveloka-gm", "checkbooking", "BO-CANCELLED"), "SUCCESS", "0", "CANCELLED")
        AssertAnswer(Post("key-traveloka-gm", "checkbooking", "BO-NONE"), "FAILED", "1005", "NOT_FOUND")
        ' The same unknown booking answers 1005 under one key and 404 under another.
        AssertAnswer(Post("key-redbus-gm", "checkbooking", "BO-NONE"), "FAILED", "404", "NOT_FOUND")
    End Sub

    <Fact>
    Public Sub IssueBooking_IssuesABookedBookingAndListsItsTickets()
        Dim Answer = Post("key-traveloka-gm", "issuebooking", "BO-BOOKED2")
        AssertAnswer(Answer, "SUCCESS", "0", "ISSUED")
        Assert.Equal("BO-BOOKED2", CStr(Answer("booking_id")))
        ' One passenger, with seat 3 and ticket KT-BOOKED2.
        Assert.Equal({"Adi 3 KT-BOOKED2"}, Answer("passengers").AsArray().Select(Function(p) $"{p("name")} {p("seat_number")} {p("ticket_id")}"))
        ' The issued status persists and is seen by a later check.
        AssertAnswer(Post("key-traveloka-gm", "checkbooking", "BO-BOOKED2"), "SUCCESS", "0", "ISSUED")
    End Sub

    <Fact>
    Public Sub IssueBooking_RefusesIssuedCancelledAndUnknownBookings()
        AssertAnswer(Post("key-traveloka-gm", "issuebooking", "BO-ISSUED"), "FAILED", "1006", "ALREADY_ISSUED")
        AssertAnswer(Post("key-traveloka-gm", "issuebooking", "BO-CANCELLED"), "FAILED", "1007", "ALREADY_CANCELLED")
        AssertAnswer(Post("key-traveloka-gm", "issuebooking", "BO-NONE"), "FAILED", "1005", "NOT_FOUND")
        ' This key reports an already-issued booking with code 500 rather than 1006.
        AssertAnswer(Post("key-tux-gm", "issuebooking", "BO-ISSUED"), "FAILED", "500", "ALREADY_ISSUED")
    End Sub

    <Fact>
    Public Sub CancelBooking_CancelsABookedBookingAndFreesItsSeat()
        AssertAnswer(Post("key-traveloka-gm", "cancelbooking", "BO-BOOKED"), "SUCCESS", "0", "CANCELLED")
        AssertAnswer(Post("key-traveloka-gm", "checkbooking", "BO-BOOKED"), "SUCCESS", "0", "CANCELLED")
        ' Seat 1 of BS-SHD-1 was BO-BOOKED's: it can be booked again.
        Dim Again = New BookingTests(Service).Book("key-traveloka-gm", "GM-SHD", BookingTests.InDays(3), "JKT", "SBY", "1")
        Assert.Equal("SUCCESS", CStr(Again("status")))
    End Sub

    <Fact>
    Public Sub IssueAndCancelBooking_FailWhenTheDatabaseRefusesTheChange()
        ' The index refuses a second ticket of BO-REFUSED that is not BOOKED: issuing both tickets
        ' fails whole, cancelling fails at the second ticket.
        Service.Sql("CREATE UNIQUE INDEX RefusedChange ON Process_Tiket (BookingId) WHERE BookingId = 'BO-REFUSED' AND BookingStatus <> 'BOOKED'")
        ' The failed issue returns no result text.
        AssertAnswer(Post("key-tux-gm", "issuebooking", "BO-REFUSED"), "FAILED", "500", "")
        ' The booking is still BOOKED, so no ticket was left issued.
        AssertAnswer(Post("key-traveloka-gm", "checkbooking", "BO-REFUSED"), "SUCCESS", "0", "BOOKED")
        AssertAnswer(Post("key-tux-gm", "cancelbooking", "BO-REFUSED"), "FAILED", "500", "")
    End Sub

    <Fact>
    Public Sub CancelBooking_RefusesIssuedCancelledAndUnknownBookings()
        AssertAnswer(Post("key-traveloka-gm", "cancelbooking", "BO-ISSUED"), "FAILED", "1006", "ALREADY_ISSUED")
        ' Codes for this key are 500 and 404 instead of the 100x codes.
        AssertAnswer(Post("key-tux-gm", "cancelbooking", "BO-CANCELLED"), "FAILED", "500", "ALREADY_CANCELLED")
        AssertAnswer(Post("key-tux-gm", "cancelbooking", "BO-NONE"), "FAILED", "404", "NOT_FOUND")
    End Sub
End Class
