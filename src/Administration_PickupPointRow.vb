''' <summary>
''' Holds one pickup point record as nine settable fields: seven String and two nullable DateTime,
''' all starting as Nothing. Each field has a read-only IsNull companion that reports whether it is
''' currently Nothing. RowArray packs the fields into an Object array in a fixed order, for
''' consumers that read values by position. Only DetailKontak, NamaPIC, MB and MO are swapped for
''' DBNull.Value when Nothing, so the other five fields reach the array as plain Nothing.
''' </summary>
Public Class Administration_PickupPointRow

    Private _KodePickup As String = Nothing
    Public Property KodePickup() As String
        Get
            Return _KodePickup
        End Get
        Set(value As String)
            _KodePickup = value
        End Set
    End Property
    Public ReadOnly Property KodePickupIsNull As Boolean
        Get
            ' IIf returns Object, which is converted back to Boolean. The result is True only for
            ' Nothing, so an empty string counts as a value and gives False.
            Return IIf(KodePickup Is Nothing, True, False)
        End Get
    End Property

    Private _PickupPoint As String = Nothing
    Public Property PickupPoint() As String
        Get
            Return _PickupPoint
        End Get
        Set(value As String)
            _PickupPoint = value
        End Set
    End Property
    Public ReadOnly Property PickupPointIsNull As Boolean
        Get
            Return IIf(PickupPoint Is Nothing, True, False)
        End Get
    End Property

    Private _AlamatPickupPoint As String = Nothing
    Public Property AlamatPickupPoint() As String
        Get
            Return _AlamatPickupPoint
        End Get
        Set(value As String)
            _AlamatPickupPoint = value
        End Set
    End Property
    Public ReadOnly Property AlamatPickupPointIsNull As Boolean
        Get
            Return IIf(AlamatPickupPoint Is Nothing, True, False)
        End Get
    End Property

    Private _DetailKontak As String = Nothing
    Public Property DetailKontak() As String
        Get
            Return _DetailKontak
        End Get
        Set(value As String)
            _DetailKontak = value
        End Set
    End Property
    Public ReadOnly Property DetailKontakIsNull As Boolean
        Get
            Return IIf(DetailKontak Is Nothing, True, False)
        End Get
    End Property

    Private _NamaPIC As String = Nothing
    Public Property NamaPIC() As String
        Get
            Return _NamaPIC
        End Get
        Set(value As String)
            _NamaPIC = value
        End Set
    End Property
    Public ReadOnly Property NamaPICIsNull As Boolean
        Get
            Return IIf(NamaPIC Is Nothing, True, False)
        End Get
    End Property

    Private _CB As String = Nothing
    Public Property CB() As String
        Get
            Return _CB
        End Get
        Set(value As String)
            _CB = value
        End Set
    End Property
    Public ReadOnly Property CBIsNull As Boolean
        Get
            Return IIf(CB Is Nothing, True, False)
        End Get
    End Property

    ''' <summary>
    ''' A nullable DateTime compares equal to Nothing when it has no value, so COIsNull below is
    ''' True exactly when CO is unset. The same applies to MO.
    ''' </summary>
    Private _CO As DateTime? = Nothing
    Public Property CO() As DateTime?
        Get
            Return _CO
        End Get
        Set(value As DateTime?)
            _CO = value
        End Set
    End Property
    Public ReadOnly Property COIsNull As Boolean
        Get
            Return IIf(CO Is Nothing, True, False)
        End Get
    End Property

    Private _MB As String = Nothing
    Public Property MB() As String
        Get
            Return _MB
        End Get
        Set(value As String)
            _MB = value
        End Set
    End Property
    Public ReadOnly Property MBIsNull As Boolean
        Get
            Return IIf(MB Is Nothing, True, False)
        End Get
    End Property

    Private _MO As DateTime? = Nothing
    Public Property MO() As DateTime?
        Get
            Return _MO
        End Get
        Set(value As DateTime?)
            _MO = value
        End Set
    End Property
    Public ReadOnly Property MOIsNull As Boolean
        Get
            Return IIf(MO Is Nothing, True, False)
        End Get
    End Property

    Public ReadOnly Property RowArray() As Object()
        Get
            ' The order is fixed: 0 KodePickup, 1 PickupPoint, 2 AlamatPickupPoint, 3
            ' DetailKontak, 4 NamaPIC, 5 CB, 6 CO, 7 MB, 8 MO. For example, if DetailKontak and CO
            ' are both Nothing, index 3 holds DBNull.Value while index 6 holds Nothing. IIf
            ' evaluates both branches, which here just reads properties.
            Return {KodePickup, PickupPoint, AlamatPickupPoint, IIf(DetailKontak Is Nothing, DBNull.Value, DetailKontak), IIf(NamaPIC Is Nothing, DBNull.Value, NamaPIC), CB, CO, IIf(MB Is Nothing, DBNull.Value, MB), IIf(MO Is Nothing, DBNull.Value, MO)}
        End Get
    End Property

End Class
