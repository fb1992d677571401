''' <summary>
''' Holds the values of one route row as fifteen settable properties: strings for text columns, and
''' Nullable values for the decimal and date-time columns. Each one starts as Nothing. Each value
''' has a read-only IsNull companion that reports whether it is currently Nothing, so callers can
''' test for absence without unwrapping a Nullable. RowArray reads all fifteen properties when it is
''' called and returns them in a fixed order, replacing Nothing with DBNull.Value in the positions
''' it checks.
''' </summary>
Public Class Administration_RuteLayananRow
  ''' <summary>
  ''' Every backing field starts as Nothing, so a new row reports true from every IsNull property
  ''' until a value is assigned.
  ''' </summary>
  Private _KodeRute As String = Nothing
  Public Property KodeRute() As String
    Get
      Return _KodeRute
    End Get
    Set(ByVal value As String)
      _KodeRute = value
    End Set
  End Property
  Public ReadOnly Property KodeRuteIsNull() As Boolean
    Get
      ' IIf returns Object, which converts back to Boolean here; the test is a plain reference
      ' check against Nothing.
      Return IIf(KodeRute Is Nothing, True, False)
    End Get
  End Property

  Private _KodeTipeBus As String = Nothing
  Public Property KodeTipeBus() As String
    Get
      Return _KodeTipeBus
    End Get
    Set(ByVal value As String)
      _KodeTipeBus = value
    End Set
  End Property
  Public ReadOnly Property KodeTipeBusIsNull() As Boolean
    Get
      Return IIf(KodeTipeBus Is Nothing, True, False)
    End Get
  End Property

  Private _Origin As String = Nothing
  Public Property Origin() As String
    Get
      Return _Origin
    End Get
    Set(ByVal value As String)
      _Origin = value
    End Set
  End Property
  Public ReadOnly Property OriginIsNull() As Boolean
    Get
      Return IIf(Origin Is Nothing, True, False)
    End Get
  End Property

  Private _Destination As String = Nothing
  Public Property Destination() As String
    Get
      Return _Destination
    End Get
    Set(ByVal value As String)
      _Destination = value
    End Set
  End Property
  Public ReadOnly Property DestinationIsNull() As Boolean
    Get
      Return IIf(Destination Is Nothing, True, False)
    End Get
  End Property

  ''' <summary>
  ''' This is a Nullable decimal so the value can be left unset; assigning Nothing clears HasValue
  ''' and makes HargaRekomendasiIsNull true.
  ''' </summary>
  Private _HargaRekomendasi As Nullable(Of Decimal) = Nothing
  Public Property HargaRekomendasi() As Nullable(Of Decimal)
    Get
      Return _HargaRekomendasi
    End Get
    Set(ByVal value As Nullable(Of Decimal))
      _HargaRekomendasi = value
    End Set
  End Property
  Public ReadOnly Property HargaRekomendasiIsNull() As Boolean
    Get
      ' For a Nullable, Is Nothing is true only when HasValue is false, so a stored value of zero
      ' still counts as present.
      Return IIf(HargaRekomendasi Is Nothing, True, False)
    End Get
  End Property

  Private _PotonganHarga As Nullable(Of Decimal) = Nothing
  Public Property PotonganHarga() As Nullable(Of Decimal)
    Get
      Return _PotonganHarga
    End Get
    Set(ByVal value As Nullable(Of Decimal))
      _PotonganHarga = value
    End Set
  End Property
  Public ReadOnly Property PotonganHargaIsNull() As Boolean
    Get
      Return IIf(PotonganHarga Is Nothing, True, False)
    End Get
  End Property

  Private _Catatan As String = Nothing
  Public Property Catatan() As String
    Get
      Return _Catatan
    End Get
    Set(ByVal value As String)
      _Catatan = value
    End Set
  End Property
  Public ReadOnly Property CatatanIsNull() As Boolean
    Get
      Return IIf(Catatan Is Nothing, True, False)
    End Get
  End Property

  Private _Catatan2 As String = Nothing
  Public Property Catatan2() As String
    Get
      Return _Catatan2
    End Get
    Set(ByVal value As String)
      _Catatan2 = value
    End Set
  End Property
  Public ReadOnly Property Catatan2IsNull() As Boolean
    Get
      Return IIf(Catatan2 Is Nothing, True, False)
    End Get
  End Property

  ''' <summary>
  ''' This is stored as a Nullable DateTime; when unset it stays Nothing, and RowArray turns it into
  ''' DBNull.Value.
  ''' </summary>
  Private _LamaPerjalanan As Nullable(Of DateTime) = Nothing
  Public Property LamaPerjalanan() As Nullable(Of DateTime)
    Get
      Return _LamaPerjalanan
    End Get
    Set(ByVal value As Nullable(Of DateTime))
      _LamaPerjalanan = value
    End Set
  End Property
  Public ReadOnly Property LamaPerjalananIsNull() As Boolean
    Get
      Return IIf(LamaPerjalanan Is Nothing, True, False)
    End Get
  End Property

  Private _UangMakan As Nullable(Of Decimal) = Nothing
  Public Property UangMakan() As Nullable(Of Decimal)
    Get
      Return _UangMakan
    End Get
    Set(ByVal value As Nullable(Of Decimal))
      _UangMakan = value
    End Set
  End Property
  Public ReadOnly Property UangMakanIsNull() As Boolean
    Get
      Return IIf(UangMakan Is Nothing, True, False)
    End Get
  End Property

  Private _UangBekal As Nullable(Of Decimal) = Nothing
  Public Property UangBekal() As Nullable(Of Decimal)
    Get
      Return _UangBekal
    End Get
    Set(ByVal value As Nullable(Of Decimal))
      _UangBekal = value
    End Set
  End Property
  Public ReadOnly Property UangBekalIsNull() As Boolean
    Get
      Return IIf(UangBekal Is Nothing, True, False)
    End Get
  End Property

  Private _CB As String = Nothing
  Public Property CB() As String
    Get
      Return _CB
    End Get
    Set(ByVal value As String)
      _CB = value
    End Set
  End Property
  Public ReadOnly Property CBIsNull() As Boolean
    Get
      Return IIf(CB Is Nothing, True, False)
    End Get
  End Property

  Private _CO As Nullable(Of DateTime) = Nothing
  Public Property CO() As Nullable(Of DateTime)
    Get
      Return _CO
    End Get
    Set(ByVal value As Nullable(Of DateTime))
      _CO = value
    End Set
  End Property
  Public ReadOnly Property COIsNull() As Boolean
    Get
      Return IIf(CO Is Nothing, True, False)
    End Get
  End Property

  ''' <summary>
  ''' MB is a string and MO a Nullable DateTime, like CB and CO, but only MB and MO get the DBNull
  ''' substitution in RowArray.
  ''' </summary>
  Private _MB As String = Nothing
  Public Property MB() As String
    Get
      Return _MB
    End Get
    Set(ByVal value As String)
      _MB = value
    End Set
  End Property
  Public ReadOnly Property MBIsNull() As Boolean
    Get
      Return IIf(MB Is Nothing, True, False)
    End Get
  End Property

  Private _MO As Nullable(Of DateTime) = Nothing
  Public Property MO() As Nullable(Of DateTime)
    Get
      Return _MO
    End Get
    Set(ByVal value As Nullable(Of DateTime))
      _MO = value
    End Set
  End Property
  Public ReadOnly Property MOIsNull() As Boolean
    Get
      Return IIf(MO Is Nothing, True, False)
    End Get
  End Property

  ''' <summary>
  ''' Builds a new array on every read, so edits to the returned array never reach the properties,
  ''' and later property changes do not appear in an array already taken.
  ''' </summary>
  Public ReadOnly Property RowArray() As Object()
    Get
      ' KodeRute, KodeTipeBus, Origin and Destination sit at indexes 0 to 3, with HargaRekomendasi
      ' through MO at 4 to 14; callers rely on these positions. KodeRute, KodeTipeBus, Origin,
      ' Destination, CB and CO are placed as they stand, so an unset one appears as Nothing, while
      ' the other nine become DBNull.Value. For example, with HargaRekomendasi set to 150000 and
      ' PotonganHarga unset, index 4 holds 150000 and index 5 holds DBNull.Value.
      Return {KodeRute, KodeTipeBus, Origin, Destination, IIf(HargaRekomendasi Is Nothing, DBNull.Value, HargaRekomendasi), IIf(PotonganHarga Is Nothing, DBNull.Value, PotonganHarga), IIf(Catatan Is Nothing, DBNull.Value, Catatan), IIf(Catatan2 Is Nothing, DBNull.Value, Catatan2), IIf(LamaPerjalanan Is Nothing, DBNull.Value, LamaPerjalanan), IIf(UangMakan Is Nothing, DBNull.Value, UangMakan), IIf(UangBekal Is Nothing, DBNull.Value, UangBekal), CB, CO, IIf(MB Is Nothing, DBNull.Value, MB), IIf(MO Is Nothing, DBNull.Value, MO)}
    End Get
  End Property
End Class
