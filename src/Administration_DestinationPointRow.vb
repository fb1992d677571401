''' <summary>
''' Holds one destination point record as string and nullable date fields, each paired with a
''' read-only IsNull flag that is True only while the field is Nothing. RowArray packs all nine
''' values into an object array in a fixed order, turning some unset values into DBNull.Value.
''' </summary>
Public Class Administration_DestinationPointRow
	''' <summary>
	''' Every backing field starts as Nothing, so each IsNull property reports True until its setter
	''' runs.
	''' </summary>
	Private _KodeDestinasi As String = Nothing
	Public Property KodeDestinasi() As String
		Get
			Return Me._KodeDestinasi
		End Get
		Set(ByVal value As String)
			Me._KodeDestinasi = value
		End Set
	End Property
	Public ReadOnly Property KodeDestinasiIsNull() As Boolean
		Get
			' Only Nothing counts as null here, so a string that has been assigned any value makes
			' this False.
			Return IIf(Me.KodeDestinasi Is Nothing, True, False)
		End Get
	End Property

	Private _DestinationPoint As String = Nothing
	Public Property DestinationPoint() As String
		Get
			Return Me._DestinationPoint
		End Get
		Set(ByVal value As String)
			Me._DestinationPoint = value
		End Set
	End Property
	Public ReadOnly Property DestinationPointIsNull() As Boolean
		Get
			Return IIf(Me.DestinationPoint Is Nothing, True, False)
		End Get
	End Property

	Private _AlamatDestinationPoint As String = Nothing
	Public Property AlamatDestinationPoint() As String
		Get
			Return Me._AlamatDestinationPoint
		End Get
		Set(ByVal value As String)
			Me._AlamatDestinationPoint = value
		End Set
	End Property
	Public ReadOnly Property AlamatDestinationPointIsNull() As Boolean
		Get
			Return IIf(Me.AlamatDestinationPoint Is Nothing, True, False)
		End Get
	End Property

	Private _DetailKontak As String = Nothing
	Public Property DetailKontak() As String
		Get
			Return Me._DetailKontak
		End Get
		Set(ByVal value As String)
			Me._DetailKontak = value
		End Set
	End Property
	Public ReadOnly Property DetailKontakIsNull() As Boolean
		Get
			Return IIf(Me.DetailKontak Is Nothing, True, False)
		End Get
	End Property

	Private _NamaPIC As String = Nothing
	Public Property NamaPIC() As String
		Get
			Return Me._NamaPIC
		End Get
		Set(ByVal value As String)
			Me._NamaPIC = value
		End Set
	End Property
	Public ReadOnly Property NamaPICIsNull() As Boolean
		Get
			Return IIf(Me.NamaPIC Is Nothing, True, False)
		End Get
	End Property

	Private _CB As String = Nothing
	Public Property CB() As String
		Get
			Return Me._CB
		End Get
		Set(ByVal value As String)
			Me._CB = value
		End Set
	End Property
	Public ReadOnly Property CBIsNull() As Boolean
		Get
			Return IIf(Me.CB Is Nothing, True, False)
		End Get
	End Property

	''' <summary>
	''' A Nullable(Of Date) holding no value is the unset state for this field.
	''' </summary>
	Private _CO As System.Nullable(Of Date) = Nothing
	Public Property CO() As System.Nullable(Of Date)
		Get
			Return Me._CO
		End Get
		Set(ByVal value As System.Nullable(Of Date))
			Me._CO = value
		End Set
	End Property
	Public ReadOnly Property COIsNull() As Boolean
		Get
			' For a Nullable(Of Date), Is Nothing is True exactly when no date is held.
			Return IIf(Me.CO Is Nothing, True, False)
		End Get
	End Property

	Private _MB As String = Nothing
	Public Property MB() As String
		Get
			Return Me._MB
		End Get
		Set(ByVal value As String)
			Me._MB = value
		End Set
	End Property
	Public ReadOnly Property MBIsNull() As Boolean
		Get
			Return IIf(Me.MB Is Nothing, True, False)
		End Get
	End Property

	Private _MO As System.Nullable(Of Date) = Nothing
	Public Property MO() As System.Nullable(Of Date)
		Get
			Return Me._MO
		End Get
		Set(ByVal value As System.Nullable(Of Date))
			Me._MO = value
		End Set
	End Property
	Public ReadOnly Property MOIsNull() As Boolean
		Get
			Return IIf(Me.MO Is Nothing, True, False)
		End Get
	End Property
	Public ReadOnly Property RowArray() As Object()
		Get
			' Positions are fixed, from KodeDestinasi at index 0 to MO at index 8, so anything
			' reading by index depends on this order. Only DetailKontak, NamaPIC, MB and MO become
			' DBNull.Value when unset. The other five pass through unchanged, so with only
			' KodeDestinasi set, index 1 is Nothing but index 3 is DBNull.Value.
			Return New Object() {Me.KodeDestinasi, Me.DestinationPoint, Me.AlamatDestinationPoint, IIf(Me.DetailKontak Is Nothing, DBNull.Value, Me.DetailKontak), IIf(Me.NamaPIC Is Nothing, DBNull.Value, Me.NamaPIC), Me.CB, Me.CO, IIf(Me.MB Is Nothing, DBNull.Value, Me.MB), IIf(Me.MO Is Nothing, DBNull.Value, Me.MO)}
		End Get
	End Property
End Class
