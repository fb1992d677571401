Imports System.Data
Imports System.Text.Json.Nodes
Imports System.Text.RegularExpressions
Imports Xunit

<Collection("Service")>
Public Class BookingTests
    ''' <summary>
    ''' Shared by every test in the collection, so database rows and gate settings changed by one
    ''' test are seen by the others.
    ''' </summary>
    Private ReadOnly Service As Service
    ''' <summary>
    ''' Built on the same Service, so the booking test can read seat counts through the search
    ''' helpers before and after it books.
    ''' </summary>
    Private ReadOnly Searches As SearchTests

    Public Sub New(pService As Service)
        Service = pService
        Searches = New SearchTests(pService)
    End Sub

    ''' <summary>
    ''' Each seat label becomes one passenger named "Pax " plus the label, with fixed contact and ID
    ''' fields. Seats "3-A" and "SL-A" give passengers "Pax 3-A" and "Pax SL-A", which the success
    ''' test matches. One Date supplies both the yyyy-MM-dd date and the HH:mm time.
    ''' </summary>
    Friend Function Book(ApiKey As String, TripCode As String, Departure As Date, Pickup As String, Dropoff As String, ParamArray Seats As String()) As JsonNode
        Return Service.PostJson(ApiKey, "booking", New With {
            .departure_date = Departure.ToString("yyyy-MM-dd"), .departure_time = Departure.ToString("HH:mm"),
            .pickup_point = Pickup, .dropoff_point = Dropoff, .tripcode = TripCode,
            .booking_contact = New With {.email = "ani@example.com", .phone = "0811"},
            .passengers = Seats.Select(Function(s) New With {.name = "Pax " & s, .seat_number = s, .id_type = "KTP", .id_number = "3171"}).ToArray()})
    End Function

    ''' <summary>
    ''' Gives 19:00 on the day Days ahead, the departure time the search test reads for GM-EDD.
    ''' InDays(2) therefore names that trip's departure two days out, and InDays(10) names a day it
    ''' does not run.
    ''' </summary>
    Friend Shared Function InDays(Days As Integer) As Date
        Return Date.Today.AddDays(Days).AddHours(19)
    End Function

    ''' <summary>
    ''' A refusal comes back as an HTTP success whose body carries FAILED and a code that depends on
    ''' the key. booking_detail must still be present: if it is missing, indexing it yields Nothing
    ''' and the booking_id lookup throws, failing the test.
    ''' </summary>
    Private Shared Sub AssertRefused(Answer As JsonNode, Code As String)
        Assert.Equal("FAILED", CStr(Answer("status")))
        Assert.Equal(Code, CStr(Answer("status_code")))
        Assert.Null(Answer("booking_detail")("booking_id"))
    End Sub

    ''' <summary>
    ''' Always checks with the key the success test books with, so that booking is looked up under
    ''' the partner that made it.
    ''' </summary>
    Private Function Ticket(BookingId As String) As JsonNode
        Return Service.PostJson("key-traveloka-gm", "checkbooking", New With {.booking_id = BookingId})
    End Function

    <Fact>
    Public Sub Booking_BooksSeatsThatSearchThenShowsTaken()
        ' Reads the count first, so the last assertion checks a drop of exactly two seats whatever
        ' other tests have already booked.
        Dim SeatsBefore = CInt(SearchTests.Trip(Searches.Search("key-traveloka-gm", "JKT", "SBY", 2), "GM-EDD")("remaining_seat"))
        Dim Answer = Book("key-traveloka-gm", "GM-EDD", InDays(2), "JKT", "SBY", "3-A", "SL-A")
        Assert.Equal("SUCCESS", CStr(Answer("status")))
        Dim Detail = Answer("booking_detail")
        ' The booking id is "BO", the current two-digit year and month, then ten digits.
        Assert.Matches("^BO" & Date.Now.ToString("yyMM") & "\d{10}$", CStr(Detail("booking_id")))
        ' Both seats sell at GM-EDD's search price of 240000, so the total is 2 × 240000 = 480000.
        Assert.Equal({"Pax 3-A 240000", "Pax SL-A 240000"}, Detail("passengers").AsArray().Select(Function(p) $"{p("name")} {p("selling_price")}"))
        Assert.Equal(480000.0, CDbl(Detail("total_price")))
        ' Traveloka's bookings expire after its TravelokaExpirationBookingTime, 60 minutes.
        Assert.InRange(Date.Parse(CStr(Detail("expiration_time"))), Date.Now.AddMinutes(58), Date.Now.AddMinutes(61))
        ' This key gets an expiration_time and no "expiration" text, while the other keys below
        ' get "45min" or "30min".
        Assert.Null(Detail("expiration"))
        Assert.Equal("BOOKED", CStr(Ticket(CStr(Detail("booking_id")))("result")))
        Assert.Equal(SeatsBefore - 2, CInt(SearchTests.Trip(Searches.Search("key-traveloka-gm", "JKT", "SBY", 2), "GM-EDD")("remaining_seat")))
    End Sub

    <Fact>
    Public Sub Booking_RefusesATripNotOnThatDateOrPastTheCutOff()
        ' The same request with no departure on that day is refused with 1003 under one key and
        ' 404 under another.
        AssertRefused(Book("key-traveloka-gm", "GM-EDD", InDays(10), "JKT", "SBY", "3-B"), "1003")
        AssertRefused(Book("key-redbus-gm", "GM-EDD", InDays(10), "JKT", "SBY", "3-B"), "404")
        ' MaxBookingTime is 120 minutes; GM-SOON leaves in 30.
        AssertRefused(Book("key-traveloka-gm", "GM-SOON", Date.Now.AddMinutes(30), "JKT", "SBY", "5"), "1004")
    End Sub

    <Fact>
    Public Sub Booking_RefusesTakenUnknownAndOutOfRangeSeats()
        ' Seat 2 is expected to be held already; 41 is beyond GM-SHD's 40 seats; 3-Z is not among
        ' GM-EDD's labels. All are refused with 1004, or 500 for the second key.
        AssertRefused(Book("key-traveloka-gm", "GM-SHD", InDays(3), "JKT", "SBY", "2"), "1004")
        AssertRefused(Book("key-redbus-gm", "GM-SHD", InDays(3), "JKT", "SBY", "2"), "500")
        AssertRefused(Book("key-traveloka-gm", "GM-SHD", InDays(3), "JKT", "SBY", "41"), "1004")
        AssertRefused(Book("key-traveloka-gm", "GM-EDD", InDays(2), "JKT", "SBY", "3-Z"), "1004")
        ' A seat named twice in one request is refused, and no ticket is left holding it.
        AssertRefused(Book("key-traveloka-gm", "GM-SHD", InDays(3), "JKT", "SBY", "9", "9"), "1004")
        ' Stored seat labels differ from the requested ones, so the query names the stored form of
        ' seat 9 on that schedule.
        Assert.Equal(0, Service.Sql("SELECT KodeTiket FROM Process_Tiket WHERE KodePerjalanan = 'BS-SHD-1' AND NomorBangku = 'S9'").Rows.Count)
    End Sub

    <Fact>
    Public Sub Booking_RefusesMorePassengersThanSeatsLeft()
        ' Asks for 21 passengers on GM-EXE, where the search test finds 20 seats left. The query
        ' then shows that the refusal kept no ticket for the first seat.
        AssertRefused(Book("key-traveloka-gm", "GM-EXE", InDays(2), "BDG", "SBY", Enumerable.Range(1, 21).Select(Function(n) CStr(n)).ToArray()), "1004")
        Assert.Equal(0, Service.Sql("SELECT KodeTiket FROM Process_Tiket WHERE KodePerjalanan = 'BS-EXE-1' AND NomorBangku = 'X1'").Rows.Count)
    End Sub

    <Fact>
    Public Sub Booking_NumbersBookingsAndTicketsInSequence()
        Dim First = CStr(Book("key-tux-gm", "GM-EXE", InDays(2), "BDG", "SBY", "1A")("booking_detail")("booking_id"))
        Dim Second = Book("key-tux-gm", "GM-EXE", InDays(2), "BDG", "SBY", "1B", "2A")
        Dim SecondId = CStr(Second("booking_detail")("booking_id"))
        ' Substring(6, 5) skips "BO" and the four year-month digits and takes the first five of
        ' the ten digits. The second booking's number must be the first's plus one.
        Assert.Equal(CInt(First.Substring(6, 5)) + 1, CInt(SecondId.Substring(6, 5)))
        ' This key gets a text expiry instead of an expiration_time.
        Assert.Equal("45min", CStr(Second("booking_detail")("expiration")))
        ' Two sleeper seats at GM-EXE's search price of 400000 give 800000.
        Assert.Equal(800000.0, CDbl(Second("booking_detail")("total_price")))
        ' Ordered by ticket code, so the first row is the first passenger's ticket.
        Dim Tickets = Service.Sql("SELECT KodeTiket, NomorBangku, KodePickup, KodeDestinasi, KodeAgen, BookingStatus FROM Process_Tiket WHERE BookingId = @p0 ORDER BY KodeTiket", SecondId)
        Assert.Equal(2, Tickets.Rows.Count)
        Dim Prefix = "KT" & Date.Now.ToString("yyMM")
        ' Ticket codes are "KT" plus year and month, so Substring(6, 5) again takes the running
        ' number. The two tickets of one booking must be numbered one after the other.
        Dim Numbers = Tickets.Rows.Cast(Of DataRow)().Select(Function(r) CInt(CStr(r("KodeTiket")).Substring(6, 5))).ToArray()
        Assert.Equal(Numbers(0) + 1, Numbers(1))
        Assert.All(Tickets.Rows.Cast(Of DataRow)(), Sub(r) Assert.StartsWith(Prefix, CStr(r("KodeTiket"))))
        ' Skips the ticket code and joins the rest. Seat 1B is stored as X1B, and the pickup and
        ' drop-off points are stored as prefixed codes.
        Assert.Equal("X1B|P-BDG|D-SBY|TUX0000|BOOKED", String.Join("|", Tickets.Rows(0).ItemArray.Skip(1)))
    End Sub

    <Fact>
    Public Sub Booking_OfAJrTripTakesJrIdsCityCodesAndTheApiPrice()
        ' On a JR trip the ids gain a JR after BO and KT. The price is the 100000 the search test
        ' sees for JR-MED. Pickup and destination are stored as the bare city codes YOG and SLO,
        ' unlike the prefixed codes of a bus trip.
        Dim Answer = Book("key-redbus-jr", "JR-MED", InDays(5), "YOG", "SLO", "7")
        Dim BookingId = CStr(Answer("booking_detail")("booking_id"))
        Assert.Matches("^BOJR" & Date.Now.ToString("yyMM") & "\d{10}$", BookingId)
        Assert.Equal(100000.0, CDbl(Answer("booking_detail")("passengers")(0)("selling_price")))
        Assert.Equal("30min", CStr(Answer("booking_detail")("expiration")))
        Dim Row = Service.Sql("SELECT KodeTiket, NomorBangku, KodePickup, KodeDestinasi FROM Process_Tiket WHERE BookingId = @p0", BookingId).Rows(0)
        Assert.Matches("^KTJR" & Date.Now.ToString("yyMM") & "\d{5}", CStr(Row("KodeTiket")))
        Assert.Equal("M7|YOG|SLO", $"{Row("NomorBangku")}|{Row("KodePickup")}|{Row("KodeDestinasi")}")
    End Sub
End Class
