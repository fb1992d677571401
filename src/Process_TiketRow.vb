''' <summary>
''' Holds the values of one ticket record in 27 private fields. Each field has a read-write property
''' and a read-only companion property that reports whether the value is Nothing. Setters store
''' whatever they receive without any checks, so a new object starts with every field unset and can
''' hold any mix of set and unset values. RowArray turns the current state into an Object array in
''' declaration order. In all positions except the first three, it replaces unset values with
''' DBNull.Value, the marker ADO.NET uses for a database null. No member has to be called before
''' another, and RowArray reflects whatever has been assigned at the moment it is read.
''' </summary>
Public Class Process_TiketRow
    ''' <summary>
    ''' Every field starts as Nothing. For the Nullable(Of Decimal) and Nullable(Of DateTime) fields
    ''' this means HasValue is False, not a zero amount or DateTime.MinValue.
    ''' </summary>
    Private _KodeTiket As String = Nothing
    Private _KodePerjalanan As String = Nothing
    Private _NomorBangku As String = Nothing
    Private _NamaPenumpang As String = Nothing
    Private _NoHP As String = Nothing
    ''' <summary>
    ''' Harga is the only numeric field, and it is the only field whose RowArray element can be a
    ''' boxed Decimal.
    ''' </summary>
    Private _Harga As Nullable(Of Decimal) = Nothing
    Private _ScanTiket As String = Nothing
    Private _TanggalScan As Nullable(Of DateTime) = Nothing
    Private _ScanTiketBy As String = Nothing
    Private _KodePickup As String = Nothing
    Private _KodeDestinasi As String = Nothing
    Private _KodeAgen As String = Nothing
    Private _ScanCheckPoint As String = Nothing
    Private _TanggalScanCP As Nullable(Of DateTime) = Nothing
    Private _ScanCheckPointBy As String = Nothing
    Private _ScanKuponMakan As String = Nothing
    Private _TanggalScanKM As Nullable(Of DateTime) = Nothing
    Private _ScanKuponMakanBy As String = Nothing
    Private _Refund As String = Nothing
    Private _CB As String = Nothing
    Private _CO As Nullable(Of DateTime) = Nothing
    Private _MB As String = Nothing
    Private _MO As Nullable(Of DateTime) = Nothing
    Private _BookingId As String = Nothing
    Private _BookingStatus As String = Nothing
    Private _IdentityNo As String = Nothing
    Private _IdentityType As String = Nothing

    ''' <summary>
    ''' This is a plain pass-through property, and the same getter and setter shape repeats for
    ''' every field below. Assigning Nothing through any setter is how a value is cleared back to
    ''' unset, which both the IsNull companion and RowArray then report.
    ''' </summary>
    Public Property KodeTiket() As String
        Get
            Return _KodeTiket
        End Get
        Set(value As String)
            _KodeTiket = value
        End Set
    End Property
    Public ReadOnly Property KodeTiketIsNull() As Boolean
        Get
            ' IIf returns Object, so the result is converted back to Boolean on return. Both
            ' branches are constants, so IIf evaluating both arguments costs nothing here. The
            ' test reads the property rather than the field, so a change to the getter would also
            ' change what this reports.
            Return IIf(KodeTiket Is Nothing, True, False)
        End Get
    End Property
    Public Property KodePerjalanan() As String
        Get
            Return _KodePerjalanan
        End Get
        Set(value As String)
            _KodePerjalanan = value
        End Set
    End Property
    Public ReadOnly Property KodePerjalananIsNull() As Boolean
        Get
            Return IIf(KodePerjalanan Is Nothing, True, False)
        End Get
    End Property
    Public Property NomorBangku() As String
        Get
            Return _NomorBangku
        End Get
        Set(value As String)
            _NomorBangku = value
        End Set
    End Property
    Public ReadOnly Property NomorBangkuIsNull() As Boolean
        Get
            Return IIf(NomorBangku Is Nothing, True, False)
        End Get
    End Property
    Public Property NamaPenumpang() As String
        Get
            Return _NamaPenumpang
        End Get
        Set(value As String)
            _NamaPenumpang = value
        End Set
    End Property
    Public ReadOnly Property NamaPenumpangIsNull() As Boolean
        Get
            Return IIf(NamaPenumpang Is Nothing, True, False)
        End Get
    End Property
    Public Property NoHP() As String
        Get
            Return _NoHP
        End Get
        Set(value As String)
            _NoHP = value
        End Set
    End Property
    Public ReadOnly Property NoHPIsNull() As Boolean
        Get
            Return IIf(NoHP Is Nothing, True, False)
        End Get
    End Property
    ''' <summary>
    ''' Nullable(Of Decimal) lets "no price recorded" be told apart from a price of zero.
    ''' </summary>
    Public Property Harga() As Nullable(Of Decimal)
        Get
            Return _Harga
        End Get
        Set(value As Nullable(Of Decimal))
            _Harga = value
        End Set
    End Property
    Public ReadOnly Property HargaIsNull() As Boolean
        Get
            ' For a Nullable value, Is Nothing is true only when HasValue is False. A Harga of 0
            ' therefore counts as set, so HargaIsNull returns False and RowArray places a boxed 0
            ' rather than DBNull.Value.
            Return IIf(Harga Is Nothing, True, False)
        End Get
    End Property
    ''' <summary>
    ''' ScanTiket, TanggalScan and ScanTiketBy are independent fields. Setting one neither sets nor
    ''' clears the other two, so any combination of them can be present.
    ''' </summary>
    Public Property ScanTiket() As String
        Get
            Return _ScanTiket
        End Get
        Set(value As String)
            _ScanTiket = value
        End Set
    End Property
    Public ReadOnly Property ScanTiketIsNull() As Boolean
        Get
            Return IIf(ScanTiket Is Nothing, True, False)
        End Get
    End Property
    ''' <summary>
    ''' As with every date field here, an unset TanggalScan reaches RowArray as DBNull.Value. A set
    ''' value reaches it as a boxed DateTime.
    ''' </summary>
    Public Property TanggalScan() As Nullable(Of DateTime)
        Get
            Return _TanggalScan
        End Get
        Set(value As Nullable(Of DateTime))
            _TanggalScan = value
        End Set
    End Property
    Public ReadOnly Property TanggalScanIsNull() As Boolean
        Get
            Return IIf(TanggalScan Is Nothing, True, False)
        End Get
    End Property
    Public Property ScanTiketBy() As String
        Get
            Return _ScanTiketBy
        End Get
        Set(value As String)
            _ScanTiketBy = value
        End Set
    End Property
    Public ReadOnly Property ScanTiketByIsNull() As Boolean
        Get
            Return IIf(ScanTiketBy Is Nothing, True, False)
        End Get
    End Property
    ''' <summary>
    ''' KodePickup, KodeDestinasi and KodeAgen are stored as given, and no lookup or format check is
    ''' made against other fields.
    ''' </summary>
    Public Property KodePickup() As String
        Get
            Return _KodePickup
        End Get
        Set(value As String)
            _KodePickup = value
        End Set
    End Property
    Public ReadOnly Property KodePickupIsNull() As Boolean
        Get
            Return IIf(KodePickup Is Nothing, True, False)
        End Get
    End Property
    Public Property KodeDestinasi() As String
        Get
            Return _KodeDestinasi
        End Get
        Set(value As String)
            _KodeDestinasi = value
        End Set
    End Property
    Public ReadOnly Property KodeDestinasiIsNull() As Boolean
        Get
            Return IIf(KodeDestinasi Is Nothing, True, False)
        End Get
    End Property
    Public Property KodeAgen() As String
        Get
            Return _KodeAgen
        End Get
        Set(value As String)
            _KodeAgen = value
        End Set
    End Property
    Public ReadOnly Property KodeAgenIsNull() As Boolean
        Get
            Return IIf(KodeAgen Is Nothing, True, False)
        End Get
    End Property
    ''' <summary>
    ''' ScanCheckPoint, TanggalScanCP and ScanCheckPointBy follow the same three-field scan pattern
    ''' as ScanTiket, again with nothing tying the three together.
    ''' </summary>
    Public Property ScanCheckPoint() As String
        Get
            Return _ScanCheckPoint
        End Get
        Set(value As String)
            _ScanCheckPoint = value
        End Set
    End Property
    Public ReadOnly Property ScanCheckPointIsNull() As Boolean
        Get
            Return IIf(ScanCheckPoint Is Nothing, True, False)
        End Get
    End Property
    Public Property TanggalScanCP() As Nullable(Of DateTime)
        Get
            Return _TanggalScanCP
        End Get
        Set(value As Nullable(Of DateTime))
            _TanggalScanCP = value
        End Set
    End Property
    Public ReadOnly Property TanggalScanCPIsNull() As Boolean
        Get
            Return IIf(TanggalScanCP Is Nothing, True, False)
        End Get
    End Property
    Public Property ScanCheckPointBy() As String
        Get
            Return _ScanCheckPointBy
        End Get
        Set(value As String)
            _ScanCheckPointBy = value
        End Set
    End Property
    Public ReadOnly Property ScanCheckPointByIsNull() As Boolean
        Get
            Return IIf(ScanCheckPointBy Is Nothing, True, False)
        End Get
    End Property
    ''' <summary>
    ''' ScanKuponMakan, TanggalScanKM and ScanKuponMakanBy form a third independent scan triple of
    ''' the same shape.
    ''' </summary>
    Public Property ScanKuponMakan() As String
        Get
            Return _ScanKuponMakan
        End Get
        Set(value As String)
            _ScanKuponMakan = value
        End Set
    End Property
    Public ReadOnly Property ScanKuponMakanIsNull() As Boolean
        Get
            Return IIf(ScanKuponMakan Is Nothing, True, False)
        End Get
    End Property
    Public Property TanggalScanKM() As Nullable(Of DateTime)
        Get
            Return _TanggalScanKM
        End Get
        Set(value As Nullable(Of DateTime))
            _TanggalScanKM = value
        End Set
    End Property
    Public ReadOnly Property TanggalScanKMIsNull() As Boolean
        Get
            Return IIf(TanggalScanKM Is Nothing, True, False)
        End Get
    End Property
    Public Property ScanKuponMakanBy() As String
        Get
            Return _ScanKuponMakanBy
        End Get
        Set(value As String)
            _ScanKuponMakanBy = value
        End Set
    End Property
    Public ReadOnly Property ScanKuponMakanByIsNull() As Boolean
        Get
            Return IIf(ScanKuponMakanBy Is Nothing, True, False)
        End Get
    End Property
    ''' <summary>
    ''' Refund is held as a string, not a Boolean. Any value other than Nothing, including any text,
    ''' counts as set for RefundIsNull.
    ''' </summary>
    Public Property Refund() As String
        Get
            Return _Refund
        End Get
        Set(value As String)
            _Refund = value
        End Set
    End Property
    Public ReadOnly Property RefundIsNull() As Boolean
        Get
            Return IIf(Refund Is Nothing, True, False)
        End Get
    End Property
    ''' <summary>
    ''' CB, CO, MB and MO follow the same pattern. CB and MB hold strings, and CO and MO hold
    ''' nullable DateTime values that become DBNull.Value in RowArray when unset.
    ''' </summary>
    Public Property CB() As String
        Get
            Return _CB
        End Get
        Set(value As String)
            _CB = value
        End Set
    End Property
    Public ReadOnly Property CBIsNull() As Boolean
        Get
            Return IIf(CB Is Nothing, True, False)
        End Get
    End Property
    Public Property CO() As Nullable(Of DateTime)
        Get
            Return _CO
        End Get
        Set(value As Nullable(Of DateTime))
            _CO = value
        End Set
    End Property
    Public ReadOnly Property COIsNull() As Boolean
        Get
            Return IIf(CO Is Nothing, True, False)
        End Get
    End Property
    Public Property MB() As String
        Get
            Return _MB
        End Get
        Set(value As String)
            _MB = value
        End Set
    End Property
    Public ReadOnly Property MBIsNull() As Boolean
        Get
            Return IIf(MB Is Nothing, True, False)
        End Get
    End Property
    Public Property MO() As Nullable(Of DateTime)
        Get
            Return _MO
        End Get
        Set(value As Nullable(Of DateTime))
            _MO = value
        End Set
    End Property
    Public ReadOnly Property MOIsNull() As Boolean
        Get
            Return IIf(MO Is Nothing, True, False)
        End Get
    End Property
    ''' <summary>
    ''' BookingId, BookingStatus, IdentityNo and IdentityType are the last four fields. They occupy
    ''' indexes 23 through 26 of RowArray.
    ''' </summary>
    Public Property BookingId() As String
        Get
            Return _BookingId
        End Get
        Set(value As String)
            _BookingId = value
        End Set
    End Property
    Public ReadOnly Property BookingIdIsNull() As Boolean
        Get
            Return IIf(BookingId Is Nothing, True, False)
        End Get
    End Property
    Public Property BookingStatus() As String
        Get
            Return _BookingStatus
        End Get
        Set(value As String)
            _BookingStatus = value
        End Set
    End Property
    Public ReadOnly Property BookingStatusIsNull() As Boolean
        Get
            Return IIf(BookingStatus Is Nothing, True, False)
        End Get
    End Property
    Public Property IdentityNo() As String
        Get
            Return _IdentityNo
        End Get
        Set(value As String)
            _IdentityNo = value
        End Set
    End Property
    Public ReadOnly Property IdentityNoIsNull() As Boolean
        Get
            Return IIf(IdentityNo Is Nothing, True, False)
        End Get
    End Property
    Public Property IdentityType() As String
        Get
            Return _IdentityType
        End Get
        Set(value As String)
            _IdentityType = value
        End Set
    End Property
    ''' <summary>
    ''' IdentityType is the last field and supplies the final element of RowArray, at index 26.
    ''' </summary>
    Public ReadOnly Property IdentityTypeIsNull() As Boolean
        Get
            Return IIf(IdentityType Is Nothing, True, False)
        End Get
    End Property
    ''' <summary>
    ''' Each read builds a new 27-element array with one element per field, in the order the fields
    ''' are declared. Index 0 is KodeTiket and index 26 is IdentityType. Writing into the returned
    ''' array does not change the object's fields. Inserting an element anywhere except the end
    ''' shifts every later index by one.
    ''' </summary>
    Public ReadOnly Property RowArray() As Object()
        Get
            ' The first three values are placed as they are, so an unset KodeTiket, KodePerjalanan
            ' or NomorBangku appears as Nothing rather than DBNull.Value. Every later position
            ' goes through IIf and becomes DBNull.Value when unset. Each of those properties is
            ' read twice, once for the test and once as the IIf argument, which is harmless
            ' because the getters have no side effects. A Nullable that has a value is boxed as
            ' its underlying type. For example, Harga set to 150000 puts a boxed Decimal 150000 at
            ' index 5, while an unset TanggalScan puts DBNull.Value at index 7.
            Return New Object() {Me.KodeTiket, Me.KodePerjalanan, Me.NomorBangku, IIf(Me.NamaPenumpang Is Nothing, DBNull.Value, Me.NamaPenumpang), IIf(Me.NoHP Is Nothing, DBNull.Value, Me.NoHP), IIf(Me.Harga Is Nothing, DBNull.Value, Me.Harga), IIf(Me.ScanTiket Is Nothing, DBNull.Value, Me.ScanTiket), IIf(Me.TanggalScan Is Nothing, DBNull.Value, Me.TanggalScan), IIf(Me.ScanTiketBy Is Nothing, DBNull.Value, Me.ScanTiketBy), IIf(Me.KodePickup Is Nothing, DBNull.Value, Me.KodePickup), IIf(Me.KodeDestinasi Is Nothing, DBNull.Value, Me.KodeDestinasi), IIf(Me.KodeAgen Is Nothing, DBNull.Value, Me.KodeAgen), IIf(Me.ScanCheckPoint Is Nothing, DBNull.Value, Me.ScanCheckPoint), IIf(Me.TanggalScanCP Is Nothing, DBNull.Value, Me.TanggalScanCP), IIf(Me.ScanCheckPointBy Is Nothing, DBNull.Value, Me.ScanCheckPointBy), IIf(Me.ScanKuponMakan Is Nothing, DBNull.Value, Me.ScanKuponMakan), IIf(Me.TanggalScanKM Is Nothing, DBNull.Value, Me.TanggalScanKM), IIf(Me.ScanKuponMakanBy Is Nothing, DBNull.Value, Me.ScanKuponMakanBy), IIf(Me.Refund Is Nothing, DBNull.Value, Me.Refund), IIf(Me.CB Is Nothing, DBNull.Value, Me.CB), IIf(Me.CO Is Nothing, DBNull.Value, Me.CO), IIf(Me.MB Is Nothing, DBNull.Value, Me.MB), IIf(Me.MO Is Nothing, DBNull.Value, Me.MO), IIf(Me.BookingId Is Nothing, DBNull.Value, Me.BookingId), IIf(Me.BookingStatus Is Nothing, DBNull.Value, Me.BookingStatus), IIf(Me.IdentityNo Is Nothing, DBNull.Value, Me.IdentityNo), IIf(Me.IdentityType Is Nothing, DBNull.Value, Me.IdentityType)}
        End Get
    End Property
End Class
