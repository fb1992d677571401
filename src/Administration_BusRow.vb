''' <summary>
''' Holds one record's values as settable properties, each paired with an IsNull check, and flattens
''' them into an object array through RowArray. Setters store straight into private fields without
''' validation, and every read goes back through the public properties. As a result, whatever was
''' set last is what RowArray emits, and no call order is required. Unset reference and Date? values
''' become DBNull.Value in the array, apart from three columns that are passed through unchanged.
''' </summary>
Public Class Administration_BusRow
#Region " Private Members "
    ''' <summary>
    ''' String and Date? fields start as Nothing, and the IsNull properties and RowArray both test
    ''' for Nothing to detect an absent value.
    ''' </summary>
    Private _KodeBus As String = Nothing
    Private _KodeTipeBus As String = Nothing
    Private _NoPlatKendaraan As String = Nothing
    ''' <summary>
    ''' A Date? holding no value compares Is Nothing as true, which is exactly when HasValue is
    ''' false.
    ''' </summary>
    Private _TanggalBeli As Date? = Nothing
    ''' <summary>
    ''' Assigning Nothing to an Integer stores the type's default, so this field, KapasitasBagasi
    ''' and KilometerAkhir all start at 0 rather than empty.
    ''' </summary>
    Private _KapasitasPenumpang As Integer = Nothing
    Private _KapasitasBagasi As Integer = Nothing
    Private _Merk As String = Nothing
    Private _HakKepemilikan As String = Nothing
    Private _TanggalSTNK As Date? = Nothing
    Private _Status As String = Nothing
    Private _CB As String = Nothing
    Private _CO As Date? = Nothing
    Private _MB As String = Nothing
    Private _MO As Date? = Nothing
    Private _KilometerAkhir As Integer = Nothing
#End Region

#Region " Nullable Properties "
    Public Property KodeBus() As String
        Get
            Return _KodeBus
        End Get
        Set(ByVal Value As String)
            _KodeBus = Value
        End Set
    End Property
    Public ReadOnly Property KodeBusIsNull() As Boolean
        Get
            ' IIf returns Object, which is converted back to Boolean, so the result is just
            ' KodeBus Is Nothing; an empty string counts as present.
            Return IIf(KodeBus Is Nothing, True, False)
        End Get
    End Property
    Public Property KodeTipeBus() As String
        Get
            Return _KodeTipeBus
        End Get
        Set(ByVal Value As String)
            _KodeTipeBus = Value
        End Set
    End Property
    Public ReadOnly Property KodeTipeBusIsNull() As Boolean
        Get
            Return IIf(KodeTipeBus Is Nothing, True, False)
        End Get
    End Property
    Public Property NoPlatKendaraan() As String
        Get
            Return _NoPlatKendaraan
        End Get
        Set(ByVal Value As String)
            _NoPlatKendaraan = Value
        End Set
    End Property
    Public ReadOnly Property NoPlatKendaraanIsNull() As Boolean
        Get
            Return IIf(NoPlatKendaraan Is Nothing, True, False)
        End Get
    End Property
    ''' <summary>
    ''' The setter accepts Nothing, which returns the field to the unset state that
    ''' TanggalBeliIsNull and RowArray check.
    ''' </summary>
    Public Property TanggalBeli() As Date?
        Get
            Return _TanggalBeli
        End Get
        Set(ByVal Value As Date?)
            _TanggalBeli = Value
        End Set
    End Property
    Public ReadOnly Property TanggalBeliIsNull() As Boolean
        Get
            Return IIf(TanggalBeli Is Nothing, True, False)
        End Get
    End Property
    ''' <summary>
    ''' An Integer property cannot hold Nothing, so clearing it through the setter stores 0.
    ''' </summary>
    Public Property KapasitasPenumpang() As Integer
        Get
            Return _KapasitasPenumpang
        End Get
        Set(ByVal Value As Integer)
            _KapasitasPenumpang = Value
        End Set
    End Property
    Public ReadOnly Property KapasitasPenumpangIsNull() As Boolean
        Get
            ' CObj boxes the Integer first because the Is operator needs a reference type on its
            ' left.
            Return IIf(CObj(KapasitasPenumpang) Is Nothing, True, False)
        End Get
    End Property
    Public Property KapasitasBagasi() As Integer
        Get
            Return _KapasitasBagasi
        End Get
        Set(ByVal Value As Integer)
            _KapasitasBagasi = Value
        End Set
    End Property
    Public ReadOnly Property KapasitasBagasiIsNull() As Boolean
        Get
            Return IIf(CObj(KapasitasBagasi) Is Nothing, True, False)
        End Get
    End Property
    Public Property Merk() As String
        Get
            Return _Merk
        End Get
        Set(ByVal Value As String)
            _Merk = Value
        End Set
    End Property
    Public ReadOnly Property MerkIsNull() As Boolean
        Get
            Return IIf(Merk Is Nothing, True, False)
        End Get
    End Property
    Public Property HakKepemilikan() As String
        Get
            Return _HakKepemilikan
        End Get
        Set(ByVal Value As String)
            _HakKepemilikan = Value
        End Set
    End Property
    Public ReadOnly Property HakKepemilikanIsNull() As Boolean
        Get
            Return IIf(HakKepemilikan Is Nothing, True, False)
        End Get
    End Property
    Public Property TanggalSTNK() As Date?
        Get
            Return _TanggalSTNK
        End Get
        Set(ByVal Value As Date?)
            _TanggalSTNK = Value
        End Set
    End Property
    Public ReadOnly Property TanggalSTNKIsNull() As Boolean
        Get
            Return IIf(TanggalSTNK Is Nothing, True, False)
        End Get
    End Property
    Public Property Status() As String
        Get
            Return _Status
        End Get
        Set(ByVal Value As String)
            _Status = Value
        End Set
    End Property
    Public ReadOnly Property StatusIsNull() As Boolean
        Get
            Return IIf(Status Is Nothing, True, False)
        End Get
    End Property
    ''' <summary>
    ''' CB and CO are written raw into RowArray, unlike most other properties, so leaving them unset
    ''' puts Nothing, not DBNull.Value, in the array.
    ''' </summary>
    Public Property CB() As String
        Get
            Return _CB
        End Get
        Set(ByVal Value As String)
            _CB = Value
        End Set
    End Property
    Public ReadOnly Property CBIsNull() As Boolean
        Get
            Return IIf(CB Is Nothing, True, False)
        End Get
    End Property
    Public Property CO() As Date?
        Get
            Return _CO
        End Get
        Set(ByVal Value As Date?)
            _CO = Value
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
        Set(ByVal Value As String)
            _MB = Value
        End Set
    End Property
    Public ReadOnly Property MBIsNull() As Boolean
        Get
            Return IIf(MB Is Nothing, True, False)
        End Get
    End Property
    Public Property MO() As Date?
        Get
            Return _MO
        End Get
        Set(ByVal Value As Date?)
            _MO = Value
        End Set
    End Property
    Public ReadOnly Property MOIsNull() As Boolean
        Get
            Return IIf(MO Is Nothing, True, False)
        End Get
    End Property
    ''' <summary>
    ''' KilometerAkhir follows the same Integer pattern as the capacity fields and is the last
    ''' element of RowArray.
    ''' </summary>
    Public Property KilometerAkhir() As Integer
        Get
            Return _KilometerAkhir
        End Get
        Set(ByVal Value As Integer)
            _KilometerAkhir = Value
        End Set
    End Property
    Public ReadOnly Property KilometerAkhirIsNull() As Boolean
        Get
            Return IIf(CObj(KilometerAkhir) Is Nothing, True, False)
        End Get
    End Property
#End Region

#Region " Public Properties "
    ''' <summary>
    ''' A new array is built on every read, so changing its elements does not change the row's
    ''' fields.
    ''' </summary>
    Public ReadOnly Property RowArray() As Object()
        Get
            ' Elements follow the field declaration order, so any code that reads by index depends
            ' on that order, and inserting a property shifts every later position. Each value
            ' except KodeBus, CB and CO is swapped for DBNull.Value when Nothing. IIf evaluates
            ' both branches and boxes the one it picks. For example, unset TanggalBeli gives
            ' DBNull.Value, a set TanggalBeli gives its boxed Date, and an unset KodeBus stays
            ' Nothing.
            Return New Object() {KodeBus, IIf(KodeTipeBus Is Nothing, System.DBNull.Value, KodeTipeBus), IIf(NoPlatKendaraan Is Nothing, System.DBNull.Value, NoPlatKendaraan), IIf(TanggalBeli Is Nothing, System.DBNull.Value, TanggalBeli), IIf(CObj(KapasitasPenumpang) Is Nothing, System.DBNull.Value, KapasitasPenumpang), IIf(CObj(KapasitasBagasi) Is Nothing, System.DBNull.Value, KapasitasBagasi), IIf(Merk Is Nothing, System.DBNull.Value, Merk), IIf(HakKepemilikan Is Nothing, System.DBNull.Value, HakKepemilikan), IIf(TanggalSTNK Is Nothing, System.DBNull.Value, TanggalSTNK), IIf(Status Is Nothing, System.DBNull.Value, Status), CB, CO, IIf(MB Is Nothing, System.DBNull.Value, MB), IIf(MO Is Nothing, System.DBNull.Value, MO), IIf(CObj(KilometerAkhir) Is Nothing, System.DBNull.Value, KilometerAkhir)}
        End Get
    End Property
#End Region
End Class
