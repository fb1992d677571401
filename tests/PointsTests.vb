Imports Xunit

<Collection("Service")>
Public Class PointsTests
    Private ReadOnly Service As Service

    Public Sub New(pService As Service)
        Service = pService
    End Sub

    <Fact>
    Public Sub Points_ListsThePickupAndDropOffCitiesOfOpenApiSchedules()
        Dim Answer = Service.GetJson("key-traveloka-gm", "points")
        Assert.Equal("SUCCESS", CStr(Answer("status")))
        Dim Points = Answer("points").AsArray()
        Assert.Equal({"BDG", "JKT", "MLG", "SBY", "SMG"}, Points.Select(Function(p) CStr(p("id"))).OrderBy(Function(id) id))
        Dim Bandung = Points.Single(Function(p) CStr(p("id")) = "BDG")
        Assert.Equal("Jawa Barat", CStr(Bandung("city")))
        Assert.Equal("Jl. Asia Afrika 2", CStr(Bandung("address")))
    End Sub
End Class
