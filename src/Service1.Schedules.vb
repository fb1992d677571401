' Serves three schedule endpoints for partner apps: a list of boarding and alighting points, a
' list of trip codes with their start and end points, and a date search that returns bookable
' trips with seat maps and per-class prices. Each method reads the X-API-Key header and lets
' CheckAuthenticationPassed fill RouteId and appId. RouteId picks the trip-code prefix filter: BS
' for GM, BJR for JR, both for GM-JR. appId picks agent filters and which fields are sent. Rows
' are read from the first table of a SqlRunnerEngine result and copied into response objects.
' search also asks a shared ViewSchedulePrice for each seat class of every trip row.
Imports System.Data.SqlClient
Imports System.ServiceModel.Web
Imports System.Web.Script.Serialization
Partial Public Class Service1
    Implements IFenleRenService

    ''EndPoint Points Data
    Public Function points() As StatusPoints Implements IFenleRenService.points
        'Periksa isi Header
        Dim ApiKey = WebOperationContext.Current.IncomingRequest.Headers.Get("X-API-Key")
        ' points lists every pickup and drop-off point on open, API-enabled schedules for the
        ' caller's operator. RouteId and appId start empty and are read only after
        ' CheckAuthenticationPassed has been called with them.
        Dim RouteId As String = ""
        Dim appId As String = ""

        ' This object is returned unchanged when authentication fails, so the caller then gets a
        ' StatusPoints with none of its fields assigned here.
        Dim StatusPoints_ As StatusPoints = New StatusPoints
        Dim LstPoints_ = New List(Of Points)

        If CheckAuthenticationPassed(ApiKey, RouteId, appId) = True Then
            ' Status starts as SUCCESS and is lowered to FAILED only when the query succeeds but
            ' returns no rows.
            StatusPoints_.status = "SUCCESS"
            StatusPoints_.status_code = "0"

            Dim SqlRunner_ = New SqlRunnerEngine(ConnectionString)
            Dim Script_ = ""
            Dim AgentRouteFilter As String = ""

            'Query Jadwal
            If appId = "Red Bus" Then
                ' Only this appId limits GM points to routes listed for a fixed agent code. The
                ' text starts with AND because it is spliced into both the pickup and the
                ' destination subqueries, right after their OpenAPI='Yes' condition.
                AgentRouteFilter = " AND KodeRute IN (SELECT KodeRute FROM Administration_AgentRoute WHERE KodeAgen='RDB0000') "
            End If


            ' RouteId picks the trip code prefix: GM trips start with BS, JR trips start with
            ' BJR, and GM-JR takes both.
            If RouteId = "GM" Then
                ' GM points are the pickup points of open, API-enabled BS routes, joined to
                ' Administration_City by name, followed by the destination points of the same
                ' routes that are not already pickups. For example, a stop listed as both pickup
                ' and destination appears once, with the pickup row's address.
                Script_ = "With Tbl As ( SELECT KodeKota, PickupPoint PointName, Region, AlamatPickupPoint Address FROM Administration_PickupPoint P INNER JOIN Administration_City C ON C.NamaKota=P.PickupPoint WHERE KodePickup IN (SELECT KodePickup FROM Administration_RuteLayanan_Pickup WHERE KodeRute IN (SELECT DISTINCT KodeRute FROM Process_Jadwal WHERE OpenAPI='Yes' AND Status='Open' AND KodePerjalanan LIKE 'BS%') AND OpenAPI='Yes'" & AgentRouteFilter & ")) " + _
                          "SELECT * FROM Tbl " + _
                          "UNION SELECT KodeKota, DestinationPoint PointName, Region, AlamatDestinationPoint Address " + _
                          "FROM Administration_DestinationPoint D INNER JOIN Administration_City C ON C.NamaKota=D.DestinationPoint " + _
                          "WHERE KodeDestinasi IN (SELECT KodeDestinasi FROM Administration_RuteLayanan_Destination WHERE KodeRute IN (SELECT DISTINCT KodeRute FROM Process_Jadwal WHERE OpenAPI='Yes' AND Status='Open' AND KodePerjalanan LIKE 'BS%') AND OpenAPI='Yes'" & AgentRouteFilter & ") AND DestinationPoint NOT IN (SELECT PointName FROM Tbl)"
            ElseIf RouteId = "JR" Then
                ' JR points come from the route's own origin and destination cities rather than
                ' from pickup tables. So names are city names, the address is an empty string, and
                ' a destination city is added only if its KodeKota is not already an origin.
                Script_ = "With Tbl As ( SELECT KodeKota, NamaKota PointName, Region, '' Address FROM Administration_RuteLayanan P INNER JOIN Administration_City C ON C.KodeKota=P.Origin WHERE KodeRute IN (SELECT DISTINCT KodeRute FROM Process_Jadwal WHERE OpenAPI='Yes' AND Status='Open' AND KodePerjalanan LIKE 'BJR%')) " + _
                          "SELECT * FROM Tbl " + _
                          "UNION SELECT KodeKota, NamaKota PointName, Region, '' Address " + _
                          "FROM Administration_RuteLayanan D INNER JOIN Administration_City C ON C.KodeKota=D.Destination " + _
                          "WHERE KodeRute IN (SELECT DISTINCT KodeRute FROM Process_Jadwal WHERE OpenAPI='Yes' AND Status='Open' AND KodePerjalanan LIKE 'BJR%') AND KodeKota NOT IN (SELECT KodeKota FROM Tbl)"

            ElseIf RouteId = "GM-JR" Then

                ' GM-JR chains both CTEs: Tbl holds BS pickups and TblJR holds BJR origins, and
                ' each is followed by its own destination half. The outer UNIONs also drop rows
                ' that are identical across the four parts.
                Script_ = "With Tbl As ( SELECT KodeKota, PickupPoint PointName, Region, AlamatPickupPoint Address FROM Administration_PickupPoint P INNER JOIN Administration_City C ON C.NamaKota=P.PickupPoint WHERE KodePickup IN (SELECT KodePickup FROM Administration_RuteLayanan_Pickup WHERE KodeRute IN (SELECT DISTINCT KodeRute FROM Process_Jadwal WHERE OpenAPI='Yes' AND Status='Open' AND KodePerjalanan LIKE 'BS%') AND OpenAPI='Yes'" & AgentRouteFilter & ")), " + _
                          "TblJR As ( SELECT KodeKota, NamaKota PointName, Region, '' Address FROM Administration_RuteLayanan P INNER JOIN Administration_City C ON C.KodeKota=P.Origin WHERE KodeRute IN (SELECT DISTINCT KodeRute FROM Process_Jadwal WHERE OpenAPI='Yes' AND Status='Open' AND KodePerjalanan LIKE 'BJR%')) " + _
                          "SELECT * FROM Tbl " + _
                          "UNION SELECT KodeKota, DestinationPoint PointName, Region, AlamatDestinationPoint Address " + _
                          "FROM Administration_DestinationPoint D INNER JOIN Administration_City C ON C.NamaKota=D.DestinationPoint " + _
                          "WHERE KodeDestinasi IN (SELECT KodeDestinasi FROM Administration_RuteLayanan_Destination WHERE KodeRute IN (SELECT DISTINCT KodeRute FROM Process_Jadwal WHERE OpenAPI='Yes' AND Status='Open' AND KodePerjalanan LIKE 'BS%') AND OpenAPI='Yes'" & AgentRouteFilter & ") AND DestinationPoint NOT IN (SELECT PointName FROM Tbl)" + _
                          "UNION SELECT * FROM TblJR " + _
                          "UNION SELECT KodeKota, NamaKota PointName, Region, '' Address " + _
                          "FROM Administration_RuteLayanan D INNER JOIN Administration_City C ON C.KodeKota=D.Destination " + _
                          "WHERE KodeRute IN (SELECT DISTINCT KodeRute FROM Process_Jadwal WHERE OpenAPI='Yes' AND Status='Open' AND KodePerjalanan LIKE 'BJR%') AND KodeKota NOT IN (SELECT KodeKota FROM TblJR)"
            End If

            ' Execute Query
            If SqlRunner_.SelectScript(Script_).Result = RESULTTYPE.SUCCESS Then
                ' Builds one Points entry per row. id is the city code from the join, name is the
                ' point or city name, and city is the Region column.
                For i = 0 To SqlRunner_.RunnerDataSet.Tables(0).Rows.Count - 1
                    Dim Points_ = New Points
                    Points_.id = SqlRunner_.RunnerDataSet.Tables(0).Rows(i)("KodeKota")
                    Points_.name = SqlRunner_.RunnerDataSet.Tables(0).Rows(i)("PointName")
                    Points_.city = SqlRunner_.RunnerDataSet.Tables(0).Rows(i)("Region")
                    'Exclude PickupAddress for Redbus
                    If Not appId Like "Red*" Then
                        ' Address is copied only for appIds that do not match Red*; for those,
                        ' address keeps whatever default a new Points has.
                        Points_.address = SqlRunner_.RunnerDataSet.Tables(0).Rows(i)("Address")
                    End If
                    LstPoints_.Add(Points_)
                Next

                ' An empty result still sends an empty points list, marked FAILED. Partners whose
                ' appId starts with Red or Tux get 404 instead of 1.
                If SqlRunner_.RunnerDataSet.Tables(0).Rows.Count < 1 Then
                    StatusPoints_.status = "FAILED"
                    StatusPoints_.status_code = "1"
                    If appId Like "Red*" Or appId Like "Tux*" Then StatusPoints_.status_code = "404"
                End If

                StatusPoints_.points = LstPoints_
            End If
        End If

        Return StatusPoints_

    End Function

    ''EndPoint TripCode Data
    Public Function tripcode() As StatusTripCode Implements IFenleRenService.tripcode
        Dim ApiKey = WebOperationContext.Current.IncomingRequest.Headers.Get("X-API-Key")
        Dim RouteId As String = ""
        Dim appId As String = ""

        Dim StatusTripCode_ As StatusTripCode = New StatusTripCode
        Dim LstTripCodes_ = New List(Of TripCodes)

        ' Everything below runs only for an accepted key; otherwise the bare StatusTripCode built
        ' above is returned.
        If CheckAuthenticationPassed(ApiKey, RouteId, appId) = True Then
            StatusTripCode_.status = "SUCCESS"
            StatusTripCode_.status_code = "0"

            Dim Query As String = ""

            'Query Tripcode
            Dim AgentRouteFilter As String = ""
            ' For this appId the query also joins the API-enabled pickups and destinations. It
            ' therefore yields one row per trip code and pickup/destination pair. The columns
            ' aliased Origin and Destination hold pickup and drop-off city codes, while the route
            ' ends go to From and To, which the loop below does not read.
            If appId = "Red Bus" Then
                ' The J. prefix is needed here because several joined tables carry a KodeRute
                ' column.
                AgentRouteFilter = " AND J.KodeRute IN (SELECT KodeRute FROM Administration_AgentRoute WHERE KodeAgen='RDB0000') "
                ' The nested IIf adds the BS prefix for GM and the BJR prefix for JR. Any other
                ' RouteId, GM-JR included, adds no prefix condition, so every open API trip is
                ' listed.
                Query = "SELECT DISTINCT Tripcode, RIGHT(R.KodeTipeBus,2) KapasitasPenumpang, R.Origin [From], OC.NamaKota [FromCity], R.Destination [To], DC.NamaKota [ToCity] , PPC.KodeKota Origin, PP.PickupPoint OriginCity, DPC.KodeKota Destination, DP.DestinationPoint DestinationCity" +
                        " FROM Process_Jadwal J" +
                        " INNER JOIN Administration_RuteLayanan R ON R.KodeRute=J.KodeRute" +
                        " INNER JOIN Administration_RuteLayanan_Pickup P ON P.KodeRute = R.KodeRute AND P.OpenAPI='Yes'" +
                        " INNER JOIN Administration_RuteLayanan_Destination D ON D.KodeRute = R.KodeRute AND D.OpenAPI='Yes'" +
                        " INNER JOIN Administration_PickupPoint PP ON PP.KodePickup = P.KodePickup" +
                        " INNER JOIN Administration_DestinationPoint DP ON DP.KodeDestinasi = D.KodeDestinasi" +
                        " INNER JOIN Administration_City OC ON OC.KodeKota=R.Origin" +
                        " INNER JOIN Administration_City DC ON DC.KodeKota=R.Destination" +
                        " INNER JOIN Administration_City PPC ON PPC.NamaKota=PP.PickupPoint" +
                        " INNER JOIN Administration_City DPC ON DPC.NamaKota=DP.DestinationPoint" +
                        " WHERE J.OpenAPI='Yes' AND J.Status='Open'" & AgentRouteFilter &
                        IIf(RouteId = "GM", "And KodePerjalanan LIKE 'BS%'", IIf(RouteId = "JR", "And KodePerjalanan LIKE 'BJR%'", ""))
            Else
                ' Other appIds get one row per distinct trip code and route. Here Origin and
                ' Destination are the route's end city codes, named through two joins to
                ' Administration_City.
                Query = "SELECT DISTINCT Tripcode, RIGHT(R.KodeTipeBus,2) KapasitasPenumpang, R.Origin, O.NamaKota OriginCity, R.Destination, D.NamaKota DestinationCity" +
                        " FROM Process_Jadwal J" +
                        " INNER JOIN Administration_RuteLayanan R ON R.KodeRute=J.KodeRute" +
                        " INNER JOIN Administration_City O ON O.KodeKota=R.Origin" +
                        " INNER JOIN Administration_City D ON D.KodeKota=R.Destination" +
                        " WHERE J.OpenAPI='Yes' AND J.Status='Open'" &
                        IIf(RouteId = "GM", "And KodePerjalanan LIKE 'BS%'", IIf(RouteId = "JR", "And KodePerjalanan LIKE 'BJR%'", ""))
            End If
            Dim SqlRunner_ = New SqlRunnerEngine(ConnectionString)
            If SqlRunner_.SelectScript(Query).Result = RESULTTYPE.SUCCESS Then
                For i = 0 To SqlRunner_.RunnerDataSet.Tables(0).Rows.Count - 1
                    Dim TripCodes_ = New TripCodes
                    Dim TrajectStart_ = New TrajectStart
                    Dim TrajectEnd_ = New TrajectEnd

                    TripCodes_.tripcode = SqlRunner_.RunnerDataSet.Tables(0).Rows(i)("Tripcode")
                    ' Seat capacity is the last two characters of KodeTipeBus, not a capacity
                    ' column. For example, bus type EXE-20 gives "20" and EDD-36 gives "36".
                    TripCodes_.seat_capacity = SqlRunner_.RunnerDataSet.Tables(0).Rows(i)("KapasitasPenumpang")

                    ' The start and end objects are attached first and then filled through the
                    ' parent. New instances per row keep each trip code from sharing point objects
                    ' with earlier entries.
                    TripCodes_.traject_start_point = TrajectStart_
                    TripCodes_.traject_start_point.id = SqlRunner_.RunnerDataSet.Tables(0).Rows(i)("Origin")
                    TripCodes_.traject_start_point.name = SqlRunner_.RunnerDataSet.Tables(0).Rows(i)("OriginCity")
                    TripCodes_.traject_end_point = TrajectEnd_
                    TripCodes_.traject_end_point.id = SqlRunner_.RunnerDataSet.Tables(0).Rows(i)("Destination")
                    TripCodes_.traject_end_point.name = SqlRunner_.RunnerDataSet.Tables(0).Rows(i)("DestinationCity")

                    LstTripCodes_.Add(TripCodes_)
                Next

                ' A successful query with no rows marks the answer FAILED with code 1, or 404 for
                ' appIds matching Red* or Tux*. The empty list is still attached below.
                If SqlRunner_.RunnerDataSet.Tables(0).Rows.Count < 1 Then
                    StatusTripCode_.status = "FAILED"
                    StatusTripCode_.status_code = "1"
                    If appId Like "Red*" Or appId Like "Tux*" Then StatusTripCode_.status_code = "404"
                End If

                ' The list is attached only when the query itself succeeded.
                StatusTripCode_.tripcodes = LstTripCodes_
            End If

        End If

        Return StatusTripCode_
    End Function

    ''EndPoint Search Inventory
    Function search(input_ As SearchParam) As StatusSearch Implements IFenleRenService.search
        Dim ApiKey = WebOperationContext.Current.IncomingRequest.Headers.Get("X-API-Key")
        Dim RouteId As String = ""
        Dim appId As String = ""

        Dim StatusSearch_ As StatusSearch = New StatusSearch
        Dim LstInv_ = New List(Of Inventories)

        ' As in points, RouteId and appId are only meaningful after this call has filled them.
        If CheckAuthenticationPassed(ApiKey, RouteId, appId) = True Then
            StatusSearch_.status = "SUCCESS"
            StatusSearch_.status_code = "0"

            Dim KodeAgen As String = ""

            ' Three appIds map to fixed agent codes, which are passed to GETLEFTSEATNEW in the BS
            ' query. Any other appId leaves KodeAgen as initialized above.
            If appId = "Traveloka" Then
                KodeAgen = "TRA0000"
            ElseIf appId = "Red Bus" Then
                KodeAgen = "RDB0000"
            ElseIf appId = "Tux" Then
                KodeAgen = "TUX0000"
            End If

            'Kendali Query Harga
            Dim ProcessPrices_ = New ViewSchedulePrice(ConnectionString)

            ' sqlRunner holds the trip rows being iterated, while ProcessPrices_ is created once
            ' and reused for every class price lookup inside the row loop.
            Dim sqlRunner As SqlRunnerEngine = New SqlRunnerEngine(ConnectionString)
            Dim Query As String = ""
            Dim AgentRouteFilter As String = ""
            If appId = "Red Bus" Then
                ' This filter has no leading space, unlike the other two methods. It relies on the
                ' space the format string puts before {3}.
                AgentRouteFilter = "AND KodeRute IN (SELECT KodeRute FROM Administration_AgentRoute WHERE KodeAgen='RDB0000') "
            End If
            ' GM search reads ViewJadwal by departure date and pickup and destination codes. Each
            ' input has its single quotes doubled so the value stays within its quoted SQL
            ' literal. Remaining seats come from GETLEFTSEATNEW with the agent code.
            If RouteId = "GM" Then
                'Jadwal --> Select Cache Data dari ViewJadwal
                Query = String.Format("SELECT TanggalBerangkat, WaktuBerangkat, TanggalSampai, WaktuSampai, KapasitasPenumpang, dbo.GETLEFTSEATNEW(KodePerjalanan,'" & KodeAgen & "') SisaBangku, KodeTipeBus, Harga, Tripcode, KodePerjalanan, KodePickup, KodeDestinasi FROM ViewJadwal WHERE TanggalBerangkat='{0}' AND Pickup='{1}' AND Destinasi='{2}' AND KodePerjalanan LIKE 'BS%' {3}", Replace(input_.departure_date, "'", "''"), Replace(input_.pickup_point, "'", "''"), Replace(input_.dropoff_point, "'", "''"), AgentRouteFilter)
            ElseIf RouteId = "JR" Then
                ' JR trips are read from View_Jadwal with city codes as pickup and destination,
                ' and only departures after GETDATE() are kept. The arrival date equals the
                ' departure date and the arrival time is two hours later, e.g. 08:30 gives 10:30.
                ' Harga is the price minus PotonganHarga, with nulls counted as 0.
                Query = String.Format("SELECT FORMAT(JD.WaktuKeberangkatan,'yyyy-MM-dd') TanggalBerangkat, FORMAT(JD.WaktuKeberangkatan,'HH:mm') WaktuBerangkat, FORMAT(JD.WaktuKeberangkatan,'yyyy-MM-dd') TanggalSampai, FORMAT(DATEADD(hour, 2, JD.WaktuKeberangkatan),'HH:mm') WaktuSampai, B.KapasitasPenumpang, dbo.GETLEFTSEAT(JD.KodePerjalanan) SisaBangku, B.KodeTipeBus, (ISNULL(JD.Harga,0)-ISNULL(JD.PotonganHarga,0)) Harga, JD.Tripcode, JD.KodePerjalanan, PC.KodeKota KodePickup, DC.KodeKota KodeDestinasi " +
                        "FROM View_Jadwal JD " +
                        "INNER JOIN Administration_Bus B ON B.KodeBus=JD.KodeBus " +
                        "INNER JOIN Administration_RuteLayanan R ON R.KodeRute=JD.KodeRute " +
                        "INNER JOIN Administration_City DC ON DC.KodeKota=R.Destination " +
                        "INNER JOIN Administration_City PC ON PC.KodeKota=R.Origin " +
                        "WHERE FORMAT(JD.WaktuKeberangkatan,'yyyy-MM-dd')='{0}' AND PC.KodeKota='{1}' AND DC.KodeKota='{2}' AND JD.OpenAPI='Yes' AND JD.Status='Open' AND JD.KodePerjalanan LIKE 'BJR%' AND JD.WaktuKeberangkatan > GETDATE()", Replace(input_.departure_date, "'", "''"), Replace(input_.pickup_point, "'", "''"), Replace(input_.dropoff_point, "'", "''"))
            ElseIf RouteId = "GM-JR" Then
                ' The space before {3} keeps the BS condition apart from the UNION appended next
                ' when AgentRouteFilter is empty. AgentRouteFilter is applied only to this BS half,
                ' so the agent route filter never limits BJR trips.
                Query = String.Format("SELECT TanggalBerangkat, WaktuBerangkat, TanggalSampai, WaktuSampai, KapasitasPenumpang, dbo.GETLEFTSEATNEW(KodePerjalanan,'" & KodeAgen & "') SisaBangku, KodeTipeBus, Harga, Tripcode, KodePerjalanan, KodePickup, KodeDestinasi FROM ViewJadwal WHERE TanggalBerangkat='{0}' AND Pickup='{1}' AND Destinasi='{2}' AND KodePerjalanan LIKE 'BS%' {3}", Replace(input_.departure_date, "'", "''"), Replace(input_.pickup_point, "'", "''"), Replace(input_.dropoff_point, "'", "''"), AgentRouteFilter)
                ' The BJR half lists the same twelve columns in the same order as the BS half, so
                ' UNION lines them up by position. UNION also removes rows that are identical in
                ' both halves.
                Query += String.Format("UNION SELECT FORMAT(JD.WaktuKeberangkatan,'yyyy-MM-dd') TanggalBerangkat, FORMAT(JD.WaktuKeberangkatan,'HH:mm') WaktuBerangkat, FORMAT(JD.WaktuKeberangkatan,'yyyy-MM-dd') TanggalSampai, FORMAT(DATEADD(hour, 2, JD.WaktuKeberangkatan),'HH:mm') WaktuSampai, B.KapasitasPenumpang, dbo.GETLEFTSEAT(JD.KodePerjalanan) SisaBangku, B.KodeTipeBus, (ISNULL(JD.Harga,0)-ISNULL(JD.PotonganHarga,0)) Harga, JD.Tripcode, JD.KodePerjalanan, PC.KodeKota KodePickup, DC.KodeKota KodeDestinasi " +
                        "FROM View_Jadwal JD " +
                        "INNER JOIN Administration_Bus B ON B.KodeBus=JD.KodeBus " +
                        "INNER JOIN Administration_RuteLayanan R ON R.KodeRute=JD.KodeRute " +
                        "INNER JOIN Administration_City DC ON DC.KodeKota=R.Destination " +
                        "INNER JOIN Administration_City PC ON PC.KodeKota=R.Origin " +
                        "WHERE FORMAT(JD.WaktuKeberangkatan,'yyyy-MM-dd')='{0}' AND PC.KodeKota='{1}' AND DC.KodeKota='{2}' AND JD.OpenAPI='Yes' AND JD.Status='Open' AND JD.KodePerjalanan LIKE 'BJR%' AND JD.WaktuKeberangkatan > GETDATE()", Replace(input_.departure_date, "'", "''"), Replace(input_.pickup_point, "'", "''"), Replace(input_.dropoff_point, "'", "''"))
            End If


            If sqlRunner.SelectScript(Query).Result = RESULTTYPE.SUCCESS Then
                For i = 0 To sqlRunner.RunnerDataSet.Tables(0).Rows.Count - 1
                    ' These three codes are read first because every class price lookup below
                    ' filters on them together with KodePerjalanan.
                    Dim KodePickup = sqlRunner.RunnerDataSet.Tables(0).Rows(i)("KodePickup")
                    Dim KodeDestinasi = sqlRunner.RunnerDataSet.Tables(0).Rows(i)("KodeDestinasi")
                    Dim KodeTipeBus = sqlRunner.RunnerDataSet.Tables(0).Rows(i)("KodeTipeBus")

                    Dim Inven = New Inventories

                    Inven.departure_date = sqlRunner.RunnerDataSet.Tables(0).Rows(i)("TanggalBerangkat")
                    Inven.departure_time = sqlRunner.RunnerDataSet.Tables(0).Rows(i)("WaktuBerangkat")
                    ' Departure and arrival zones are fixed at UTC+7 for every row, whatever the
                    ' source data holds.
                    Inven.departure_time_zone = "UTC+7"
                    Inven.arrival_date = sqlRunner.RunnerDataSet.Tables(0).Rows(i)("TanggalSampai")
                    Inven.arrival_time = sqlRunner.RunnerDataSet.Tables(0).Rows(i)("WaktuSampai")
                    Inven.arrival_time_zone = "UTC+7"
                    Inven.seat_capacity = sqlRunner.RunnerDataSet.Tables(0).Rows(i)("KapasitasPenumpang")
                    'Sisa Bangku belum Realistis....
                    Inven.remaining_seat = sqlRunner.RunnerDataSet.Tables(0).Rows(i)("SisaBangku")
                    ' price is the row's own Harga, discounted for BJR rows. The per-class prices
                    ' in the prices list are looked up separately below.
                    Inven.price = sqlRunner.RunnerDataSet.Tables(0).Rows(i)("Harga")
                    Inven.tripcode = sqlRunner.RunnerDataSet.Tables(0).Rows(i)("Tripcode")

                    'Exclude VesselID for Redbus
                    If Not appId Like "Red*" Then Inven.vessel_id = sqlRunner.RunnerDataSet.Tables(0).Rows(i)("KodeTipeBus")

                    'Eksekusi Query Harga dan Kursi untuk Masing-masing Service

                    'Kusus untuk SLEEPER EXE-36
                    If sqlRunner.RunnerDataSet.Tables(0).Rows(i)("KodeTipeBus") = "EDD-36" Then

                        'Child REGULER-----------
                        Dim LstPrice As List(Of Prices) = New List(Of Prices)

                        ' The EDD-36 layout is built by hand. Rows 3 to 7 have seats A to D (20
                        ' seats) and rows 8 to 11 have seats A and B (8 seats), giving 28 REGULER
                        ' seats. Adding the 6 EXECUTIVE and 2 SLEEPER seats below gives 36.
                        Dim Seats_ As List(Of String) = New List(Of String)
                        Seats_.Add("3-A")
                        Seats_.Add("3-B")
                        Seats_.Add("3-C")
                        Seats_.Add("3-D")

                        Seats_.Add("4-A")
                        Seats_.Add("4-B")
                        Seats_.Add("4-C")
                        Seats_.Add("4-D")

                        Seats_.Add("5-A")
                        Seats_.Add("5-B")
                        Seats_.Add("5-C")
                        Seats_.Add("5-D")

                        Seats_.Add("6-A")
                        Seats_.Add("6-B")
                        Seats_.Add("6-C")
                        Seats_.Add("6-D")

                        Seats_.Add("7-A")
                        Seats_.Add("7-B")
                        Seats_.Add("7-C")
                        Seats_.Add("7-D")

                        Seats_.Add("8-A")
                        Seats_.Add("8-B")

                        Seats_.Add("9-A")
                        Seats_.Add("9-B")

                        Seats_.Add("10-A")
                        Seats_.Add("10-B")

                        Seats_.Add("11-A")
                        Seats_.Add("11-B")

                        ' Every class price is sent in IDR with decimal_point 0. The value is set
                        ' only if a matching price row exists.
                        Dim Price_Reg As PriceType = New PriceType
                        Price_Reg.currency = "IDR"
                        Price_Reg.decimal_point = 0

                        ' The filter matches trip, seat class, bus type, pickup and destination.
                        ' The price is read from ProcessPrices_.Row right after a hit. On a miss,
                        ' value stays unset, but the class and its seats are still listed.
                        If ProcessPrices_.GetDataFilter(String.Format("KodePerjalanan='{0}' and TipeBangku='{1}' and KodeTipeBus='{2}' and KodePickup='{3}' and KodeDestinasi='{4}'",
                                                       sqlRunner.RunnerDataSet.Tables(0).Rows(i)("KodePerjalanan"), "REGULER", KodeTipeBus, KodePickup, KodeDestinasi)).IsHasResult = True Then
                            'Convert ke String terlebih dahulu baru ke Double...
                            'Jika langsung Convert ke Double maka diputuskan dalam bilangan bulat
                            Price_Reg.value = Convert.ToDouble(ProcessPrices_.Row.Harga.Value).ToString
                        End If

                        Dim Prc_Regular As Prices = New Prices
                        Prc_Regular.seats = Seats_
                        Prc_Regular.price = Price_Reg
                        Prc_Regular.seat_class = "REGULER"
                        LstPrice.Add(Prc_Regular)

                        'Child EXECUTIVE-----------

                        Dim Price_Exe As PriceType = New PriceType
                        Price_Exe.currency = "IDR"
                        Price_Exe.decimal_point = 0

                        If ProcessPrices_.GetDataFilter(String.Format("KodePerjalanan='{0}' and TipeBangku='{1}' and KodeTipeBus='{2}' and KodePickup='{3}' and KodeDestinasi='{4}'",
                              sqlRunner.RunnerDataSet.Tables(0).Rows(i)("KodePerjalanan"), "EXECUTIVE", KodeTipeBus, KodePickup, KodeDestinasi)).IsHasResult = True Then
                            ' Same lookup as REGULER, with EXECUTIVE as the seat type.
                            Price_Exe.value = Convert.ToDouble(ProcessPrices_.Row.Harga.Value).ToString
                        End If

                        ' A new list is used instead of clearing the old one. Prc_Regular.seats
                        ' still refers to the first list, and Clear would empty it.
                        Seats_ = New List(Of String)
                        Seats_.Add("1-A")
                        Seats_.Add("1-B")

                        Seats_.Add("2-A")
                        Seats_.Add("2-B")

                        Seats_.Add("SE-A")
                        Seats_.Add("SE-B")

                        Dim Prc_Executive As Prices = New Prices
                        Prc_Executive.seats = Seats_
                        Prc_Executive.price = Price_Exe
                        Prc_Executive.seat_class = "EXECUTIVE"
                        LstPrice.Add(Prc_Executive)

                        'Child SLEEPER
                        Dim Price_Slp As PriceType = New PriceType
                        Price_Slp.currency = "IDR"
                        Price_Slp.decimal_point = 0

                        If ProcessPrices_.GetDataFilter(String.Format("KodePerjalanan='{0}' and TipeBangku='{1}' and KodeTipeBus='{2}' and KodePickup='{3}' and KodeDestinasi='{4}'",
                              sqlRunner.RunnerDataSet.Tables(0).Rows(i)("KodePerjalanan"), "SLEEPER", KodeTipeBus, KodePickup, KodeDestinasi)).IsHasResult = True Then
                            ' Same lookup with SLEEPER as the seat type.
                            Price_Slp.value = Convert.ToDouble(ProcessPrices_.Row.Harga.Value).ToString
                        End If

                        ' A fresh list again, so the EXECUTIVE entry keeps its six seats.
                        Seats_ = New List(Of String)
                        Seats_.Add("SL-A")
                        Seats_.Add("SL-B")

                        Dim Prc_Sleeper As Prices = New Prices
                        Prc_Sleeper.seats = Seats_
                        Prc_Sleeper.price = Price_Slp
                        Prc_Sleeper.seat_class = "SLEEPER"
                        LstPrice.Add(Prc_Sleeper)

                        ' For EDD-36 the classes always come in the order REGULER, EXECUTIVE,
                        ' SLEEPER.
                        Inven.prices = LstPrice
                    Else

                        ' The other bus types reuse these three variables. ESC-26 re-creates them
                        ' between its two classes.
                        Dim LstPrice As List(Of Prices) = New List(Of Prices)

                        Dim Price_ As PriceType = New PriceType
                        Dim Seats_ As List(Of String) = New List(Of String)

                        Dim Prc_Reg As Prices = New Prices
                        'Kusus untuk SLEEPER EXE-26 Karena Memiliki Dua Class REGULER dan SLEEPER
                        If sqlRunner.RunnerDataSet.Tables(0).Rows(i)("KodeTipeBus") = "ESC-26" Then
                            'Regular--------------------------------------------------
                            Price_.currency = "IDR"
                            Price_.decimal_point = 0
                            'cek Harga
                            If ProcessPrices_.GetDataFilter(String.Format("KodePerjalanan='{0}' and TipeBangku='{1}' and KodeTipeBus='{2}' and KodePickup='{3}' and KodeDestinasi='{4}'",
                                                                       sqlRunner.RunnerDataSet.Tables(0).Rows(i)("KodePerjalanan"), "REGULER", KodeTipeBus, KodePickup, KodeDestinasi)).IsHasResult = True Then
                                Price_.value = Convert.ToDouble(ProcessPrices_.Row.Harga.Value).ToString
                            End If

                            ' ESC-26 seats are plain numbers: 1 to 9 are REGULER (9 seats) and 10
                            ' to 26 are SLEEPER (17 seats), 26 in all.
                            For m = 1 To 9
                                Seats_.Add(m.ToString)
                            Next

                            Prc_Reg.seats = Seats_
                            Prc_Reg.price = Price_
                            Prc_Reg.seat_class = "REGULER"
                            LstPrice.Add(Prc_Reg)

                            'EXE-26 CODE SLEEPER 10 S/D 26
                            Price_ = New PriceType
                            ' Price_ was replaced by a fresh PriceType just above, so the REGULER
                            ' entry keeps its own price. Changing the old object would alter both
                            ' entries.
                            Price_.currency = "IDR"
                            Price_.decimal_point = 0
                            'cek Harga
                            If ProcessPrices_.GetDataFilter(String.Format("KodePerjalanan='{0}' and TipeBangku='{1}' and KodeTipeBus='{2}' and KodePickup='{3}' and KodeDestinasi='{4}'",
                                                                       sqlRunner.RunnerDataSet.Tables(0).Rows(i)("KodePerjalanan"), "SLEEPER", KodeTipeBus, KodePickup, KodeDestinasi)).IsHasResult = True Then
                                Price_.value = Convert.ToDouble(ProcessPrices_.Row.Harga.Value).ToString
                            End If

                            Seats_ = New List(Of String)
                            For m = 10 To 26
                                Seats_.Add(m.ToString)
                            Next

                            ' Prc_Reg is also re-created for the same reason; LstPrice already
                            ' holds the REGULER instance.
                            Prc_Reg = New Prices
                            Prc_Reg.seats = Seats_
                            Prc_Reg.price = Price_
                            Prc_Reg.seat_class = "SLEEPER"
                            LstPrice.Add(Prc_Reg)

                            Inven.prices = LstPrice

                        Else

                            Dim SeatCount As Integer = 0
                            Dim MaxSeat As Integer = 0
                            ' Any bus type other than EDD-36, ESC-26 and EXE-20 becomes a single
                            ' REGULER class covering seats numbered from 1 up to
                            ' KapasitasPenumpang.
                            If sqlRunner.RunnerDataSet.Tables(0).Rows(i)("KodeTipeBus") <> "EXE-20" Then
                                Price_.currency = "IDR"
                                Price_.decimal_point = 0
                                'cek Harga
                                If ProcessPrices_.GetDataFilter(String.Format("KodePerjalanan='{0}' and TipeBangku='{1}' and KodeTipeBus='{2}' and KodePickup='{3}' and KodeDestinasi='{4}'",
                                                                           sqlRunner.RunnerDataSet.Tables(0).Rows(i)("KodePerjalanan"), "REGULER", KodeTipeBus, KodePickup, KodeDestinasi)).IsHasResult = True Then
                                    Price_.value = Convert.ToDouble(ProcessPrices_.Row.Harga.Value).ToString
                                End If

                                ' MaxSeat is the last zero-based index. For example, capacity 40
                                ' gives MaxSeat 39 and seats "1" to "40". Capacity 0 gives -1, so
                                ' the loop is skipped and the seat list is empty.
                                MaxSeat = sqlRunner.RunnerDataSet.Tables(0).Rows(i)("KapasitasPenumpang") - 1

                                For SeatCount = 0 To MaxSeat
                                    Seats_.Add((SeatCount + 1).ToString)
                                Next
                                Prc_Reg.seats = Seats_
                                Prc_Reg.price = Price_
                                Prc_Reg.seat_class = "REGULER"
                                LstPrice.Add(Prc_Reg)
                                Inven.prices = LstPrice

                            Else
                                'Jika Tipe Bus EXE 20 bahwa Untuk SEAT EXECUTIVE menggunakan Kode A dan B
                                Price_.currency = "IDR"
                                Price_.decimal_point = 0
                                'cek Harga
                                If ProcessPrices_.GetDataFilter(String.Format("KodePerjalanan='{0}' and TipeBangku='{1}' and KodeTipeBus='{2}' and KodePickup='{3}' and KodeDestinasi='{4}'",
                                                                           sqlRunner.RunnerDataSet.Tables(0).Rows(i)("KodePerjalanan"), "SLEEPER", KodeTipeBus, KodePickup, KodeDestinasi)).IsHasResult = True Then
                                    ' EXE-20 is priced with the SLEEPER seat type and listed as
                                    ' one SLEEPER class that covers every seat.
                                    Price_.value = Convert.ToDouble(ProcessPrices_.Row.Harga.Value).ToString
                                End If

                                ' Seat labels come from GetNoBangkuBus, called once for each
                                ' number from 1 to KapasitasPenumpang with "EXE-20" and True as
                                ' fixed arguments. For example, capacity 20 gives 20 calls with
                                ' "1" to "20".
                                MaxSeat = sqlRunner.RunnerDataSet.Tables(0).Rows(i)("KapasitasPenumpang") - 1
                                For SeatCount = 0 To MaxSeat
                                    'Masukan Kode Tempat Duduk
                                    Seats_.Add(GetNoBangkuBus("EXE-20", CStr(SeatCount + 1), True))

                                Next

                                Prc_Reg.seats = Seats_
                                Prc_Reg.price = Price_
                                Prc_Reg.seat_class = "SLEEPER"
                                LstPrice.Add(Prc_Reg)
                                Inven.prices = LstPrice

                            End If

                        End If


                    End If

                    ' Exactly one Inventories entry is added per result row, whichever pricing
                    ' branch ran.
                    LstInv_.Add(Inven)
                Next

                ' Failure codes depend on appId: 1001 for the appId mapped to TRA0000, and 404 for
                ' those matching Red* or Tux*. For any other appId, status_code stays at the 0 set
                ' earlier.
                If sqlRunner.RunnerDataSet.Tables(0).Rows.Count < 1 Then
                    StatusSearch_.status = "FAILED"
                    If appId = "Traveloka" Then StatusSearch_.status_code = "1001"
                    If appId Like "Red*" Or appId Like "Tux*" Then StatusSearch_.status_code = "404"
                End If

                ' As in the other endpoints, inventories is attached only when the query
                ' succeeded, even if the list is empty.
                StatusSearch_.inventories = LstInv_
            End If

        End If


        ' Returned on every path, including a failed key, in which case none of its fields were
        ' assigned.
        Return StatusSearch_
    End Function


End Class
