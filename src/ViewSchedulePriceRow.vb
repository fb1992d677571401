' Holds one schedule price record as seven values that can each be set on their own, and pairs
' each value with a read-only flag that reports whether it is still Nothing. Every value starts as
' Nothing and stays so until assigned, so the flags show callers which values were set. RowArray
' packs the values into an object array in a fixed column order.
Imports System.Data.SqlClient
Imports System.Web.Script.Serialization

Public Class ViewSchedulePriceRow

    Private _KodePerjalanan As String = Nothing
    Private _TipeBangku As String = Nothing
    Private _KodeRute As String = Nothing
    Private _KodeTipeBus As String = Nothing
    Private _KodePickup As String = Nothing
    Private _KodeDestinasi As String = Nothing
    ''' <summary>
    ''' Nullable, so an unset price can be told apart from a price of zero; HargaIsNull is True only
    ''' while no value has been assigned.
    ''' </summary>
    Private _Harga As Nullable(Of Decimal) = Nothing

    Public Property KodePerjalanan As String
        Set(ByVal value As String)
            _KodePerjalanan = value
        End Set
        Get
            Return _KodePerjalanan
        End Get
    End Property

    ''' <summary>
    ''' Each flag reads through its public property, so it reflects whatever the setter last stored;
    ''' an empty string counts as set and gives False.
    ''' </summary>
    Public ReadOnly Property KodePerjalananIsNull() As Boolean
        Get
            Return If(KodePerjalanan Is Nothing, True, False)
        End Get
    End Property

    Public Property TipeBangku As String
        Set(ByVal value As String)
            _TipeBangku = value
        End Set
        Get
            Return _TipeBangku
        End Get
    End Property

    Public ReadOnly Property TipeBangkuIsNull() As Boolean
        Get
            Return If(TipeBangku Is Nothing, True, False)
        End Get
    End Property

    Public Property KodeRute As String
        Set(ByVal value As String)
            _KodeRute = value
        End Set
        Get
            Return _KodeRute
        End Get
    End Property

    Public ReadOnly Property KodeRuteIsNull() As Boolean
        Get
            Return If(KodeRute Is Nothing, True, False)
        End Get
    End Property

    Public Property KodeTipeBus As String
        Set(ByVal value As String)
            _KodeTipeBus = value
        End Set
        Get
            Return _KodeTipeBus
        End Get
    End Property

    Public ReadOnly Property KodeTipeBusIsNull() As Boolean
        Get
            Return If(KodeTipeBus Is Nothing, True, False)
        End Get
    End Property

    Public Property KodePickup As String
        Set(ByVal value As String)
            _KodePickup = value
        End Set
        Get
            Return _KodePickup
        End Get
    End Property

    Public ReadOnly Property KodePickupIsNull() As Boolean
        Get
            Return If(KodePickup Is Nothing, True, False)
        End Get
    End Property

    Public Property KodeDestinasi As String
        Set(ByVal value As String)
            _KodeDestinasi = value
        End Set
        Get
            Return _KodeDestinasi
        End Get
    End Property

    Public ReadOnly Property KodeDestinasiIsNull() As Boolean
        Get
            Return If(KodeDestinasi Is Nothing, True, False)
        End Get
    End Property

    Public Property Harga As Nullable(Of Decimal)
        Set(ByVal value As Nullable(Of Decimal))
            _Harga = value
        End Set
        Get
            Return _Harga
        End Get
    End Property

    Public ReadOnly Property HargaIsNull() As Boolean
        Get
            Return If(Harga Is Nothing, True, False)
        End Get
    End Property

    Public ReadOnly Property RowArray() As Object()
        Get
            ' Upper bound 6 gives seven slots, one per field in declaration order, from
            ' KodePerjalanan at 0 to Harga at 6.
            Dim fields(6) As Object

            fields(0) = KodePerjalanan
            ' Only this slot and Harga turn an unset value into DBNull.Value; the other five slots
            ' keep Nothing as it is.
            fields(1) = If(TipeBangku Is Nothing, DBNull.Value, CType(TipeBangku, Object))
            fields(2) = KodeRute
            fields(3) = KodeTipeBus
            fields(4) = KodePickup
            fields(5) = KodeDestinasi
            ' CType boxes the Decimal so both branches of If share the Object type; Harga = 150000
            ' yields a boxed 150000D.
            fields(6) = If(Harga Is Nothing, DBNull.Value, CType(Harga, Object))

            ' A new array is built on every read, so assigning into the returned array leaves the
            ' row's fields unchanged.
            Return fields
        End Get
    End Property
End Class
