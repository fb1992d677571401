Option Explicit On

''' <summary>
''' Holds one record's 23 values as properties, each with an IsNull companion, and RowArray flattens
''' them into an object array in a fixed order.
''' </summary>
Public Class View_JadwalRow
    ''' <summary>
    ''' Every backing field starts as Nothing, so a fresh instance reports True from each IsNull
    ''' property until a value is set.
    ''' </summary>
    Private _KodePerjalanan As String = Nothing
    Private _KodeRute As String = Nothing
    Private _KodeBus As String = Nothing
    Private _KodeDriver As String = Nothing
    Private _KodeKenek As String = Nothing
    ''' <summary>
    ''' For Nullable(Of DateTime) fields Nothing means HasValue is False, so Is Nothing on them
    ''' tests for an absent value.
    ''' </summary>
    Private _WaktuKeberangkatan As Nullable(Of DateTime) = Nothing
    Private _WaktuSampai As Nullable(Of DateTime) = Nothing
    Private _Catatan As String = Nothing
    Private _KodeDriver2 As String = Nothing
    Private _Status As String = Nothing
    Private _CB As String = Nothing
    Private _CO As Nullable(Of DateTime) = Nothing
    Private _MB As String = Nothing
    Private _MO As Nullable(Of DateTime) = Nothing
    Private _OpenAPI As String = Nothing
    Private _KodeJadwalRute As String = Nothing
    Private _Tripcode As String = Nothing
    Private _KodeRestoran As String = Nothing
    Private _WaktuTibaRestoran As Nullable(Of DateTime) = Nothing
    ''' <summary>
    ''' Harga and PotonganHarga are nullable Decimal, keeping exact decimal values and allowing an
    ''' absent amount.
    ''' </summary>
    Private _Harga As Nullable(Of Decimal) = Nothing
    Private _PotonganHarga As Nullable(Of Decimal) = Nothing
    Private _TipeBangku As String = Nothing
    ''' <summary>
    ''' Declared without a type, this field is Object, so RN accepts a value of any type.
    ''' </summary>
    Private _RN = Nothing
    '===================================================================================================
    ' Property
    '===================================================================================================
    Public Property KodePerjalanan() As String
        Get
            Return _KodePerjalanan
        End Get
        Set(value As String)
            ' Stored unchecked; RowArray puts this at index 0 without DBNull substitution, so
            ' Nothing stays Nothing there.
            _KodePerjalanan = value
        End Set
    End Property

    Public ReadOnly Property KodePerjalananIsNull() As Boolean
        Get
            ' True only for a Nothing reference; any string value, whatever its content, counts as
            ' present.
            Return IIf(Me.KodePerjalanan Is Nothing, True, False)
        End Get
    End Property

    '===================================================================================================
    ' Property
    '===================================================================================================
    Public Property KodeRute() As String
        Get
            ' Like KodePerjalanan, this value goes to RowArray index 1 unconverted, so a missing
            ' value stays Nothing rather than DBNull.
            Return _KodeRute
        End Get
        Set(value As String)
            _KodeRute = value
        End Set
    End Property

    Public ReadOnly Property KodeRuteIsNull() As Boolean
        Get
            ' Reads through the property getter, so it reflects whatever the setter last stored.
            Return IIf(Me.KodeRute Is Nothing, True, False)
        End Get
    End Property

    '===================================================================================================
    ' Property
    '===================================================================================================
    Public Property KodeBus() As String
        Get
            ' From this property on, RowArray swaps Nothing for DBNull.Value; KodeBus lands at
            ' index 2.
            Return _KodeBus
        End Get
        Set(value As String)
            _KodeBus = value
        End Set
    End Property

    Public ReadOnly Property KodeBusIsNull() As Boolean
        Get
            ' Uses the same null test RowArray applies at index 2, so True here means that slot
            ' holds DBNull.Value.
            Return IIf(Me.KodeBus Is Nothing, True, False)
        End Get
    End Property

    '===================================================================================================
    ' Property
    '===================================================================================================
    Public Property KodeDriver() As String
        Get
            ' Stored without checks; RowArray index 3.
            Return _KodeDriver
        End Get
        Set(value As String)
            _KodeDriver = value
        End Set
    End Property

    Public ReadOnly Property KodeDriverIsNull() As Boolean
        Get
            ' True means RowArray index 3 holds DBNull.Value.
            Return IIf(Me.KodeDriver Is Nothing, True, False)
        End Get
    End Property

    '===================================================================================================
    ' Property
    '===================================================================================================
    Public Property KodeKenek() As String
        Get
            ' RowArray index 4, DBNull.Value when unset.
            Return _KodeKenek
        End Get
        Set(value As String)
            _KodeKenek = value
        End Set
    End Property

    Public ReadOnly Property KodeKenekIsNull() As Boolean
        Get
            ' Mirrors the DBNull test RowArray makes for index 4.
            Return IIf(Me.KodeKenek Is Nothing, True, False)
        End Get
    End Property

    '===================================================================================================
    ' Property
    '===================================================================================================
    Public Property WaktuKeberangkatan() As Nullable(Of DateTime)
        Get
            ' Returns the Nullable as is; callers must test HasValue or WaktuKeberangkatanIsNull
            ' before reading Value.
            Return _WaktuKeberangkatan
        End Get
        Set(value As Nullable(Of DateTime))
            _WaktuKeberangkatan = value
        End Set
    End Property

    Public ReadOnly Property WaktuKeberangkatanIsNull() As Boolean
        Get
            ' Is Nothing on a Nullable(Of DateTime) is True when HasValue is False.
            Return IIf(Me.WaktuKeberangkatan Is Nothing, True, False)
        End Get
    End Property

    '===================================================================================================
    ' Property
    '===================================================================================================
    Public Property WaktuSampai() As Nullable(Of DateTime)
        Get
            ' At RowArray index 6 a set value is boxed as a plain DateTime, not a Nullable.
            Return _WaktuSampai
        End Get
        Set(value As Nullable(Of DateTime))
            _WaktuSampai = value
        End Set
    End Property

    Public ReadOnly Property WaktuSampaiIsNull() As Boolean
        Get
            ' True when no value has been set or Nothing was assigned back.
            Return IIf(Me.WaktuSampai Is Nothing, True, False)
        End Get
    End Property

    '===================================================================================================
    ' Property
    '===================================================================================================
    Public Property Catatan() As String
        Get
            ' Free text with no length limit applied here; RowArray index 7.
            Return _Catatan
        End Get
        Set(value As String)
            _Catatan = value
        End Set
    End Property

    Public ReadOnly Property CatatanIsNull() As Boolean
        Get
            ' A Nothing reference only; the string content is not inspected.
            Return IIf(Me.Catatan Is Nothing, True, False)
        End Get
    End Property

    '===================================================================================================
    ' Property
    '===================================================================================================
    Public Property KodeDriver2() As String
        Get
            ' Independent of KodeDriver; neither setter touches the other. RowArray index 8.
            Return _KodeDriver2
        End Get
        Set(value As String)
            _KodeDriver2 = value
        End Set
    End Property

    Public ReadOnly Property KodeDriver2IsNull() As Boolean
        Get
            ' True when RowArray index 8 will hold DBNull.Value.
            Return IIf(Me.KodeDriver2 Is Nothing, True, False)
        End Get
    End Property

    '===================================================================================================
    ' Property
    '===================================================================================================
    Public Property Status() As String
        Get
            ' The setter accepts any string; RowArray index 9.
            Return _Status
        End Get
        Set(value As String)
            _Status = value
        End Set
    End Property

    Public ReadOnly Property StatusIsNull() As Boolean
        Get
            ' Status is null only when Nothing, the default for a new instance.
            Return IIf(Me.Status Is Nothing, True, False)
        End Get
    End Property

    '===================================================================================================
    ' Property
    '===================================================================================================
    Public Property CB() As String
        Get
            ' Plain string storage; RowArray index 10.
            Return _CB
        End Get
        Set(value As String)
            _CB = value
        End Set
    End Property

    Public ReadOnly Property CBIsNull() As Boolean
        Get
            ' True until CB is assigned a string reference.
            Return IIf(Me.CB Is Nothing, True, False)
        End Get
    End Property

    '===================================================================================================
    ' Property
    '===================================================================================================
    Public Property CO() As Nullable(Of DateTime)
        Get
            ' Nullable DateTime at RowArray index 11, boxed as DateTime when set.
            Return _CO
        End Get
        Set(value As Nullable(Of DateTime))
            _CO = value
        End Set
    End Property

    Public ReadOnly Property COIsNull() As Boolean
        Get
            ' True while CO has no value.
            Return IIf(Me.CO Is Nothing, True, False)
        End Get
    End Property

    '===================================================================================================
    ' Property
    '===================================================================================================
    Public Property MB() As String
        Get
            ' String at RowArray index 12.
            Return _MB
        End Get
        Set(value As String)
            _MB = value
        End Set
    End Property

    Public ReadOnly Property MBIsNull() As Boolean
        Get
            ' Drives the same DBNull choice RowArray makes for index 12.
            Return IIf(Me.MB Is Nothing, True, False)
        End Get
    End Property

    '===================================================================================================
    ' Property
    '===================================================================================================
    Public Property MO() As Nullable(Of DateTime)
        Get
            ' Nullable DateTime at RowArray index 13.
            Return _MO
        End Get
        Set(value As Nullable(Of DateTime))
            _MO = value
        End Set
    End Property

    Public ReadOnly Property MOIsNull() As Boolean
        Get
            ' True when MO has no value, which RowArray sends as DBNull.Value.
            Return IIf(Me.MO Is Nothing, True, False)
        End Get
    End Property


    '===================================================================================================
    ' Property
    '===================================================================================================
    Public Property OpenAPI() As String
        Get
            ' Stored as text, whatever it holds; RowArray index 14.
            Return _OpenAPI
        End Get
        Set(value As String)
            _OpenAPI = value
        End Set
    End Property

    Public ReadOnly Property OpenAPIIsNull() As Boolean
        Get
            ' Null only for Nothing, matching the RowArray test for index 14.
            Return IIf(Me.OpenAPI Is Nothing, True, False)
        End Get
    End Property

    '===================================================================================================
    ' Property
    '===================================================================================================
    Public Property KodeJadwalRute() As String
        Get
            ' Kept independent of KodeRute; RowArray index 15.
            Return _KodeJadwalRute
        End Get
        Set(value As String)
            _KodeJadwalRute = value
        End Set
    End Property

    Public ReadOnly Property KodeJadwalRuteIsNull() As Boolean
        Get
            ' True means index 15 of RowArray is DBNull.Value.
            Return IIf(Me.KodeJadwalRute Is Nothing, True, False)
        End Get
    End Property

    '===================================================================================================
    ' Property
    '===================================================================================================
    Public Property Tripcode() As String
        Get
            ' Stored unchecked; RowArray index 16.
            Return _Tripcode
        End Get
        Set(value As String)
            _Tripcode = value
        End Set
    End Property

    Public ReadOnly Property TripcodeIsNull() As Boolean
        Get
            ' Defaults to True for a new instance, since the field starts as Nothing.
            Return IIf(Me.Tripcode Is Nothing, True, False)
        End Get
    End Property

    '===================================================================================================
    ' Property
    '===================================================================================================
    Public Property KodeRestoran() As String
        Get
            ' String at RowArray index 17.
            Return _KodeRestoran
        End Get
        Set(value As String)
            _KodeRestoran = value
        End Set
    End Property

    Public ReadOnly Property KodeRestoranIsNull() As Boolean
        Get
            ' Matches the DBNull decision RowArray makes for index 17.
            Return IIf(Me.KodeRestoran Is Nothing, True, False)
        End Get
    End Property

    '===================================================================================================
    ' Property
    '===================================================================================================
    Public Property WaktuTibaRestoran() As Nullable(Of DateTime)
        Get
            ' Nullable DateTime at RowArray index 18, boxed as DateTime when set.
            Return _WaktuTibaRestoran
        End Get
        Set(value As Nullable(Of DateTime))
            _WaktuTibaRestoran = value
        End Set
    End Property

    Public ReadOnly Property WaktuTibaRestoranIsNull() As Boolean
        Get
            ' True when the nullable has no value.
            Return IIf(Me.WaktuTibaRestoran Is Nothing, True, False)
        End Get
    End Property

    '===================================================================================================
    ' Property
    '===================================================================================================
    Public Property Harga() As Nullable(Of Decimal)
        Get
            ' Decimal at RowArray index 19; when Harga holds 150000 the slot holds a boxed Decimal
            ' 150000, and when unset it holds DBNull.Value.
            Return _Harga
        End Get
        Set(value As Nullable(Of Decimal))
            _Harga = value
        End Set
    End Property

    Public ReadOnly Property HargaIsNull() As Boolean
        Get
            ' True only when no amount is set; a zero amount still counts as set.
            Return IIf(Me.Harga Is Nothing, True, False)
        End Get
    End Property

    '===================================================================================================
    ' Property
    '===================================================================================================
    Public Property PotonganHarga() As Nullable(Of Decimal)
        Get
            ' Stored separately from Harga and not combined with it here; RowArray index 20.
            Return _PotonganHarga
        End Get
        Set(value As Nullable(Of Decimal))
            _PotonganHarga = value
        End Set
    End Property

    Public ReadOnly Property PotonganHargaIsNull() As Boolean
        Get
            ' A zero PotonganHarga counts as set; only an absent value gives True.
            Return IIf(Me.PotonganHarga Is Nothing, True, False)
        End Get
    End Property

    '===================================================================================================
    ' Property
    '===================================================================================================
    Public Property TipeBangku() As String
        Get
            ' String at RowArray index 21.
            Return _TipeBangku
        End Get
        Set(value As String)
            _TipeBangku = value
        End Set
    End Property

    Public ReadOnly Property TipeBangkuIsNull() As Boolean
        Get
            ' True means RowArray index 21 holds DBNull.Value.
            Return IIf(Me.TipeBangku Is Nothing, True, False)
        End Get
    End Property

    '===================================================================================================
    ' Property
    '===================================================================================================
    Public Property RN() As Object
        Get
            ' Returns the Object as stored, with no conversion; RowArray index 22.
            Return _RN
        End Get
        Set(value As Object)
            _RN = value
        End Set
    End Property

    Public ReadOnly Property RNIsNull() As Boolean
        Get
            ' A boxed value of any type counts as present, including a DBNull.Value assigned
            ' directly.
            Return IIf(Me.RN Is Nothing, True, False)
        End Get
    End Property

    Public ReadOnly Property RowArray() As Object()
        Get
            ' Upper bound 22 gives 23 slots, one per property in declaration order.
            Dim RetArray(22) As Object

            ' Slots 0 and 1 keep Nothing as Nothing, while slots 2 to 22 replace Nothing with
            ' DBNull.Value.
            RetArray(0) = Me.KodePerjalanan
            RetArray(1) = Me.KodeRute
            RetArray(2) = IIf(Me.KodeBus Is Nothing, DBNull.Value, Me.KodeBus)
            RetArray(3) = IIf(Me.KodeDriver Is Nothing, DBNull.Value, Me.KodeDriver)
            RetArray(4) = IIf(Me.KodeKenek Is Nothing, DBNull.Value, Me.KodeKenek)
            ' IIf returns Object, so a Nullable with a value is boxed as its underlying DateTime
            ' here and at slots 6, 11, 13 and 18, and as Decimal at 19 and 20.
            RetArray(5) = IIf(Me.WaktuKeberangkatan Is Nothing, DBNull.Value, Me.WaktuKeberangkatan)
            RetArray(6) = IIf(Me.WaktuSampai Is Nothing, DBNull.Value, Me.WaktuSampai)
            RetArray(7) = IIf(Me.Catatan Is Nothing, DBNull.Value, Me.Catatan)
            RetArray(8) = IIf(Me.KodeDriver2 Is Nothing, DBNull.Value, Me.KodeDriver2)
            RetArray(9) = IIf(Me.Status Is Nothing, DBNull.Value, Me.Status)
            RetArray(10) = IIf(Me.CB Is Nothing, DBNull.Value, Me.CB)
            RetArray(11) = IIf(Me.CO Is Nothing, DBNull.Value, Me.CO)
            RetArray(12) = IIf(Me.MB Is Nothing, DBNull.Value, Me.MB)
            RetArray(13) = IIf(Me.MO Is Nothing, DBNull.Value, Me.MO)
            RetArray(14) = IIf(Me.OpenAPI Is Nothing, DBNull.Value, Me.OpenAPI)
            RetArray(15) = IIf(Me.KodeJadwalRute Is Nothing, DBNull.Value, Me.KodeJadwalRute)
            RetArray(16) = IIf(Me.Tripcode Is Nothing, DBNull.Value, Me.Tripcode)
            RetArray(17) = IIf(Me.KodeRestoran Is Nothing, DBNull.Value, Me.KodeRestoran)
            RetArray(18) = IIf(Me.WaktuTibaRestoran Is Nothing, DBNull.Value, Me.WaktuTibaRestoran)
            RetArray(19) = IIf(Me.Harga Is Nothing, DBNull.Value, Me.Harga)
            RetArray(20) = IIf(Me.PotonganHarga Is Nothing, DBNull.Value, Me.PotonganHarga)
            RetArray(21) = IIf(Me.TipeBangku Is Nothing, DBNull.Value, Me.TipeBangku)
            RetArray(22) = IIf(Me.RN Is Nothing, DBNull.Value, Me.RN)

            ' A new array is built on every read, so changing its slots does not change this
            ' instance's properties.
            Return RetArray
        End Get
    End Property

End Class
