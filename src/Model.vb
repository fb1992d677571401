' Defines the request and response shapes for a trip exchange covering inventory search, seat
' maps, booking and ticket issuing, all marked with DataContract so only DataMember properties are
' serialized. The Param classes are outgoing requests, and the Status classes are the replies,
' each carrying status and status_code beside its payload. Fields such as tripcode, booking_id and
' seat_number appear in both response and request types, so values read from one reply can be
' copied into the next request. Since no DataMember sets a Name, each wire name is the property
' name itself, so renaming a property changes the serialized field.
Imports System.Runtime.Serialization

''' <summary>
''' DataContract is opt-in, so a property added to any class here without a DataMember attribute is
''' silently left out of serialization in both directions.
''' </summary>
<DataContract()>
Public Class SearchParam
    ''' <summary>
    ''' Explicit Order values make the serializer write members in ascending order, starting at 0 in
    ''' each class, rather than alphabetically.
    ''' </summary>
    <DataMember(Order:=0)>
    Public Property pickup_point As String

    <DataMember(Order:=1)>
    Public Property dropoff_point As String

    <DataMember(Order:=2)>
    Public Property departure_date As String
End Class

<DataContract()>
Public Class StatusSearch

    <DataMember(Order:=0)>
    Public Property status As String

    <DataMember(Order:=1)>
    Public Property status_code As String

    ''' <summary>
    ''' EmitDefaultValue is left at its default here, so a list left as Nothing is still written, as
    ''' an explicit null.
    ''' </summary>
    <DataMember(Order:=2)>
    Public Property inventories As List(Of Inventories)

End Class

<DataContract()>
Public Class Inventories
    <DataMember(Order:=0)>
    Public Property departure_date As String

    <DataMember(Order:=1)>
    Public Property departure_time As String

    <DataMember(Order:=2)>
    Public Property departure_time_zone As String

    <DataMember(Order:=3)>
    Public Property arrival_date As String

    <DataMember(Order:=4)>
    Public Property arrival_time As String

    <DataMember(Order:=5)>
    Public Property arrival_time_zone As String

    <DataMember(Order:=6)>
    Public Property seat_capacity As Integer

    <DataMember(Order:=7)>
    Public Property remaining_seat As Integer

    ''' <summary>
    ''' The flat price is always written, as 0 when unset, while the prices breakdown below can be
    ''' absent altogether.
    ''' </summary>
    <DataMember(Order:=8)>
    Public Property price As Double

    ''' <summary>
    ''' EmitDefaultValue False drops the member from the output whenever it holds Nothing, so an
    ''' unset prices list produces no field at all.
    ''' </summary>
    <DataMember(Order:=9, EmitDefaultValue:=False)>
    Public Property prices As List(Of Prices)

    <DataMember(Order:=10)>
    Public Property tripcode As String

    ''' <summary>
    ''' Omitted from the output when Nothing, like prices above.
    ''' </summary>
    <DataMember(Order:=11, EmitDefaultValue:=False)>
    Public Property vessel_id As String


End Class

<DataContract()>
Public Class Prices
    <DataMember(Order:=0)>
    Public Property seats As List(Of String)

    <DataMember(Order:=1)>
    Public Property price As PriceType

    <DataMember(Order:=2)>
    Public Property seat_class As String
End Class

<DataContract()>
Public Class PriceType
    <DataMember(Order:=0)>
    Public Property currency As String

    ''' <summary>
    ''' Kept as a separate integer beside value rather than folded into it, so both are carried
    ''' through as received.
    ''' </summary>
    <DataMember(Order:=1)>
    Public Property decimal_point As Integer

    <DataMember(Order:=2)>
    Public Property value As Double
End Class

<DataContract()>
Public Class BookingParam
    <DataMember(Order:=0)>
    Public Property departure_date As String

    <DataMember(Order:=1)>
    Public Property departure_time As String

    <DataMember(Order:=2)>
    Public Property pickup_point As String

    <DataMember(Order:=3)>
    Public Property dropoff_point As String

    <DataMember(Order:=4)>
    Public Property tripcode As String

    <DataMember(Order:=5)>
    Public Property booking_contact As Contact

    <DataMember(Order:=6)>
    Public Property passengers As List(Of Passengers)

End Class

<DataContract()>
Public Class Contact
    <DataMember(Order:=0)>
    Public Property email As String

    <DataMember(Order:=1)>
    Public Property phone As String

End Class

<DataContract()>
Public Class Passengers
    <DataMember(Order:=0)>
    Public Property name As String

    <DataMember(Order:=1)>
    Public Property seat_number As String

    <DataMember(Order:=2)>
    Public Property id_type As String

    <DataMember(Order:=3)>
    Public Property id_number As String
End Class

<DataContract()>
Public Class StatusBooking

    <DataMember(Order:=0)>
    Public Property status As String

    <DataMember(Order:=1)>
    Public Property status_code As String

    <DataMember(Order:=2)>
    Public Property booking_detail As BookingDetail

End Class

<DataContract()>
Public Class BookingDetail
    <DataMember(Order:=0)>
    Public Property booking_id As String

    <DataMember(Order:=1)>
    Public Property expiration_time As String

    <DataMember(Order:=2)>
    Public Property expiration_time_zone As String

    ''' <summary>
    ''' Only this expiration field may be absent, while expiration_time and expiration_time_zone are
    ''' always written, even when they are Nothing.
    ''' </summary>
    <DataMember(Order:=3, EmitDefaultValue:=False)>
    Public Property expiration As String

    <DataMember(Order:=4)>
    Public Property total_price As Double

    <DataMember(Order:=5)>
    Public Property passengers As List(Of PassengersOrder)
End Class

<DataContract()>
Public Class PassengersOrder
    <DataMember(Order:=0)>
    Public Property name As String

    <DataMember(Order:=1)>
    Public Property seat_number As String

    ''' <summary>
    ''' Typed Integer here, so a fractional number in the payload cannot be held by this property.
    ''' </summary>
    <DataMember(Order:=2)>
    Public Property selling_price As Integer

End Class

<DataContract()>
Public Class TicketParam

    <DataMember(Order:=0)>
    Public Property booking_id As String

End Class

<DataContract()>
Public Class StatusTicket

    <DataMember(Order:=0)>
    Public Property status As String

    <DataMember(Order:=1)>
    Public Property status_code As String

    <DataMember(Order:=2)>
    Public Property result As String

End Class

<DataContract()>
Public Class StatusIssued

    <DataMember(Order:=0)>
    Public Property status As String

    <DataMember(Order:=1)>
    Public Property status_code As String

    <DataMember(Order:=2)>
    Public Property result As String

    <DataMember(Order:=3)>
    Public Property booking_id As String

    ''' <summary>
    ''' Reuses name and seat_number from the booking passengers and adds the issued ticket_id for
    ''' each one.
    ''' </summary>
    <DataMember(Order:=4)>
    Public Property passengers As List(Of PassengersTicket)

End Class

<DataContract()>
Public Class PassengersTicket
    <DataMember(Order:=0)>
    Public Property name As String

    <DataMember(Order:=1)>
    Public Property seat_number As String

    <DataMember(Order:=2)>
    Public Property ticket_id As String

End Class

<DataContract()>
Public Class SeatParam

    <DataMember(Order:=0)>
    Public Property departure_date As String

    <DataMember(Order:=1)>
    Public Property pickup_point As String

    ''' <summary>
    ''' Optional here, unlike in SearchParam, where dropoff_point is always written: a seat request
    ''' with no drop-off point omits the field.
    ''' </summary>
    <DataMember(Order:=2, EmitDefaultValue:=False)>
    Public Property dropoff_point As String

    <DataMember(Order:=3)>
    Public Property tripcode As String

End Class

<DataContract()>
Public Class StatusSeat

    <DataMember(Order:=0)>
    Public Property status As String

    <DataMember(Order:=1)>
    Public Property status_code As String

    ''' <summary>
    ''' A three-level nested list: each outer entry holds a list of lists of Seat objects, which are
    ''' read outermost index first.
    ''' </summary>
    <DataMember(Order:=2)>
    Public Property seatmap As List(Of List(Of List(Of Seat)))

End Class

<DataContract()>
Public Class Seat
    <DataMember(Order:=0)>
    Public Property type As String

    <DataMember(Order:=1)>
    Public Property id As String

    <DataMember(Order:=2)>
    Public Property status As String

    ''' <summary>
    ''' seat_class and price are both omitted when Nothing, so a seat entry may carry only type, id
    ''' and status.
    ''' </summary>
    <DataMember(Order:=3, EmitDefaultValue:=False)>
    Public Property seat_class As String

    <DataMember(Order:=4, EmitDefaultValue:=False)>
    Public Property price As PriceType

End Class
