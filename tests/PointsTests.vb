Imports System.Text.Json.Nodes
Imports Xunit

<Collection("Service")>
Public Class PointsTests
    Private ReadOnly Service As Service

    Public Sub New(pService As Service)
        Service = pService
    End Sub

    ''' <summary>
    ''' Reads one field of every element as a string and sorts the values, so assertions do not
    ''' depend on the order the service lists them in.
    ''' </summary>
    Friend Shared Function Ids(Items As JsonNode, Field As String) As String()
        Return Items.AsArray().Select(Function(p) CStr(p(Field))).OrderBy(Function(id) id).ToArray()
    End Function

    <Fact>
    Public Sub Points_ListsThePickupAndDropOffCitiesOfOpenApiSchedules()
        Dim Answer = Service.GetJson("key-traveloka-gm", "points")
        Assert.Equal("SUCCESS", CStr(Answer("status")))
        ' Five distinct cities, although Bandung is both a pickup and a drop-off.
        Assert.Equal({"BDG", "JKT", "MLG", "SBY", "SMG"}, Ids(Answer("points"), "id"))
        ' Bandung is both a pickup and a drop-off point: it comes once, with its pickup address.
        Dim Bandung = Answer("points").AsArray().Single(Function(p) CStr(p("id")) = "BDG")
        Assert.Equal("Jawa Barat", CStr(Bandung("city")))
        Assert.Equal("Jl. Asia Afrika 2", CStr(Bandung("address")))
    End Sub

    <Fact>
    Public Sub Points_FollowTheRouteIdOfTheKey()
        Dim Jr = Service.GetJson("key-traveloka-jr", "points")("points")
        Assert.Equal({"SLO", "YOG"}, Ids(Jr, "id"))
        ' JR points carry an empty address string, whereas the key in the next test gets no
        ' address field at all.
        Assert.All(Jr.AsArray(), Sub(p) Assert.Equal("", CStr(p("address"))))
        ' A key covering both route ids gets the union of the two city lists.
        Assert.Equal({"BDG", "JKT", "MLG", "SBY", "SLO", "SMG", "YOG"}, Ids(Service.GetJson("key-traveloka-gmjr", "points")("points"), "id"))
    End Sub

    <Fact>
    Public Sub Points_RedBusSeesOnlyItsAgentRoutesWithoutAddress()
        Dim Points = Service.GetJson("key-redbus-gm", "points")("points")
        Assert.Equal({"JKT", "MLG", "SBY"}, Ids(Points, "id"))
        ' Assert.Null passes because indexing a missing property of a JsonNode yields Nothing.
        Assert.All(Points.AsArray(), Sub(p) Assert.Null(p("address")))
    End Sub

    <Fact>
    Public Sub UnknownKey_GetsAResponseWithNothingSet()
        ' An unknown key still gets an HTTP success, because Send would fail the test otherwise,
        ' but the body has no fields set.
        Dim Points = Service.GetJson("no-such-key", "points")
        Assert.Null(Points("status"))
        Assert.Null(Points("points"))
        ' The booking body need not be complete: with an unknown key nothing is filled in.
        Dim Booking = Service.PostJson("no-such-key", "booking", New With {.tripcode = "GM-EDD", .departure_date = Date.Now.AddDays(2).ToString("yyyy-MM-dd")})
        Assert.Null(Booking("status"))
        Assert.Null(Booking("booking_detail"))
        Assert.Null(Service.PostJson("no-such-key", "cancellation", New With {.booking_id = "BO-RB-SCAN"})("status"))
    End Sub
End Class
