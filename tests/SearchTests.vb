Imports System.Text.Json.Nodes
Imports Xunit

<Collection("Service")>
Public Class SearchTests
    Private ReadOnly Service As Service

    Public Sub New(pService As Service)
        Service = pService
    End Sub

    ''' <summary>
    ''' Builds yyyy-MM-dd for Days ahead. It is used both for requests and to build expected arrival
    ''' dates.
    ''' </summary>
    Friend Shared Function Day(Days As Integer) As String
        Return Date.Now.AddDays(Days).ToString("yyyy-MM-dd")
    End Function

    Friend Function Search(ApiKey As String, Pickup As String, Dropoff As String, Days As Integer) As JsonNode
        Return Service.PostJson(ApiKey, "search", New With {.pickup_point = Pickup, .dropoff_point = Dropoff, .departure_date = Day(Days)})
    End Function

    Friend Shared Function Trip(Answer As JsonNode, TripCode As String) As JsonNode
        ' Single throws when the trip is absent or listed twice, so a missing departure fails the
        ' test right here.
        Return Answer("inventories").AsArray().Single(Function(i) CStr(i("tripcode")) = TripCode)
    End Function

    ' "CLASS price seats" for each seat class of a departure.
    Private Shared Function Classes(Inventory As JsonNode) As String()
        ' Builds one string per seat class, such as "SLEEPER 240000 SL-A,SL-B", keeping the order
        ' the service returns.
        Return Inventory("prices").AsArray().Select(Function(p) $"{p("seat_class")} {p("price")("value")} {String.Join(",", p("seats").AsArray().Select(Function(s) CStr(s)))}").ToArray()
    End Function

    <Fact>
    Public Sub Search_ListsDeparturesWithSeatsLeftPriceAndSeatClasses()
        Dim Answer = Search("key-traveloka-gm", "JKT", "SBY", 2)
        Assert.Equal("SUCCESS", CStr(Answer("status")))
        Assert.Equal({"GM-EDD", "GM-ESC"}, PointsTests.Ids(Answer("inventories"), "tripcode"))
        Dim Edd = Trip(Answer, "GM-EDD")
        Assert.Equal("19:00", CStr(Edd("departure_time")))
        ' GM-EDD leaves at 19:00 on day two and arrives at 09:00 on day three, the next day.
        Assert.Equal(Day(3) & " 09:00", CStr(Edd("arrival_date")) & " " & CStr(Edd("arrival_time")))
        Assert.Equal(240000.0, CDbl(Edd("price")))
        Assert.Equal("EDD-36", CStr(Edd("vessel_id")))
        ' 28 regular, 6 executive and 2 sleeper labels make 36, the seat capacity the trip list
        ' reports for GM-EDD. Every class is priced at 240000.
        Assert.Equal({"REGULER 240000 3-A,3-B,3-C,3-D,4-A,4-B,4-C,4-D,5-A,5-B,5-C,5-D,6-A,6-B,6-C,6-D,7-A,7-B,7-C,7-D,8-A,8-B,9-A,9-B,10-A,10-B,11-A,11-B",
                      "EXECUTIVE 240000 1-A,1-B,2-A,2-B,SE-A,SE-B", "SLEEPER 240000 SL-A,SL-B"}, Classes(Edd))
        Dim Esc = Trip(Answer, "GM-ESC")
        Assert.Equal(26, CInt(Esc("remaining_seat")))
        ' Nine regular seats plus sleepers 10 to 26 (17 seats) make the 26 remaining.
        Assert.Equal({"REGULER 300000 1,2,3,4,5,6,7,8,9", "SLEEPER 300000 10,11,12,13,14,15,16,17,18,19,20,21,22,23,24,25,26"}, Classes(Esc))
    End Sub

    <Fact>
    Public Sub Search_SellsExe20AsSleeperWithItsSeatLabels()
        Dim Exe = Trip(Search("key-tux-gm", "BDG", "SBY", 2), "GM-EXE")
        Assert.Equal(20, CInt(Exe("remaining_seat")))
        ' All 20 seats, rows 1 to 10 with an A and a B, are sold as one sleeper class.
        Assert.Equal({"SLEEPER 400000 1A,1B,2A,2B,3A,3B,4A,4B,5A,5B,6A,6B,7A,7B,8A,8B,9A,9B,10A,10B"}, Classes(Exe))
    End Sub

    <Fact>
    Public Sub Search_SellsOtherBusTypesAsRegulerAndCountsOnlyHeldSeats()
        ' One ticket holds a seat on this departure; a cancelled one no longer does.
        Dim Shd = Trip(Search("key-traveloka-gm", "JKT", "SBY", 4), "GM-SHD")
        Assert.Equal(40, CInt(Shd("seat_capacity")))
        Assert.Equal(39, CInt(Shd("remaining_seat")))
        ' A single regular class lists all 40 seat numbers, including the one counted as held.
        Assert.Equal({"REGULER 150000 " & String.Join(",", Enumerable.Range(1, 40))}, Classes(Shd))
    End Sub

    <Fact>
    Public Sub Search_JrTripsComeFromTheRouteCities()
        Dim Med = Trip(Search("key-traveloka-jr", "YOG", "SLO", 2), "JR-MED")
        Assert.Equal(100000.0, CDbl(Med("price")))
        Assert.Equal(30, CInt(Med("remaining_seat")))
        ' Arrival is checked as two hours after whatever departure time the service returned, not
        ' against a fixed time.
        Assert.Equal(Date.Parse(CStr(Med("departure_time"))).AddHours(2).ToString("HH:mm"), CStr(Med("arrival_time")))
        Assert.Equal({"REGULER 100000 " & String.Join(",", Enumerable.Range(1, 30))}, Classes(Med))
    End Sub

    <Fact>
    Public Sub Search_FollowsTheRouteIdOfTheKey()
        Assert.Equal({"JR-MED"}, PointsTests.Ids(Search("key-traveloka-gmjr", "YOG", "SLO", 2)("inventories"), "tripcode"))
        Assert.Equal({"GM-EDD", "GM-ESC"}, PointsTests.Ids(Search("key-traveloka-gmjr", "JKT", "SBY", 2)("inventories"), "tripcode"))
        ' A key limited to one route id finds nothing on the other's cities, and answers with an
        ' empty inventory list.
        Assert.Empty(Search("key-traveloka-gm", "YOG", "SLO", 2)("inventories").AsArray())
        Assert.Empty(Search("key-traveloka-jr", "JKT", "SBY", 2)("inventories").AsArray())
    End Sub

    <Fact>
    Public Sub Search_RedBusSeesOnlyItsAgentRoutesWithoutVessel()
        Dim Inventories = Search("key-redbus-gm", "JKT", "SBY", 2)("inventories")
        Assert.Equal({"GM-ESC"}, PointsTests.Ids(Inventories, "tripcode"))
        ' Index 0 is the only trip; for this key the trip has no vessel_id field.
        Assert.Null(Inventories(0)("vessel_id"))
    End Sub

    <Fact>
    Public Sub Search_WithNothingFoundAnswersEachPartnersCode()
        ' No departures 30 days out. The failure code differs by key: 1001 here and 404 for the
        ' next key.
        Dim Traveloka = Search("key-traveloka-gm", "JKT", "SBY", 30)
        Assert.Equal("FAILED", CStr(Traveloka("status")))
        Assert.Equal("1001", CStr(Traveloka("status_code")))
        Assert.Equal("404", CStr(Search("key-tux-gm", "JKT", "SBY", 30)("status_code")))
    End Sub
End Class
