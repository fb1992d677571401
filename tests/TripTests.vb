Imports Xunit

<Collection("Service")>
Public Class TripTests
    Private ReadOnly Service As Service

    Public Sub New(pService As Service)
        Service = pService
    End Sub

    <Fact>
    Public Sub Tripcode_ListsOpenApiTripsWithCapacityAndEnds()
        ' The answer holds a "tripcodes" array.
        Dim Trips = Service.GetJson("key-traveloka-gm", "tripcode")("tripcodes")
        Assert.Equal({"GM-EDD", "GM-ESC", "GM-EXE", "GM-SHD", "GM-SOON"}, PointsTests.Ids(Trips, "tripcode"))
        Dim Edd = Trips.AsArray().Single(Function(t) CStr(t("tripcode")) = "GM-EDD")
        ' 36 matches the 36 seat labels the search test lists for GM-EDD.
        Assert.Equal(36, CInt(Edd("seat_capacity")))
        Assert.Equal("JKT", CStr(Edd("traject_start_point")("id")))
        Assert.Equal("Surabaya", CStr(Edd("traject_end_point")("name")))
        ' A key on the other route id sees only the JR trip.
        Assert.Equal({"JR-MED"}, PointsTests.Ids(Service.GetJson("key-traveloka-jr", "tripcode")("tripcodes"), "tripcode"))
    End Sub

    <Fact>
    Public Sub Tripcode_RedBusGetsOneTripAPickupAndDropOffPair()
        Dim Trips = Service.GetJson("key-redbus-gm", "tripcode")("tripcodes").AsArray()
        ' Every entry is GM-ESC, one per pickup and drop-off pair.
        Assert.All(Trips, Sub(t) Assert.Equal("GM-ESC", CStr(t("tripcode"))))
        ' Sorted, so the two pairs compare regardless of the order returned.
        Assert.Equal({"JKT>MLG", "JKT>SBY"}, Trips.Select(Function(t) CStr(t("traject_start_point")("id")) & ">" & CStr(t("traject_end_point")("id"))).OrderBy(Function(s) s))
        Assert.Equal("Malang", CStr(Trips.First(Function(t) CStr(t("traject_end_point")("id")) = "MLG")("traject_end_point")("name")))
        ' Red Bus's trips need API pickup points, which JR routes don't have: an empty answer is 404.
        Dim Empty = Service.GetJson("key-redbus-jr", "tripcode")
        Assert.Equal("FAILED", CStr(Empty("status")))
        Assert.Equal("404", CStr(Empty("status_code")))
        ' Even when failing, the answer carries an empty tripcodes array, not a missing one.
        Assert.Empty(Empty("tripcodes").AsArray())
    End Sub

    <Fact>
    Public Sub VesselList_ListsTheBusTypesOfOpenApiSchedules()
        Dim Vessels = Service.GetJson("key-traveloka-gm", "vessel_list")("vessels")
        ' Vessel ids for the four bus types of GM's trips.
        Assert.Equal({"EDD-36", "ESC-26", "EXE-20", "SHD-40"}, PointsTests.Ids(Vessels, "vessel_id"))
        Dim Esc = Vessels.AsArray().Single(Function(v) CStr(v("vessel_id")) = "ESC-26")
        Assert.Equal(26, CInt(Esc("seat_capacity")))
        Assert.Equal("Executive Sleeper Class", CStr(Esc("type")))
        ' A key on the JR route id sees only that route's bus type.
        Assert.Equal({"MED-30"}, PointsTests.Ids(Service.GetJson("key-tux-jr", "vessel_list")("vessels"), "vessel_id"))
    End Sub

    <Fact>
    Public Sub Course_ListsApiPickupsThenDropOffsRenumbered()
        Dim Answer = Service.GetJson("key-traveloka-gm", "course/GM-EDD")
        Assert.Equal("SUCCESS", CStr(Answer("status")))
        ' Each stop is formatted as sequence, point, hour and day offset.
        Dim Stops = Answer("course").AsArray().Select(Function(c) $"{c("sequence")} {c("point_id")} {c("departure_hour")} {c("days_offset")}")
        ' The pickups JKT and BDG come first, then the drop-offs SBY, MLG and BDG, numbered 1 to
        ' 5. BDG appears twice, once as a pickup at 22:30 and once as a drop-off at 23:30.
        Assert.Equal({"1 JKT 19:00 0", "2 BDG 22:30 0", "3 SBY 09:00 1", "4 MLG 11:15 1", "5 BDG 23:30 0"}, Stops)
    End Sub

    <Fact>
    Public Sub Routes_PairsEveryApiPickupWithEveryApiDropOff()
        Dim Routes = Service.GetJson("key-traveloka-gm", "routes/GM-EDD")("routes").AsArray()
        Dim Pairs = Routes.Select(Function(r) CStr(r("pickup_point_id")) & ">" & CStr(r("dropoff_point_id"))).ToList()
        ' Two pickups times three drop-offs give six pairs, including BDG>BDG because Bandung is
        ' both.
        Assert.Equal(6, Pairs.Count)
        ' All of JKT's pairs come before BDG's, following the pickup order of the course.
        Assert.Equal({"JKT", "JKT", "JKT", "BDG", "BDG", "BDG"}, Pairs.Select(Function(p) p.Split(">"c)(0)))
        Assert.Equal({"BDG>BDG", "BDG>MLG", "BDG>SBY", "JKT>BDG", "JKT>MLG", "JKT>SBY"}, Pairs.OrderBy(Function(p) p))
        ' The first route carries the pickup city's name.
        Assert.Equal("Jakarta", CStr(Routes(0)("pickup_point_name")))
    End Sub

    <Fact>
    Public Sub CourseAndRoutes_AnswerAnUnknownOrNonBusTrip1003()
        ' An unknown trip or a JR trip on course, and an unknown trip on routes, each answer 1003.
        For Each Path In {"course/NO-TRIP", "course/JR-MED", "routes/NO-TRIP"}
            Dim Answer = Service.GetJson("key-traveloka-gmjr", Path)
            Assert.Equal("FAILED", CStr(Answer("status")))
            Assert.Equal("1003", CStr(Answer("status_code")))
        Next
    End Sub
End Class
