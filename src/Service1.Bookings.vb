Imports System.ServiceModel.Web
Imports System.Text.RegularExpressions


Partial Public Class Service1
    Implements IFenleRenService

    ''' <summary>
    ''' Doubles every single quote so the value stays inside the '...' literal it is formatted into;
    ''' for example, O'Neil becomes O''Neil. Convert.ToString turns Nothing into an empty string, so
    ''' a missing field becomes an empty literal instead of raising.
    ''' </summary>
    Private Shared Function EscapeSqlText(value As Object) As String
        Return Convert.ToString(value).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Checks that the schedule is open to the API on the given date, enforces the minimum lead
    ''' time, counts free seats and validates each requested seat. It then makes one booking id and
    ''' inserts one BOOKED ticket row per passenger, summing their prices. Any failure returns
    ''' FAILED with an empty booking_detail. A failed key check returns rsp with nothing set.
    ''' </summary>
    Public Function booking(input_ As BookingParam) As StatusBooking Implements IFenleRenService.booking
        Dim apiKey As String = WebOperationContext.Current.IncomingRequest.Headers.Get("X-API-Key")
        Dim routeId As String = ""
        Dim appId As String = ""
        Dim rsp As New StatusBooking
        Dim bookingDetail As BookingDetail = New BookingDetail()
        Dim KodeAgen As String = ""

        ' appId is set only through this call, and every partner-specific status code, agent code
        ' and expiry below branches on it.
        If CheckAuthenticationPassed(apiKey, routeId, appId) = True Then
            Dim admRute As New Administration_RuteLayanan(Common.ConnectionString)
            Dim admPickup As New Administration_PickupPoint(Common.ConnectionString)
            Dim admDestination As New Administration_DestinationPoint(Common.ConnectionString)
            Dim ObjRute As New Process_Jadwal(Common.ConnectionString)
            Dim prosTiket As New Process_Tiket(Common.ConnectionString)
            Dim secConfig As New Security_AppConfig(Common.ConnectionString)
            Dim sqlPrice As New SqlRunnerEngine(Common.ConnectionString)
            Dim tripCode As String = ""
            Dim ruteCode As String = ""
            Dim prefixBangku As String = ""
            Dim KodePickup As String = ""
            Dim KodeDestinasi As String = ""
            Dim KodeTipeBus As String = ""
            Dim maxSeatNumber As Integer = 0
            Dim currentSeatLeft As Integer = 0
            Dim prefix_bookingid As String = ""
            Dim prefix_ticketid As String = ""
            Dim total_price As Double = 0
            Dim selling_price As Double = 0
            Dim expiration_time As Integer = 0
            Dim maxBookingTime As Integer = 0

            ' The date is compared as text in yyyy-MM-dd form, so departure_date must use that
            ' format or no schedule matches.
            Dim Criteria As String = String.Format("Tripcode = '{0}' AND FORMAT(WaktuKeberangkatan,'yyyy-MM-dd')='{1}' AND OpenAPI='Yes' AND Status='Open'",
                                                   EscapeSqlText(input_.tripcode), EscapeSqlText(input_.departure_date))
            If ObjRute.GetDataFilter(Criteria).IsHasResult = False Then
                rsp.status = "FAILED"
                ' Error codes depend on the partner. Traveloka gets its own numbers and appIds
                ' starting with Red or Tux get HTTP-like codes. Any other appId leaves status_code
                ' unset on every failure path in this method.
                If appId = "Traveloka" Then
                    rsp.status_code = "1003"
                ElseIf appId Like "Red*" Or appId Like "Tux*" Then
                    rsp.status_code = "404"
                End If
                rsp.booking_detail = bookingDetail
                Return rsp
            End If

            ' MaxBookingTime is a number of minutes. The date comes from the matched schedule but
            ' the time from input_.departure_time. For example, with 120 configured and departure
            ' 90 minutes away, DateDiff gives 90, and 90 < 120, so the booking is refused. When
            ' the key is missing, the check is skipped.
            If secConfig.GetDataByKey("MaxBookingTime").IsHasResult Then
                maxBookingTime = secConfig.Row.ConfigValue
                Dim waktuKeberangkatan As DateTime = Convert.ToDateTime(ObjRute.Row.WaktuKeberangkatan)
                Dim departure_date As String = waktuKeberangkatan.ToString("yyyy-MM-dd") & " " & input_.departure_time
                If DateDiff(DateInterval.Minute, Now, Convert.ToDateTime(departure_date)) < maxBookingTime Then
                    rsp.status = "FAILED"
                    If appId = "Traveloka" Then
                        rsp.status_code = "1004"
                    ElseIf appId Like "Red*" Or appId Like "Tux*" Then
                        rsp.status_code = "404"
                    End If
                    rsp.booking_detail = bookingDetail
                    Return rsp
                End If
            End If

            ' tripCode is the schedule's KodePerjalanan, not the caller's Tripcode. The BS and BJR
            ' prefix checks, seat counts and ticket rows all use this code.
            tripCode = ObjRute.Row.KodePerjalanan
            ruteCode = ObjRute.Row.KodeRute

            If admRute.GetDataByKey(ruteCode).IsHasResult Then
                ' Capacity is read from the last two characters of the bus type code, so "EXE-20"
                ' gives 20. If the route is not found, maxSeatNumber stays 0 and the free-seat
                ' check below refuses the booking.
                maxSeatNumber = Right(admRute.Row.KodeTipeBus, 2)
                KodeTipeBus = admRute.Row.KodeTipeBus
                prefixBangku = GetKodeBangkuBus(KodeTipeBus)
            End If

            ' BS trips turn the caller's city codes into pickup and destination codes through the
            ' city name, while BJR trips store the city codes as given. Any other prefix leaves
            ' the codes and both id prefixes empty.
            If tripCode Like "BS*" Then
                If admPickup.GetDataFilter(String.Format("PickupPoint IN (SELECT NamaKota FROM Administration_City WHERE KodeKota='{0}')", EscapeSqlText(input_.pickup_point))).IsHasResult Then
                    KodePickup = admPickup.Row.KodePickup
                End If
                If admDestination.GetDataFilter(String.Format("DestinationPoint IN (SELECT NamaKota FROM Administration_City WHERE KodeKota='{0}')", EscapeSqlText(input_.dropoff_point))).IsHasResult Then
                    KodeDestinasi = admDestination.Row.KodeDestinasi
                End If
                prefix_ticketid = "KT"
                prefix_bookingid = "BO"

            ElseIf tripCode Like "BJR*" Then
                KodePickup = input_.pickup_point
                KodeDestinasi = input_.dropoff_point

                prefix_ticketid = "KTJR"
                prefix_bookingid = "BOJR"

            End If

            currentSeatLeft = maxSeatNumber
            ' A row counts as an occupied seat only while NomorBangku differs from KodeTiket.
            ' cancelbooking sets them equal, so cancelled tickets free their seat here. For
            ' example, capacity 36 with 30 such rows leaves 6.
            If prosTiket.GetDataFilter(String.Format("KodePerjalanan='{0}' And NomorBangku<>KodeTiket", tripCode)).IsHasResult Then
                currentSeatLeft = maxSeatNumber - prosTiket.Rows.Count
            End If

            ' Refuses when no seat is left or when there are more passengers than free seats; with
            ' 6 left and 7 passengers, it fails.
            If currentSeatLeft = 0 Or currentSeatLeft < input_.passengers.Count Then
                rsp.status = "FAILED"
                If appId = "Traveloka" Then
                    rsp.status_code = "1004"
                ElseIf appId Like "Red*" Or appId Like "Tux*" Then
                    rsp.status_code = "500"
                End If
                rsp.booking_detail = bookingDetail
                Return rsp
            End If

            ' SUCCESS is set before the per-seat checks. Every later failure path overwrites both
            ' fields before returning.
            rsp.status = "SUCCESS"
            rsp.status_code = "0"

            ' Only the exact appIds "Traveloka", "Red Bus" and "Tux" get an agent code and an
            ' expiry length. Any other appId keeps an empty KodeAgen and 0 minutes, so the
            ' reported expiration equals the current time.
            If appId = "Traveloka" Then
                KodeAgen = "TRA0000"
                If secConfig.GetDataByKey("TravelokaExpirationBookingTime").IsHasResult Then
                    expiration_time = secConfig.Row.ConfigValue
                End If
            ElseIf appId = "Red Bus" Then
                KodeAgen = "RDB0000"
                If secConfig.GetDataByKey("RedBusExpirationBookingTime").IsHasResult Then
                    expiration_time = secConfig.Row.ConfigValue
                End If
            ElseIf appId = "Tux" Then
                KodeAgen = "TUX0000"
                If secConfig.GetDataByKey("TuxExpirationBookingTime").IsHasResult Then
                    expiration_time = secConfig.Row.ConfigValue
                End If
            End If

            'Validate Seat Number
            For Each value In input_.passengers
                ' A seat is refused if this trip already has a ticket under the stored label
                ' (prefixBangku followed by the seat number), or if the same seat_number appears
                ' more than once in this request. All checks finish before any insert, so a
                ' refusal here writes nothing.
                If prosTiket.GetDataFilter(String.Format("KodePerjalanan='{0}' AND NomorBangku = '{1}'", tripCode, EscapeSqlText(prefixBangku & value.seat_number))).IsHasResult Or
                   input_.passengers.Where(Function(p) p.seat_number = value.seat_number).Count() > 1 Then
                    rsp.status = "FAILED"
                    If appId = "Traveloka" Then
                        rsp.status_code = "1004"
                    ElseIf appId Like "Red*" Or appId Like "Tux*" Then
                        rsp.status_code = "500"
                    End If
                    rsp.booking_detail = bookingDetail
                    Return rsp
                End If
                ' Only labels made of digits and spaces are checked against capacity; for example,
                ' "21" on a capacity of 20 is refused. Lettered labels skip this check.
                If Regex.IsMatch(value.seat_number, "^[0-9 ]+$") = True Then
                    If CInt(value.seat_number) > maxSeatNumber Then
                        rsp.status = "FAILED"
                        If appId = "Traveloka" Then
                            rsp.status_code = "1004"
                        ElseIf appId Like "Red*" Or appId Like "Tux*" Then
                            rsp.status_code = "500"
                        End If
                        rsp.booking_detail = bookingDetail
                        Return rsp
                    End If
                End If
                ' For these two layouts the seat must be known to GetNoBangkuBus. A result equal
                ' to CommonCode._StringKosong refuses the whole request.
                If KodeTipeBus = "EDD-36" Or KodeTipeBus = "EXE-20" Then
                    Dim kodeBangku = GetNoBangkuBus(KodeTipeBus, value.seat_number, False)
                    If kodeBangku = CommonCode._StringKosong Then
                        rsp.status = "FAILED"
                        If appId = "Traveloka" Then
                            rsp.status_code = "1004"
                        ElseIf appId Like "Red*" Or appId Like "Tux*" Then
                            rsp.status_code = "500"
                        End If
                        rsp.booking_detail = bookingDetail
                        Return rsp
                    End If
                End If
            Next

            Dim ticketid As String = ""
            Dim bookingid As String = ""
            ' The prefix plus yyMM is 6 characters for BO and KT and 8 for BOJR and KTJR. This is
            ' why the five-digit counter is read at position 7 or 9 below.
            Dim prefixTiket As String = prefix_ticketid & Date.Now.ToString("yyMM")
            Dim prefixBookingid As String = prefix_bookingid & Date.Now.ToString("yyMM")

            ' Takes the highest existing id with this month's prefix and adds one to its counter,
            ' so a counter of 00041 gives 00042. When no id exists, it starts at 00001.
            If prosTiket.GetDataFilterTopN(String.Format("[BookingId] LIKE '{0}%' ORDER BY [BookingId] DESC", prefixBookingid), 1).IsHasResult Then
                If tripCode Like "BS*" Then
                    bookingid = prefixBookingid & (CInt(Mid(prosTiket.Row.BookingId, 7, 5)) + 1).ToString.PadLeft(5, "0"c)
                ElseIf tripCode Like "BJR*" Then
                    bookingid = prefixBookingid & (CInt(Mid(prosTiket.Row.BookingId, 9, 5)) + 1).ToString.PadLeft(5, "0"c)
                End If
            Else
                bookingid = prefixBookingid & "00001"
            End If

            ' Adds seconds and milliseconds after the counter. Mid reads only the five counter
            ' digits, so this suffix does not affect the next increment.
            bookingid += Now.ToString("ssfff")

            Dim passengerOrders As List(Of PassengersOrder) = New List(Of PassengersOrder)()

            For Each value In input_.passengers
                ' Reset for each passenger, so a failed price lookup gives 0 instead of the
                ' previous passenger's price.
                selling_price = 0
                ' The seat class picks the price row. For EDD-36, NoUrut 5 to 32 is REGULER, 1 to
                ' 4, 33 and 34 are EXECUTIVE, and the rest are SLEEPER. For ESC-26, seats above 9
                ' are SLEEPER. EXE-20 is always SLEEPER. These are the same classes that search
                ' lists.
                If KodeTipeBus = "EDD-36" Or KodeTipeBus = "EXE-20" Or KodeTipeBus = "ESC-26" Then
                    Dim tipeBangku As String = ""
                    If KodeTipeBus = "EDD-36" Then
                        Dim seatNumbers As New Helper_NoBangkuBus(Common.ConnectionString)
                        If seatNumbers.GetDataFilter(String.Format("KodeTipeBus='{0}' And NoBangku='{1}'", KodeTipeBus, EscapeSqlText(value.seat_number))).IsHasResult Then
                            If seatNumbers.Row.NoUrut >= 5 And seatNumbers.Row.NoUrut <= 32 Then
                                tipeBangku = "REGULER"
                            ElseIf (seatNumbers.Row.NoUrut >= 1 And seatNumbers.Row.NoUrut <= 4) Or seatNumbers.Row.NoUrut = 33 Or seatNumbers.Row.NoUrut = 34 Then
                                tipeBangku = "EXECUTIVE"
                            Else
                                tipeBangku = "SLEEPER"
                            End If
                        End If
                    ElseIf KodeTipeBus = "ESC-26" Then
                        If CDbl(value.seat_number) > 9 Then
                            tipeBangku = "SLEEPER"
                        Else
                            tipeBangku = "REGULER"
                        End If
                    Else
                        tipeBangku = "SLEEPER"
                    End If
                    Dim schedulePrice = New ViewSchedulePrice(Common.ConnectionString)
                    If schedulePrice.GetDataFilter(String.Format("KodePerjalanan='{0}' and TipeBangku='{1}' And KodePickup='{2}' And KodeDestinasi='{3}' and KodeTipeBus='{4}'", tripCode, tipeBangku, EscapeSqlText(KodePickup), EscapeSqlText(KodeDestinasi), KodeTipeBus)).IsHasResult = True Then
                        selling_price = schedulePrice.Row.Harga
                    End If
                Else
                    ' Other bus types are priced by dbo.GETPRICEAPI from the caller's raw pickup
                    ' and drop-off codes. The price is read from the first row of the first table.
                    Dim res = sqlPrice.SelectScript($"SELECT dbo.GETPRICEAPI('{tripCode}', '{EscapeSqlText(input_.pickup_point)}', '{EscapeSqlText(input_.dropoff_point)}') Harga")
                    If res.Result = RESULTTYPE.SUCCESS Then
                        selling_price = sqlPrice.RunnerDataSet.Tables(0).Rows(0).Item("Harga")
                    End If
                End If

                Dim passngOrder As PassengersOrder = New PassengersOrder

                ' The ticket counter is queried again for each passenger, so the ticket inserted
                ' in the previous pass is found and each passenger's counter goes up by one.
                If prosTiket.GetDataFilterTopN(String.Format("[KodeTiket] LIKE '{0}%' ORDER BY [KodeTiket] DESC", prefixTiket), 1).IsHasResult Then
                    If tripCode Like "BS*" Then
                        ticketid = prefixTiket & (CInt(Mid(prosTiket.Row.KodeTiket, 7, 5)) + 1).ToString.PadLeft(5, "0"c)
                    ElseIf tripCode Like "BJR*" Then
                        ticketid = prefixTiket & (CInt(Mid(prosTiket.Row.KodeTiket, 9, 5)) + 1).ToString.PadLeft(5, "0"c)
                    End If
                Else
                    ticketid = prefixTiket & "00001"
                End If

                ' The ticket id ends with the last four characters of the trip code, the character
                ' code of the first character of prefixBangku and the seat number.
                ticketid += Right(tripCode, 4) & Asc(prefixBangku).ToString & value.seat_number

                ' The seat is stored as prefixBangku followed by the seat number, with status
                ' BOOKED. If the insert fails, the tickets already inserted for earlier passengers
                ' in this request are deleted by trip and seat label, and FAILED is returned.
                If prosTiket.Insert(ticketid, tripCode, prefixBangku & value.seat_number, value.name, input_.booking_contact.phone, selling_price, "No", Nothing, Nothing, KodePickup, KodeDestinasi, KodeAgen, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "No", KodeAgen, Now, Nothing, Nothing, bookingid, "BOOKED", value.id_number, value.id_type).Result <> RESULTTYPE.SUCCESS Then
                    For Each booked In passengerOrders
                        prosTiket.DeleteByKey(tripCode, prefixBangku & booked.seat_number)
                    Next
                    rsp.status = "FAILED"
                    If appId = "Traveloka" Then
                        rsp.status_code = "1004"
                    ElseIf appId Like "Red*" Or appId Like "Tux*" Then
                        rsp.status_code = "500"
                    End If
                    rsp.booking_detail = bookingDetail
                    Return rsp
                End If

                ' The total adds the unrounded prices, while each passenger's price is rounded by
                ' CInt, which rounds halves to even. The listed prices can therefore sum to a
                ' little less or more than total_price.
                total_price += selling_price

                passngOrder.name = value.name
                passngOrder.seat_number = value.seat_number
                passngOrder.selling_price = CInt(selling_price)
                passengerOrders.Add(passngOrder)

            Next

            rsp.booking_detail = bookingDetail
            rsp.booking_detail.booking_id = bookingid
            ' The expiry is the current time plus the partner's minutes, formatted without
            ' seconds. It is labelled UTC+7 without converting from the server clock.
            rsp.booking_detail.expiration_time = DateAdd(DateInterval.Minute, expiration_time, Now).ToString("yyyy-MM-dd HH:mm")
            rsp.booking_detail.expiration_time_zone = "UTC+7"

            ' Red and Tux also get the length itself as text, so 30 minutes gives "30min".
            If appId Like "Red*" Or appId Like "Tux*" Then
                rsp.booking_detail.expiration = CStr(expiration_time) & "min"
            End If

            rsp.booking_detail.total_price = total_price
            rsp.booking_detail.passengers = passengerOrders

        End If

        Return rsp
    End Function

    ''' <summary>
    ''' The booking's state is judged from prosTiket.Row alone. Only a BOOKED booking is changed,
    ''' one ticket row at a time.
    ''' </summary>
    Public Function cancelbooking(input_ As TicketParam) As StatusTicket Implements IFenleRenService.cancelbooking
        Dim apiKey As String = WebOperationContext.Current.IncomingRequest.Headers.Get("X-API-Key")
        Dim routeId As String = ""
        Dim appId As String = ""
        Dim rsp As New StatusTicket

        If CheckAuthenticationPassed(apiKey, routeId, appId) = True Then
            Dim prosTiket As New Process_Tiket(Common.ConnectionString)
            Dim UpdateTiket As New Process_Tiket(Common.ConnectionString)
            Dim prosTiketRow As Process_TiketRow

            Dim criteria As String = String.Format("BookingId='{0}'", EscapeSqlText(input_.booking_id))

            If prosTiket.GetDataFilter(criteria).IsHasResult = True Then
                If prosTiket.Row.BookingStatus = "BOOKED" Then
                    For Each prosTiketRow In prosTiket.Rows
                        ' Setting NomorBangku to KodeTiket marks the cancellation and frees the
                        ' seat. booking stops counting rows where the two are equal, and its
                        ' taken-seat check no longer finds the old label.
                        If UpdateTiket.UpdateFilter(String.Format("BookingId='{0}' AND KodeTiket='{1}'", EscapeSqlText(input_.booking_id), prosTiketRow.KodeTiket), "BookingStatus='CANCELLED', NomorBangku = '" & prosTiketRow.KodeTiket & "'").Result = RESULTTYPE.FAILED Then
                            rsp.status = "FAILED"
                            rsp.status_code = "500"
                            Return rsp
                        End If
                    Next
                    rsp.status = "SUCCESS"
                    rsp.status_code = "0"
                    rsp.result = "CANCELLED"
                ElseIf prosTiket.Row.BookingStatus = "ISSUED" Then
                    rsp.status = "FAILED"
                    If appId = "Traveloka" Then
                        rsp.status_code = "1006"
                    ElseIf appId Like "Red*" Or appId Like "Tux*" Then
                        rsp.status_code = "500"
                    End If
                    rsp.result = "ALREADY_ISSUED"
                ElseIf prosTiket.Row.BookingStatus = "CANCELLED" Then
                    rsp.status = "FAILED"
                    If appId = "Traveloka" Then
                        rsp.status_code = "1007"
                    ElseIf appId Like "Red*" Or appId Like "Tux*" Then
                        rsp.status_code = "500"
                    End If
                    rsp.result = "ALREADY_CANCELLED"
                End If
            Else
                rsp.status = "FAILED"
                If appId = "Traveloka" Then
                    rsp.status_code = "1005"
                ElseIf appId Like "Red*" Or appId Like "Tux*" Then
                    rsp.status_code = "404"
                End If
                rsp.result = "NOT_FOUND"
            End If

        End If
        Return rsp
    End Function

    ''' <summary>
    ''' Moves a BOOKED booking to ISSUED with one update over all its rows, then lists each
    ''' passenger with ticket id and seat. Every FAILED path still returns the booking id and a
    ''' passenger list, which is empty.
    ''' </summary>
    Public Function issuebooking(input_ As TicketParam) As StatusIssued Implements IFenleRenService.issuebooking
        Dim apiKey As String = WebOperationContext.Current.IncomingRequest.Headers.Get("X-API-Key")
        Dim routeId As String = ""
        Dim appId As String = ""
        Dim rsp As New StatusIssued
        Dim passengers As List(Of PassengersTicket) = New List(Of PassengersTicket)

        If CheckAuthenticationPassed(apiKey, routeId, appId) = True Then
            Dim prosTiket As New Process_Tiket(Common.ConnectionString)
            Dim UpdateTiket As New Process_Tiket(Common.ConnectionString)
            Dim prosTiketRow As Process_TiketRow

            Dim criteria As String = String.Format("BookingId='{0}'", EscapeSqlText(input_.booking_id))

            If prosTiket.GetDataFilter(criteria).IsHasResult = True Then
                If prosTiket.Row.BookingStatus = "BOOKED" Then
                    If UpdateTiket.UpdateFilter(String.Format("BookingId='{0}'", EscapeSqlText(input_.booking_id)), "BookingStatus='ISSUED'").Result = RESULTTYPE.FAILED Then
                        rsp.status = "FAILED"
                        rsp.status_code = "500"
                        rsp.booking_id = input_.booking_id
                        rsp.passengers = passengers
                        Return rsp
                    End If
                    rsp.status = "SUCCESS"
                    rsp.status_code = "0"
                    rsp.result = "ISSUED"
                    rsp.booking_id = input_.booking_id
                    ' prosTiket.Rows were read before the update, but the update changes only
                    ' BookingStatus, so the name, seat and ticket id are current.
                    For Each prosTiketRow In prosTiket.Rows
                        Dim passngOrder As PassengersTicket = New PassengersTicket
                        passngOrder.name = prosTiketRow.NamaPenumpang
                        ' Drops the first character of the stored seat label, which removes the
                        ' prefix that booking put before the seat number when that prefix is one
                        ' character long.
                        passngOrder.seat_number = Mid(prosTiketRow.NomorBangku, 2)
                        passngOrder.ticket_id = prosTiketRow.KodeTiket
                        passengers.Add(passngOrder)
                    Next
                    rsp.passengers = passengers
                ElseIf prosTiket.Row.BookingStatus = "CANCELLED" Then
                    rsp.status = "FAILED"
                    If appId = "Traveloka" Then
                        rsp.status_code = "1007"
                    ElseIf appId Like "Red*" Or appId Like "Tux*" Then
                        rsp.status_code = "500"
                    End If
                    rsp.result = "ALREADY_CANCELLED"
                    rsp.booking_id = input_.booking_id
                    rsp.passengers = passengers
                ElseIf prosTiket.Row.BookingStatus = "ISSUED" Then
                    rsp.status = "FAILED"
                    If appId = "Traveloka" Then
                        rsp.status_code = "1006"
                    ElseIf appId Like "Red*" Or appId Like "Tux*" Then
                        rsp.status_code = "500"
                    End If
                    rsp.result = "ALREADY_ISSUED"
                    rsp.booking_id = input_.booking_id
                    rsp.passengers = passengers
                End If
            Else
                rsp.status = "FAILED"
                If appId = "Traveloka" Then
                    rsp.status_code = "1005"
                ElseIf appId Like "Red*" Or appId Like "Tux*" Then
                    rsp.status_code = "404"
                End If
                rsp.result = "NOT_FOUND"
                rsp.booking_id = input_.booking_id
                rsp.passengers = passengers
            End If

        End If
        Return rsp
    End Function

    ''' <summary>
    ''' Reads and changes nothing. Every known state returns SUCCESS with code 0 and the state word
    ''' from prosTiket.Row; only a missing booking returns FAILED.
    ''' </summary>
    Public Function checkbooking(input_ As TicketParam) As StatusTicket Implements IFenleRenService.checkbooking
        Dim apiKey As String = WebOperationContext.Current.IncomingRequest.Headers.Get("X-API-Key")
        Dim routeId As String = ""
        Dim appId As String = ""
        Dim rsp As New StatusTicket

        If CheckAuthenticationPassed(apiKey, routeId, appId) = True Then
            Dim prosTiket As New Process_Tiket(Common.ConnectionString)

            Dim criteria As String = String.Format("BookingId='{0}'", EscapeSqlText(input_.booking_id))

            If prosTiket.GetDataFilter(criteria).IsHasResult = True Then
                If prosTiket.Row.BookingStatus = "BOOKED" Then
                    rsp.status = "SUCCESS"
                    rsp.status_code = "0"
                    rsp.result = "BOOKED"
                ElseIf prosTiket.Row.BookingStatus = "ISSUED" Then
                    rsp.status = "SUCCESS"
                    rsp.status_code = "0"
                    rsp.result = "ISSUED"
                ElseIf prosTiket.Row.BookingStatus = "CANCELLED" Then
                    rsp.status = "SUCCESS"
                    rsp.status_code = "0"
                    rsp.result = "CANCELLED"
                End If
            Else
                rsp.status = "FAILED"
                If appId = "Traveloka" Then
                    rsp.status_code = "1005"
                ElseIf appId Like "Red*" Or appId Like "Tux*" Then
                    rsp.status_code = "404"
                End If
                rsp.result = "NOT_FOUND"
            End If

        End If
        Return rsp
    End Function

End Class
