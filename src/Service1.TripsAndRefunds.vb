' Serves the partner-facing lookup and cancellation operations of the service. Each public
' operation reads the X-API-Key header and checks it through CheckAuthenticationPassed before
' touching data. It then fills a response object whose status and status_code fields report the
' outcome. vessel_list, course and routes build SQL text, run it through SqlRunnerEngine and copy
' rows from the first result table into lists of response items; course and routes first turn a
' TripCode into a route code with the same schedule query. cancellation validates a ticket, prices
' a cancellation charge from hours left before departure and configured thresholds, writes a
' refund row, then marks the ticket cancelled and may notify an external gate. The DataContract
' classes at the end are response shapes whose Order values fix member order when serialized.
Imports System.ServiceModel.Web

Partial Public Class Service1
    Implements IFenleRenService

    ''' <summary>
    ''' Doubles every single quote so the value can sit inside a quoted SQL literal, for example
    ''' O'Brien becomes O''Brien. Nothing becomes an empty string, so a missing header or parameter
    ''' does not throw here.
    ''' </summary>
    Private Shared Function SqlEscape(value As String) As String
        Return If(value, "").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Looks up the first Security_ApiKey row whose ApiKey equals the given key. On a match it
    ''' copies that row's RouteId and Note into the caller's ByRef variables; on no match it returns
    ''' False and leaves them as they were. vessel_list uses the returned RouteId to narrow its
    ''' results.
    ''' </summary>
    Private Function CheckAuthenticationPassed(ApiKey As String, ByRef RouteId As String, Optional ByRef Note As String = "") As Boolean
        Dim Keys As New Security_ApiKey(Common.ConnectionString)
        If Keys.GetDataFilterTopN(String.Format("ApiKey = '{0}'", SqlEscape(ApiKey)), 1).IsHasResult = True Then
            RouteId = Keys.Row.RouteId
            Note = Keys.Row.Note
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Lists the distinct bus types that have at least one open, OpenAPI-enabled schedule. When the
    ''' key is rejected, the StatusVessel is returned with no status set.
    ''' </summary>
    Public Function vessel_list() As StatusVessel Implements IFenleRenService.vessel_list
        ' Membaca header X-API-KEY yang ada pada request
        Dim ApiKey As String = WebOperationContext.Current.IncomingRequest.Headers.Get("X-API-Key")
        Dim RouteId As String = ""
        Dim Note As String = ""
        Dim result As New StatusVessel
        Dim listvessels As New List(Of Vessels)
        ' Cek API Key 
        If CheckAuthenticationPassed(ApiKey, RouteId, Note) Then
            result.status = "SUCCESS"
            result.status_code = "0"
            Dim SqlScript As String = ""
            ' RouteId from the key narrows the schedules: GM keeps KodePerjalanan values starting
            ' BS, JR keeps those starting BJR, and any other value adds no filter.
            ' KapasitasPenumpang is the last two characters of KodeTipeBus, so a bus type code
            ' ending in 40 reports a capacity of 40.
            SqlScript = "SELECT DISTINCT R.KodeTipeBus, RIGHT(R.KodeTipeBus,2) KapasitasPenumpang, NamaTipeBus " +
                    "FROM Process_Jadwal J " +
                    "INNER JOIN Administration_RuteLayanan R ON R.KodeRute=J.KodeRute " +
                    "INNER JOIN Administration_BusType T ON T.KodeTipeBus=R.KodeTipeBus " +
                    "WHERE J.OpenAPI='Yes' AND J.Status='Open' " & IIf(RouteId = "GM", "And KodePerjalanan LIKE 'BS%'", IIf(RouteId = "JR", "And KodePerjalanan LIKE 'BJR%'", ""))

            ' Only Tables(0) of the runner's RunnerDataSet is read after each SelectScript.
            Dim runner As New SqlRunnerEngine(Common.ConnectionString)
            If runner.SelectScript(SqlScript).Result = RESULTTYPE.SUCCESS Then

                For i As Integer = 0 To runner.RunnerDataSet.Tables(0).Rows.Count - 1
                    Dim vessel As New Vessels
                    vessel.vessel_id = runner.RunnerDataSet.Tables(0).Rows(i)("KodeTipeBus")
                    vessel.seat_capacity = runner.RunnerDataSet.Tables(0).Rows(i)("KapasitasPenumpang")
                    vessel.type = runner.RunnerDataSet.Tables(0).Rows(i)("NamaTipeBus")
                    listvessels.Add(vessel)
                Next
                ' An empty result still returns an empty vessels list, but flips the status to
                ' FAILED with code 1.
                If runner.RunnerDataSet.Tables(0).Rows.Count < 1 Then
                    result.status = "FAILED"
                    result.status_code = "1"
                End If

                result.vessels = listvessels

            End If
        End If
        Return result

    End Function
    ''' <summary>
    ''' Returns the ordered stops of the route behind TripCode, with pickup points first and
    ''' drop-off points after them.
    ''' </summary>
    Public Function course(TripCode As String) As StatusCourse Implements IFenleRenService.course
        Dim ApiKey As String = WebOperationContext.Current.IncomingRequest.Headers.Get("X-API-Key")
        Dim RouteId As String = ""
        Dim Note As String = ""
        Dim result As New StatusCourse
        Dim listcourses As New List(Of Courses)
        ' Cek API Key 
        If CheckAuthenticationPassed(ApiKey, RouteId, Note) Then
            result.status = "SUCCESS"
            result.status_code = "0"
            Dim runner As New SqlRunnerEngine(Common.ConnectionString)
            Dim SqlScript As String = ""
            Dim KodeRute As String = ""
            ' Resolves TripCode to a route, considering only open, OpenAPI-enabled schedules whose
            ' KodePerjalanan starts with BS, whatever the caller's RouteId. If several routes
            ' match, only the first row is used. No match or a failed query ends the call with
            ' FAILED, code 1003 and an empty list.
            SqlScript = $"SELECT DISTINCT KodeRute FROM Process_Jadwal WHERE Tripcode = '{SqlEscape(TripCode)}' AND OpenAPI='Yes' AND Status='Open' AND KodePerjalanan LIKE 'BS%'"
            If runner.SelectScript(SqlScript).Result = RESULTTYPE.SUCCESS AndAlso
               runner.RunnerDataSet.Tables(0).Rows.Count > 0 Then
                KodeRute = runner.RunnerDataSet.Tables(0).Rows(0)("KodeRute")
            Else
                result.status = "FAILED"
                result.status_code = "1003"
                result.course = listcourses
                Return result
            End If

            ' The UNION tags pickups as RouteType A and destinations as RouteType B, and ordering
            ' by RouteType then NoUrutan puts every pickup before every destination. Destination
            ' rows report WaktuSampai under DepartureTime. DayOff is 1 when the stop's NextDay is
            ' Yes. Points are matched to cities by name, so a point with no equal NamaKota is
            ' dropped by the inner join, and UNION removes duplicate rows.
            SqlScript = $"SELECT PC.KodeKota PointCode, PP.PickupPoint PointName, RP.WaktuBerangkat DepartureTime, CASE WHEN RP.NextDay = 'Yes' THEN 1 ELSE 0 END DayOff, NoUrutan, 'A' [RouteType] " +
                    "FROM Process_Rute JD " +
                    "INNER JOIN Administration_RuteLayanan_Pickup LP ON LP.KodeRute=JD.KodeRute AND OpenAPI='Yes' " +
                    "INNER JOIN Process_RutePickup RP ON RP.KodePickup=LP.KodePickup And RP.KodeJadwalRute=JD.KodeJadwalRute " +
                    "INNER JOIN Administration_PickupPoint PP ON PP.KodePickup=RP.KodePickup " +
                    "INNER JOIN Administration_City PC ON PC.NamaKota=PP.PickupPoint " +
                    $"WHERE JD.KodeRute='{KodeRute}' " +
                    "UNION " +
                    "SELECT DC.KodeKota PointCode, DP.DestinationPoint PointName, RD.WaktuSampai DepartureTime, CASE WHEN RD.NextDay = 'Yes' THEN 1 ELSE 0 END DayOff, NoUrutan, 'B' [RouteType] " +
                    "FROM Process_Rute JD " +
                    "INNER JOIN Administration_RuteLayanan_Destination LD ON LD.KodeRute=JD.KodeRute AND OpenAPI='Yes' " +
                    "INNER JOIN Process_RuteDestination RD ON RD.KodeDestinasi=LD.KodeDestinasi And RD.KodeJadwalRute=JD.KodeJadwalRute " +
                    "INNER JOIN Administration_DestinationPoint DP ON DP.KodeDestinasi=RD.KodeDestinasi " +
                    "INNER JOIN Administration_City DC ON DC.NamaKota=DP.DestinationPoint " +
                    $"WHERE JD.KodeRute='{KodeRute}' " +
                    "ORDER BY RouteType, NoUrutan"
            ' The runner is reused, and its RunnerDataSet is read again after this second query.
            If runner.SelectScript(SqlScript).Result = RESULTTYPE.SUCCESS Then
                ' sequence is renumbered from 1 across both halves instead of taking NoUrutan,
                ' which restarts per half. With three pickups and two destinations, the
                ' destinations get sequence 4 and 5.
                Dim noUrutan = 1
                For i As Integer = 0 To runner.RunnerDataSet.Tables(0).Rows.Count - 1
                    Dim courseItem As New Courses
                    courseItem.sequence = noUrutan
                    courseItem.point_id = runner.RunnerDataSet.Tables(0).Rows(i)("PointCode")
                    courseItem.point_name = runner.RunnerDataSet.Tables(0).Rows(i)("PointName")
                    courseItem.departure_hour = runner.RunnerDataSet.Tables(0).Rows(i)("DepartureTime")
                    ' The time zone label is a fixed string, not read from the data.
                    courseItem.departure_time_zone = "UTC+7"
                    courseItem.days_offset = runner.RunnerDataSet.Tables(0).Rows(i)("DayOff")
                    listcourses.Add(courseItem)
                    noUrutan += 1
                Next
                ' Unlike vessel_list and routes, an empty stop list keeps status SUCCESS.
                result.course = listcourses
            End If
        End If
        Return result
    End Function
    ''' <summary>
    ''' Returns each pickup and drop-off pairing offered on the route behind TripCode.
    ''' </summary>
    Public Function routes(TripCode As String) As StatusRoutes Implements IFenleRenService.routes
        Dim ApiKey As String = WebOperationContext.Current.IncomingRequest.Headers.Get("X-API-Key")
        Dim RouteId As String = ""
        Dim Note As String = ""
        Dim result As New StatusRoutes
        Dim listroutes As New List(Of Routes)
        ' Cek API Key 
        If CheckAuthenticationPassed(ApiKey, RouteId, Note) Then
            result.status = "SUCCESS"
            result.status_code = "0"
            Dim runner As New SqlRunnerEngine(Common.ConnectionString)
            Dim SqlScript As String = ""
            Dim KodeRute As String = ""
            ' Same trip-to-route resolution as course, with the same 1003 failure when no open BS
            ' schedule matches.
            SqlScript = $"SELECT DISTINCT KodeRute FROM Process_Jadwal WHERE Tripcode = '{SqlEscape(TripCode)}' AND OpenAPI='Yes' AND Status='Open' AND KodePerjalanan LIKE 'BS%'"
            If runner.SelectScript(SqlScript).Result = RESULTTYPE.SUCCESS AndAlso
               runner.RunnerDataSet.Tables(0).Rows.Count > 0 Then
                KodeRute = runner.RunnerDataSet.Tables(0).Rows(0)("KodeRute")
            Else
                result.status = "FAILED"
                result.status_code = "1003"
                result.routes = listroutes
                Return result
            End If

            ' Joining the route's open pickups and open destinations with no condition between
            ' them yields every pickup-destination pair, so two pickups and three destinations
            ' give six rows. Point ids are the KodeKota of the city whose NamaKota equals the
            ' point's name, so points without such a city drop out. Rows are ordered by pickup
            ' NoUrutan only, so destinations under one pickup have no fixed order.
            SqlScript = $"SELECT DISTINCT R.Origin [From], OC.NamaKota [FromCity], R.Destination [To], DC.NamaKota [ToCity] " +
                    ", PPC.KodeKota Origin, PP.PickupPoint OriginCity, DPC.KodeKota Destination, DP.DestinationPoint DestinationCity, P.NoUrutan " +
                    "FROM Administration_RuteLayanan R " +
                    "INNER JOIN Administration_RuteLayanan_Pickup P ON P.KodeRute = R.KodeRute AND P.OpenAPI='Yes' " +
                    "INNER JOIN Administration_RuteLayanan_Destination D ON D.KodeRute = R.KodeRute AND D.OpenAPI='Yes' " +
                    "INNER JOIN Administration_PickupPoint PP ON PP.KodePickup = P.KodePickup " +
                    "INNER JOIN Administration_DestinationPoint DP ON DP.KodeDestinasi = D.KodeDestinasi " +
                    "INNER JOIN Administration_City OC ON OC.KodeKota=R.Origin " +
                    "INNER JOIN Administration_City DC ON DC.KodeKota=R.Destination " +
                    "INNER JOIN Administration_City PPC ON PPC.NamaKota=PP.PickupPoint " +
                    "INNER JOIN Administration_City DPC ON DPC.NamaKota=DP.DestinationPoint " +
                    $"WHERE R.KodeRute='{KodeRute}' " +
                    "ORDER BY P.NoUrutan "
            If runner.SelectScript(SqlScript).Result = RESULTTYPE.SUCCESS Then
                For i As Integer = 0 To runner.RunnerDataSet.Tables(0).Rows.Count - 1
                    Dim route As New Routes
                    route.pickup_point_id = runner.RunnerDataSet.Tables(0).Rows(i)("Origin")
                    route.pickup_point_name = runner.RunnerDataSet.Tables(0).Rows(i)("OriginCity")
                    route.dropoff_point_id = runner.RunnerDataSet.Tables(0).Rows(i)("Destination")
                    route.dropoff_point_name = runner.RunnerDataSet.Tables(0).Rows(i)("DestinationCity")
                    listroutes.Add(route)
                Next
                ' No pairs gives FAILED with code 1 and an empty routes list.
                If runner.RunnerDataSet.Tables(0).Rows.Count < 1 Then
                    result.status = "FAILED"
                    result.status_code = "1"
                End If
                result.routes = listroutes
            End If
        End If
        Return result
    End Function


    ''' <summary>
    ''' Returns the KodeBangku stored for a bus type, or CommonCode._StringKosong when the type has
    ''' no Helper_KodeBangkuBus row.
    ''' </summary>
    Public Function GetKodeBangkuBus(KodeTipeBus As String) As String

        Dim Result As String = CommonCode._StringKosong

        Dim KodeBangku As New Helper_KodeBangkuBus(Common.ConnectionString)
        If KodeBangku.GetDataByKey(KodeTipeBus).IsHasResult Then
            Result = KodeBangku.Row.KodeBangku
        End If

        Return Result

    End Function

    ''' <summary>
    ''' With IdSeatIsNoUrut True it maps a seat's NoUrut to its NoBangku, and with IdSeatIsNoUrut
    ''' False it maps a NoBangku to its NoUrut. Both lookups are within one bus type. CommonCode._StringKosong is
    ''' returned when nothing matches.
    ''' </summary>
    Public Function GetNoBangkuBus(KodeTipeBus As String, IdSeat As String, IdSeatIsNoUrut As Boolean) As String

        Dim Result As String = CommonCode._StringKosong
        Dim BangkuBus As New Helper_NoBangkuBus(Common.ConnectionString)

        Dim filterBangku As String = ""

        If IdSeatIsNoUrut Then
            filterBangku = $"NoUrut='{SqlEscape(IdSeat)}'"
        Else
            filterBangku = $"NoBangku='{SqlEscape(IdSeat)}'"
        End If
        ' The bus type is part of every filter built here, so the same seat value on another bus
        ' type does not match.
        If BangkuBus.GetDataFilter($"KodeTipeBus='{SqlEscape(KodeTipeBus)}' And {filterBangku}").IsHasResult Then
            If IdSeatIsNoUrut Then
                Result = BangkuBus.Row.NoBangku
            Else
                Result = BangkuBus.Row.NoUrut
            End If

        End If

        Return Result

    End Function

    ''' <summary>
    ''' Cancels a ticket by booking id and records a refund whose cancellation charge depends on
    ''' hours remaining before departure. A missing ticket or schedule reports 404. Refusals and
    ''' write or runtime errors report 500.
    ''' </summary>
    Public Function cancellation(input_ As TicketParam) As TicketRefundResponse Implements IFenleRenService.cancellation
        Dim ApiKey As String = WebOperationContext.Current.IncomingRequest.Headers.Get("X-API-Key")
        Dim RouteId As String = ""
        Dim Note As String = ""
        Dim result As New TicketRefundResponse
        ' Cek API Key 
        If CheckAuthenticationPassed(ApiKey, RouteId, Note) Then

            Try
                Dim Tiket As New Process_Tiket(Common.ConnectionString)

                Dim Refund As New Process_Refund(Common.ConnectionString)
                Dim Config As New Security_AppConfig(Common.ConnectionString)
                ' Eligible tickets have this booking id, the fixed agent code RDB0000, a non-null
                ' booking id, and a BookingStatus other than BOOKED or CANCELLED; a null status
                ' counts as neither. Anything else ends in 404 NOT_FOUND.
                If Tiket.GetDataFilter($"BookingId='{SqlEscape(input_.booking_id)}' And KodeAgen='RDB0000' and BookingId is not null and isnull(BookingStatus,'') not in ('BOOKED','CANCELLED')").IsHasResult Then

                    If Tiket.Row.BookingStatus = "CANCELLED" Then
                        result.status = "FAILED"
                        result.status_code = "500"
                        result.result = "ALREADY_CANCELLED"
                        Return result
                    ElseIf Tiket.Row.BookingStatus = "BOOKED" Then
                        result.status = "FAILED"
                        result.status_code = "500"
                        result.result = "ALREADY_BOOKED"
                        Return result
                    Else
                        ' A ticket already scanned for departure is refused with 500 before
                        ' anything is written.
                        If Tiket.Row.ScanTiket = EYesNo.Yes Then
                            result.status = "FAILED"
                            result.status_code = "500"
                            result.result = "Tiket sudah di-scan keberangkatan. Tidak bisa di-refund."
                            Return result
                        End If

                    End If

                    Dim Jadwal As New View_Jadwal(Common.ConnectionString)
                    Dim Rute As New Administration_RuteLayanan(Common.ConnectionString)
                    Dim City As New Administration_City(Common.ConnectionString)

                    Dim KodeTipeBus As String = ""
                    Dim WaktuKeberangkatan As DateTime
                    ' The schedule is found by the ticket's KodePerjalanan, and a missing schedule
                    ' returns 404 before any write.
                    If Jadwal.GetDataFilter($"KodePerjalanan='{Tiket.Row.KodePerjalanan}'").IsHasResult Then
                        ' Both dates become yyyyMMdd integers, so the comparison is by calendar
                        ' day only. A departure earlier today still passes, and only a departure
                        ' on a past day is refused as expired.
                        Dim CurrentDateInt As Integer = CInt(DateTime.Now.ToString("yyyyMMdd"))

                        Dim JadwalKeberangkatanInt As Integer = CInt(Jadwal.Row.WaktuKeberangkatan.Value.ToString("yyyyMMdd"))

                        WaktuKeberangkatan = Jadwal.Row.WaktuKeberangkatan.Value

                        If CurrentDateInt > JadwalKeberangkatanInt Then
                            result.status = "FAILED"
                            result.status_code = "500"
                            result.result = "Jadwal Keberangkatan sudah Expired. Tidak bisa melakukan refund."
                            Return result
                        End If
                        If Rute.GetDataByKey(Jadwal.Row.KodeRute).IsHasResult Then
                            KodeTipeBus = Rute.Row.KodeTipeBus
                        End If
                    Else
                        result.status = "FAILED"
                        result.status_code = "404"
                        result.result = "Jadwal Keberangkatan tidak ditemukan"
                        Return result
                    End If

                    ' Each threshold and percentage stays 0 when its config key is absent. A
                    ' config value that does not convert to a number throws, and the outer Catch
                    ' reports it as 500.
                    Dim RefundParameterTime_1 As Long = 0
                    Dim RefundParameterTime_2_min As Long = 0
                    Dim RefundParameterTime_2_maks As Long = 0
                    Dim RefundParameterTime_3 As Long = 0
                    Dim RefundParameterPercentage_1 As Double = 0
                    Dim RefundParameterPercentage_2 As Double = 0
                    Dim RefundParameterPercentage_3 As Double = 0

                    If Config.GetDataFilter($"ConfigKey='RedBus_RefundParameterTime_1'").IsHasResult Then
                        RefundParameterTime_1 = Config.Row.ConfigValue
                    End If
                    ' Time_2 is stored as a min-max pair such as 24-72 and split on the hyphen
                    ' into its two bounds. A value without a hyphen throws when index 1 is read.
                    If Config.GetDataFilter($"ConfigKey='RedBus_RefundParameterTime_2'").IsHasResult Then
                        RefundParameterTime_2_min = Convert.ToInt64(Config.Row.ConfigValue.Split("-"c)(0))
                    End If
                    If Config.GetDataFilter($"ConfigKey='RedBus_RefundParameterTime_2'").IsHasResult Then
                        RefundParameterTime_2_maks = Convert.ToInt64(Config.Row.ConfigValue.Split("-"c)(1))
                    End If
                    If Config.GetDataFilter($"ConfigKey='RedBus_RefundParameterTime_3'").IsHasResult Then
                        RefundParameterTime_3 = Config.Row.ConfigValue
                    End If
                    If Config.GetDataFilter($"ConfigKey='RedBus_RefundParameterPercentage_1'").IsHasResult Then
                        RefundParameterPercentage_1 = Config.Row.ConfigValue
                    End If
                    If Config.GetDataFilter($"ConfigKey='RedBus_RefundParameterPercentage_2'").IsHasResult Then
                        RefundParameterPercentage_2 = Config.Row.ConfigValue
                    End If
                    If Config.GetDataFilter($"ConfigKey='RedBus_RefundParameterPercentage_3'").IsHasResult Then
                        RefundParameterPercentage_3 = Config.Row.ConfigValue
                    End If

                    Dim currentDate As DateTime = DateTime.Now
                    ' Hours from now until departure, as a whole number; it is negative once
                    ' departure has passed.
                    Dim jamSelisih As Long = DateDiff(DateInterval.Hour, currentDate, WaktuKeberangkatan)

                    Dim RefundPercentage As Double = 0
                    ' The first matching branch wins: below Time_1 uses Percentage_1, inside
                    ' Time_2's inclusive bounds uses Percentage_2, and above Time_3 uses
                    ' Percentage_3. An hour count in none of these leaves 0. With Time_1 24,
                    ' Time_2 24-72 and Time_3 72, 10 hours picks Percentage_1, both 48 and 72 pick
                    ' Percentage_2, and 100 picks Percentage_3.
                    If jamSelisih < RefundParameterTime_1 Then
                        RefundPercentage = RefundParameterPercentage_1
                    ElseIf jamSelisih >= RefundParameterTime_2_min And jamSelisih <= RefundParameterTime_2_maks Then
                        RefundPercentage = RefundParameterPercentage_2
                    ElseIf jamSelisih > RefundParameterTime_3 Then
                        RefundPercentage = RefundParameterPercentage_3
                    End If

                    Dim Harga As Double = Convert.ToDouble(Tiket.Row.Harga.Value)
                    ' The percentage applies to the ticket price, so 25 percent of 200000 gives a
                    ' charge of 50000. The refund row and the response carry this charge, not the
                    ' amount returned to the passenger.
                    Dim CancellationCharge As Double = RefundPercentage * Harga / 100

                    Dim BookingIdV As String = Tiket.Row.BookingId
                    Dim KodeTiketV As String = Tiket.Row.KodeTiket
                    Dim KodePerjalanan As String = Tiket.Row.KodePerjalanan
                    Dim NomorBangku As String = Tiket.Row.NomorBangku
                    Dim NamaPenumpang As String = Tiket.Row.NamaPenumpang
                    Dim NoHP As String = Tiket.Row.NoHP
                    Dim IdentityNo As String = Tiket.Row.IdentityNo
                    ' Departure date and time are formatted separately for the passenger record
                    ' sent to the gate.
                    Dim TanggalKeberangkatan As String = Jadwal.Row.WaktuKeberangkatan.Value.ToString("yyyy-MM-dd")
                    Dim WaktuKeberangkatanString As String = Jadwal.Row.WaktuKeberangkatan.Value.ToString("HH:mm:ss")

                    Dim KotaAsal As String = CommonCode._StringKosong
                    Dim KotaTiba As String = CommonCode._StringKosong
                    ' City names stay CommonCode._StringKosong when the route's Origin or
                    ' Destination code has no city row.
                    If City.GetDataByKey(Rute.Row.Origin).IsHasResult Then
                        KotaAsal = City.Row.NamaKota
                    End If
                    If City.GetDataByKey(Rute.Row.Destination).IsHasResult Then
                        KotaTiba = City.Row.NamaKota
                    End If
                    Dim KodePickup As String = Tiket.Row.KodePickup
                    Dim KodeDestinasi As String = Tiket.Row.KodeDestinasi
                    Dim KodeAgen As String = Tiket.Row.KodeAgen
                    Dim KodeRefund As String = ""
                    'Insert ke Tabel Refund
                    Dim BaseKodeRefund As String = $"RF{DateTime.Now.ToString("yyMM")}"

                    If Refund.GetDataFilterTopN($"[KodeRefund] LIKE '{BaseKodeRefund}%' ORDER BY [KodeRefund] DESC", 1).IsHasResult Then
                        KodeRefund = BaseKodeRefund + (CInt(Right(Refund.Row.KodeRefund, 4)) + 1).ToString.PadLeft(4, "0"c)
                    Else
                        KodeRefund = BaseKodeRefund + "0001"
                    End If

                    Dim exeRefund As ExecutionResult = Refund.Insert(KodeRefund,
                                                              KodePerjalanan,
                                                              NomorBangku,
                                                              NamaPenumpang,
                                                              NoHP,
                                                              Harga,
                                                              KodePickup,
                                                              KodeDestinasi,
                                                              KodeAgen,
                                                              CancellationCharge,
                                                              EYesNo.Yes,
                                                              "RDB0000",
                                                              Now,
                                                              "RDB0000",
                                                              Now,
                                                              Nothing,
                                                              Nothing)

                    ' The refund row is written before the ticket update. A failed update returns
                    ' 500 and leaves that row in place.
                    If exeRefund.Result = RESULTTYPE.SUCCESS Then
                        Dim Ticket As New Process_Tiket(Common.ConnectionString)
                        Dim UpdateTicket As ExecutionResult = Nothing
                        ' The ticket is matched by both booking id and ticket code. It is flagged
                        ' as refunded and CANCELLED, with modifier RDB0000 and the current time.
                        ' Its NomorBangku is overwritten with the ticket code, so the original
                        ' seat number survives in the local NomorBangku and in the refund row.
                        UpdateTicket = Ticket.UpdateFilter($"BookingId='{BookingIdV}' AND KodeTiket='{KodeTiketV}'",
                            $"Refund='{EYesNo.Yes}',MB='RDB0000',MO='{Now.ToString("yyyy-MM-dd HH:mm:ss")}',BookingStatus='CANCELLED', NomorBangku = '{KodeTiketV}'")

                        If UpdateTicket.Result = RESULTTYPE.SUCCESS Then

                            ' Passenger record for the external gate; gender and age are sent as
                            ' the fixed values - and 0.
                            Dim penumpang As New DipassPenumpang


                            penumpang.Pnr = KodeTiketV
                            penumpang.Nama = NamaPenumpang
                            penumpang.Nik = IdentityNo
                            penumpang.Jekel = "-"
                            penumpang.Phone = NoHP
                            penumpang.Umur = "0"
                            penumpang.KotaAsal = KotaAsal
                            penumpang.KotaTiba = KotaTiba
                            penumpang.WaktuAsal = TanggalKeberangkatan
                            penumpang.Jam = WaktuKeberangkatanString
                            penumpang.Kursi = NomorBangku
                            ' The gate is notified only when that config key's value equals
                            ' EYesNo.Yes. Any exception from the call is discarded, so the
                            ' cancellation reports success whether or not the gate accepted it.
                            If Config.GetDataByKey("Use DIPASS Gate").IsHasResult AndAlso
        Config.Row.ConfigValue = EYesNo.Yes Then
                                Try
                                    DipassApi.PostDipassRefund(penumpang.Pnr, penumpang.Nik, penumpang.Nama, penumpang.Jekel, penumpang.Phone, penumpang.WaktuAsal, penumpang.Jam, penumpang.Kursi, penumpang.KotaAsal, penumpang.KotaTiba, penumpang.Umur)
                                Catch ex As Exception
                                End Try
                            End If
                            ' cancelledPNR echoes the booking id, and cancellationCharges is the
                            ' computed charge.
                            result.status = "SUCCESS"
                            result.status_code = "0"
                            result.cancelledPNR = BookingIdV
                            result.cancellationCharges = CancellationCharge
                            result.result = "CANCELLED"
                        Else
                            result.status = "FAILED"
                            result.status_code = "500"
                            result.result = $"Update Refund Status {UpdateTicket.MessageException}."
                        End If
                    Else
                        result.status = "FAILED"
                        result.status_code = "500"
                        result.result = $"Save Ticket Refund {exeRefund.MessageException}."
                    End If
                Else
                    result.status = "FAILED"
                    result.status_code = "404"
                    result.result = "NOT_FOUND"
                End If
            Catch ex As Exception
                result.status = "FAILED"
                result.status_code = "500"
                result.result = $"Error : {ex.Message}."

            End Try

        End If
        Return result
    End Function


End Class

''' <summary>
''' Response wrapper for a list of points, serialized in the order status, status_code, points.
''' </summary>
<System.Runtime.Serialization.DataContract()>
Public Class StatusPoints
    Private _status As String
    <System.Runtime.Serialization.DataMember(Order:=0)>
    Public Property status() As String
        Get
            Return _status
        End Get
        Set(value As String)
            _status = value
        End Set
    End Property
    Private _status_code As String
    <System.Runtime.Serialization.DataMember(Order:=1)>
    Public Property status_code() As String
        Get
            Return _status_code
        End Get
        Set(value As String)
            _status_code = value
        End Set
    End Property
    Private _points As List(Of Points)
    <System.Runtime.Serialization.DataMember(Order:=2)>
    Public Property points() As List(Of Points)
        Get
            Return _points
        End Get
        Set(value As List(Of Points))
            _points = value
        End Set
    End Property
End Class

''' <summary>
''' A point's id, name and city, plus an optional address.
''' </summary>
<System.Runtime.Serialization.DataContract()>
Public Class Points
    Private _id As String
    <System.Runtime.Serialization.DataMember(Order:=0)>
    Public Property id() As String
        Get
            Return _id
        End Get
        Set(value As String)
            _id = value
        End Set
    End Property
    Private _name As String
    <System.Runtime.Serialization.DataMember(Order:=1)>
    Public Property name() As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property
    Private _city As String
    <System.Runtime.Serialization.DataMember(Order:=2)>
    Public Property city() As String
        Get
            Return _city
        End Get
        Set(value As String)
            _city = value
        End Set
    End Property
    Private _address As String
    ''' <summary>
    ''' EmitDefaultValue False leaves address out of the serialized output when it is Nothing.
    ''' </summary>
    <System.Runtime.Serialization.DataMember(Order:=3, EmitDefaultValue:=False)>
    Public Property address() As String
        Get
            Return _address
        End Get
        Set(value As String)
            _address = value
        End Set
    End Property
End Class

''' <summary>
''' Response wrapper for trip codes, serialized in the order status, status_code, tripcodes.
''' </summary>
<System.Runtime.Serialization.DataContract()>
Public Class StatusTripCode
    Private _status As String
    <System.Runtime.Serialization.DataMember(Order:=0)>
    Public Property status() As String
        Get
            Return _status
        End Get
        Set(value As String)
            _status = value
        End Set
    End Property
    Private _status_code As String
    <System.Runtime.Serialization.DataMember(Order:=1)>
    Public Property status_code() As String
        Get
            Return _status_code
        End Get
        Set(value As String)
            _status_code = value
        End Set
    End Property
    Private _tripcodes As List(Of TripCodes)
    <System.Runtime.Serialization.DataMember(Order:=2)>
    Public Property tripcodes() As List(Of TripCodes)
        Get
            Return _tripcodes
        End Get
        Set(value As List(Of TripCodes))
            _tripcodes = value
        End Set
    End Property
End Class

''' <summary>
''' One trip code with its seat capacity and its start and end points, each held in its own contract
''' type with an id and a name.
''' </summary>
<System.Runtime.Serialization.DataContract()>
Public Class TripCodes
    Private _tripcode As String
    <System.Runtime.Serialization.DataMember(Order:=0)>
    Public Property tripcode() As String
        Get
            Return _tripcode
        End Get
        Set(value As String)
            _tripcode = value
        End Set
    End Property
    Private _seat_capacity As Integer
    <System.Runtime.Serialization.DataMember(Order:=1)>
    Public Property seat_capacity() As Integer
        Get
            Return _seat_capacity
        End Get
        Set(value As Integer)
            _seat_capacity = value
        End Set
    End Property
    Private _traject_start_point As TrajectStart
    <System.Runtime.Serialization.DataMember(Order:=2)>
    Public Property traject_start_point() As TrajectStart
        Get
            Return _traject_start_point
        End Get
        Set(value As TrajectStart)
            _traject_start_point = value
        End Set
    End Property
    Private _traject_end_point As TrajectEnd
    <System.Runtime.Serialization.DataMember(Order:=3)>
    Public Property traject_end_point() As TrajectEnd
        Get
            Return _traject_end_point
        End Get
        Set(value As TrajectEnd)
            _traject_end_point = value
        End Set
    End Property
End Class

''' <summary>
''' TrajectStart and TrajectEnd have the same id and name shape but are separate contract types.
''' </summary>
<System.Runtime.Serialization.DataContract()>
Public Class TrajectStart
    Private _id As String
    <System.Runtime.Serialization.DataMember(Order:=0)>
    Public Property id() As String
        Get
            Return _id
        End Get
        Set(value As String)
            _id = value
        End Set
    End Property
    Private _name As String
    <System.Runtime.Serialization.DataMember(Order:=1)>
    Public Property name() As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property
End Class

<System.Runtime.Serialization.DataContract()>
Public Class TrajectEnd
    Private _id As String
    <System.Runtime.Serialization.DataMember(Order:=0)>
    Public Property id() As String
        Get
            Return _id
        End Get
        Set(value As String)
            _id = value
        End Set
    End Property
    Private _name As String
    <System.Runtime.Serialization.DataMember(Order:=1)>
    Public Property name() As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property
End Class
