Imports System.ServiceModel
Imports System.ServiceModel.Web

''' <summary>
''' The service contract of Service1: JSON in and out, each operation served at its own name.
''' </summary>
<ServiceContract()>
Public Interface IFenleRenService

    ''' <summary>
    ''' The GET operations take no body or parameters. The Service1 implementations shown read the
    ''' caller's key from the X-API-Key header themselves, so the key is not part of any contract
    ''' signature.
    ''' </summary>
    <OperationContract()>
    <WebGet(UriTemplate:="points", ResponseFormat:=WebMessageFormat.Json)>
    Function points() As StatusPoints

    <OperationContract()>
    <WebGet(UriTemplate:="tripcode", ResponseFormat:=WebMessageFormat.Json)>
    Function tripcode() As StatusTripCode

    <OperationContract()>
    <WebGet(UriTemplate:="vessel_list", ResponseFormat:=WebMessageFormat.Json)>
    Function vessel_list() As StatusVessel

    ''' <summary>
    ''' The {TripCode} segment in the URI template binds to the TripCode parameter by name. Renaming
    ''' only one of the two breaks the binding when the host starts.
    ''' </summary>
    <OperationContract()>
    <WebGet(UriTemplate:="course/{TripCode}", ResponseFormat:=WebMessageFormat.Json)>
    Function course(TripCode As String) As StatusCourse

    <OperationContract()>
    <WebGet(UriTemplate:="routes/{TripCode}", ResponseFormat:=WebMessageFormat.Json)>
    Function routes(TripCode As String) As StatusRoutes

    ''' <summary>
    ''' With the Bare body style, the whole JSON request body is deserialized straight into
    ''' SearchParam, with no wrapper object named after the parameter.
    ''' </summary>
    <OperationContract()>
    <WebInvoke(Method:="POST", UriTemplate:="search", RequestFormat:=WebMessageFormat.Json, ResponseFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.Bare)>
    Function search(input_ As SearchParam) As StatusSearch

    <OperationContract()>
    <WebInvoke(Method:="POST", UriTemplate:="booking", RequestFormat:=WebMessageFormat.Json, ResponseFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.Bare)>
    Function booking(input_ As BookingParam) As StatusBooking

    ''' <summary>
    ''' checkbooking, issuebooking, cancelbooking and cancellation all take a TicketParam. The
    ''' implementations shown read only its booking_id.
    ''' </summary>
    <OperationContract()>
    <WebInvoke(Method:="POST", UriTemplate:="checkbooking", RequestFormat:=WebMessageFormat.Json, ResponseFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.Bare)>
    Function checkbooking(input_ As TicketParam) As StatusTicket

    ''' <summary>
    ''' issuebooking returns StatusIssued, which also carries the booking id and each passenger's
    ''' ticket. checkbooking and cancelbooking return only a status and a result word.
    ''' </summary>
    <OperationContract()>
    <WebInvoke(Method:="POST", UriTemplate:="issuebooking", RequestFormat:=WebMessageFormat.Json, ResponseFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.Bare)>
    Function issuebooking(input_ As TicketParam) As StatusIssued

    <OperationContract()>
    <WebInvoke(Method:="POST", UriTemplate:="cancelbooking", RequestFormat:=WebMessageFormat.Json, ResponseFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.Bare)>
    Function cancelbooking(input_ As TicketParam) As StatusTicket

    <OperationContract()>
    <WebInvoke(Method:="POST", UriTemplate:="cancellation", RequestFormat:=WebMessageFormat.Json, ResponseFormat:=WebMessageFormat.Json, BodyStyle:=WebMessageBodyStyle.Bare)>
    Function cancellation(input_ As TicketParam) As TicketRefundResponse

End Interface
