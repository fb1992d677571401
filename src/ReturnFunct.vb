' Data contracts for the serializer. Three wrappers pair status and status_code with a list of
' vessel, course or route records. A refund response adds a cancelled PNR, charges and result, and
' a flat record holds string fields. The classes hold no logic and share no state; the Order on
' each DataMember sets the sequence in which members are written.
Imports System.Runtime.Serialization

<DataContract()>
Public Class StatusVessel
    <DataMember(order:=0)>
    Public Property status As String

    <DataMember(order:=1)>
    Public Property status_code As String

    ''' <summary>
    ''' EmitDefaultValue is left at its default of True, so a list left as Nothing is still written
    ''' as a null entry rather than omitted.
    ''' </summary>
    <DataMember(order:=2)>
    Public Property vessels As List(Of Vessels)
End Class

<DataContract()>
Public Class Vessels
    <DataMember(order:=0)>
    Public Property vessel_id As String

    <DataMember(order:=1)>
    Public Property seat_capacity As Integer

    <DataMember(order:=2)>
    Public Property type As String
End Class

<DataContract()>
Public Class StatusCourse
    ''' <summary>
    ''' VB named arguments ignore case, so Order and order are the same setting.
    ''' </summary>
    <DataMember(Order:=0)>
    Public Property status As String

    <DataMember(order:=1)>
    Public Property status_code As String

    <DataMember(order:=2)>
    Public Property course As List(Of Courses)
End Class
<DataContract()>
Public Class Courses
    <DataMember(Order:=0)>
    Public Property sequence As Integer

    <DataMember(order:=1)>
    Public Property point_id As String

    <DataMember(order:=2)>
    Public Property point_name As String

    <DataMember(order:=3)>
    Public Property departure_hour As String
    <DataMember(order:=4)>
    Public Property departure_time_zone As String
    <DataMember(order:=5)>
    Public Property days_offset As Integer
End Class

<DataContract()>
Public Class StatusRoutes
    <DataMember(Order:=0)>
    Public Property status As String

    <DataMember(order:=1)>
    Public Property status_code As String

    <DataMember(order:=2)>
    Public Property routes As List(Of Routes)
End Class

<DataContract()>
Public Class Routes
    <DataMember(Order:=0)>
    Public Property pickup_point_id As String

    <DataMember(order:=1)>
    Public Property pickup_point_name As String

    <DataMember(order:=2)>
    Public Property dropoff_point_id As String

    <DataMember(order:=3)>
    Public Property dropoff_point_name As String
End Class

<DataContract()>
Public Class TicketRefundResponse
    <DataMember(Order:=0)>
    Public Property status As String

    <DataMember(order:=1)>
    Public Property status_code As String
    ''' <summary>
    ''' EmitDefaultValue False drops this member from the output whenever it is Nothing.
    ''' </summary>
    <DataMember(Order:=2, EmitDefaultValue:=False)>
    Public Property cancelledPNR As String
    ''' <summary>
    ''' A charge of exactly 0.0 is the Double default, so it is omitted too, and a zero charge looks
    ''' the same as an absent one.
    ''' </summary>
    <DataMember(Order:=3, EmitDefaultValue:=False)>
    Public Property cancellationCharges As Double
    <DataMember(Order:=4)>
    Public Property result As String
End Class

''' <summary>
''' No member sets Order, so members are written alphabetically by name (Jam, Jekel, KotaAsal and so
''' on), not in declaration order.
''' </summary>
<DataContract()>
Public Class DipassPenumpang
    <DataMember>
    Public Property Pnr() As String
    <DataMember>
    Public Property Nama() As String
    <DataMember>
    Public Property Nik() As String
    <DataMember>
    Public Property Jekel() As String
    <DataMember>
    Public Property Phone() As String
    <DataMember>
    Public Property Umur() As String
    <DataMember>
    Public Property KotaAsal() As String
    <DataMember>
    Public Property KotaTiba() As String
    <DataMember>
    Public Property WaktuAsal() As String
    <DataMember>
    Public Property Jam() As String
    <DataMember>
    Public Property Kursi() As String
End Class
