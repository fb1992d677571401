' Holds one record's values in memory and flattens them into an object array for row-based data
' loading. Each value has a backing field that starts as Nothing, a read/write property, and a
' read-only IsNull flag reporting whether the property is unset. Strings stay as references, while
' times and amounts use Nullable(Of DateTime) and Nullable(Of Decimal). RowArray then reads all
' twenty-one properties in a fixed order and substitutes DBNull.Value for unset ones. Any code
' that reads the array by position depends on that order.
Imports System.Data.SqlClient

Public Class Process_JadwalRow
	''' <summary>
	''' Unset until assigned. RowArray copies this value into index 0 without DBNull substitution,
	''' so an unset value reaches the array as Nothing.
	''' </summary>
	Private _KodePerjalanan As String = Nothing
	Public Property KodePerjalanan As String
		Get
			Return _KodePerjalanan
		End Get
		Set(ByVal Value As String)
			_KodePerjalanan = Value
		End Set
	End Property

	Public ReadOnly Property KodePerjalananIsNull As Boolean
		Get
			' Tests only the reference, so an empty string counts as set. IIf returns Object,
			' which is converted back to Boolean; the result equals Me.KodePerjalanan Is Nothing.
			' Every other IsNull property follows the same pattern.
			Return IIf(Me.KodePerjalanan Is Nothing, True, False)
		End Get
	End Property

	''' <summary>
	''' Like KodePerjalanan, this value goes into RowArray at index 1 as is, so Nothing stays
	''' Nothing there instead of becoming DBNull.Value.
	''' </summary>
	Private _KodeRute As String = Nothing
	Public Property KodeRute As String
		Get
			Return _KodeRute
		End Get
		Set(ByVal Value As String)
			_KodeRute = Value
		End Set
	End Property

	Public ReadOnly Property KodeRuteIsNull As Boolean
		Get
			Return IIf(Me.KodeRute Is Nothing, True, False)
		End Get
	End Property

	Private _KodeBus As String = Nothing
	Public Property KodeBus As String
		Get
			Return _KodeBus
		End Get
		Set(ByVal Value As String)
			_KodeBus = Value
		End Set
	End Property

	Public ReadOnly Property KodeBusIsNull As Boolean
		Get
			Return IIf(Me.KodeBus Is Nothing, True, False)
		End Get
	End Property

	Private _KodeDriver As String = Nothing
	Public Property KodeDriver As String
		Get
			Return _KodeDriver
		End Get
		Set(ByVal Value As String)
			_KodeDriver = Value
		End Set
	End Property

	Public ReadOnly Property KodeDriverIsNull As Boolean
		Get
			Return IIf(Me.KodeDriver Is Nothing, True, False)
		End Get
	End Property

	Private _KodeKenek As String = Nothing
	Public Property KodeKenek As String
		Get
			Return _KodeKenek
		End Get
		Set(ByVal Value As String)
			_KodeKenek = Value
		End Set
	End Property

	Public ReadOnly Property KodeKenekIsNull As Boolean
		Get
			Return IIf(Me.KodeKenek Is Nothing, True, False)
		End Get
	End Property

	''' <summary>
	''' Nothing here means the Nullable has no value (HasValue is False), not a default DateTime
	''' such as DateTime.MinValue.
	''' </summary>
	Private _WaktuKeberangkatan? As DateTime = Nothing
	Public Property WaktuKeberangkatan() As Nullable(Of DateTime)
		Get
			Return _WaktuKeberangkatan
		End Get
		Set(ByVal Value As Nullable(Of DateTime))
			_WaktuKeberangkatan = Value
		End Set
	End Property

	Public ReadOnly Property WaktuKeberangkatanIsNull As Boolean
		Get
			' For a Nullable(Of DateTime), Is Nothing is True exactly when HasValue is False, so
			' an assigned DateTime.MinValue still reports not null.
			Return IIf(Me.WaktuKeberangkatan Is Nothing, True, False)
		End Get
	End Property

	Private _WaktuSampai? As DateTime = Nothing
	Public Property WaktuSampai() As Nullable(Of DateTime)
		Get
			Return _WaktuSampai
		End Get
		Set(ByVal Value As Nullable(Of DateTime))
			_WaktuSampai = Value
		End Set
	End Property

	Public ReadOnly Property WaktuSampaiIsNull As Boolean
		Get
			Return IIf(Me.WaktuSampai Is Nothing, True, False)
		End Get
	End Property

	''' <summary>
	''' An empty string assigned here is kept and later written into RowArray as an empty string.
	''' Only Nothing is turned into DBNull.Value.
	''' </summary>
	Private _Catatan As String = Nothing
	Public Property Catatan As String
		Get
			Return _Catatan
		End Get
		Set(ByVal Value As String)
			_Catatan = Value
		End Set
	End Property

	Public ReadOnly Property CatatanIsNull As Boolean
		Get
			Return IIf(Me.Catatan Is Nothing, True, False)
		End Get
	End Property

	Private _KodeDriver2 As String = Nothing
	Public Property KodeDriver2 As String
		Get
			Return _KodeDriver2
		End Get
		Set(ByVal Value As String)
			_KodeDriver2 = Value
		End Set
	End Property

	Public ReadOnly Property KodeDriver2IsNull As Boolean
		Get
			Return IIf(Me.KodeDriver2 Is Nothing, True, False)
		End Get
	End Property

	Private _Status As String = Nothing
	Public Property Status As String
		Get
			Return _Status
		End Get
		Set(ByVal Value As String)
			_Status = Value
		End Set
	End Property

	Public ReadOnly Property StatusIsNull As Boolean
		Get
			Return IIf(Me.Status Is Nothing, True, False)
		End Get
	End Property

	''' <summary>
	''' CB and MB are strings, and CO and MO are nullable DateTime values. They occupy indexes 10 to
	''' 13 of RowArray in the order CB, CO, MB, MO.
	''' </summary>
	Private _CB As String = Nothing
	Public Property CB As String
		Get
			Return _CB
		End Get
		Set(ByVal Value As String)
			_CB = Value
		End Set
	End Property

	Public ReadOnly Property CBIsNull As Boolean
		Get
			Return IIf(Me.CB Is Nothing, True, False)
		End Get
	End Property

	Private _CO? As DateTime = Nothing
	Public Property CO() As Nullable(Of DateTime)
		Get
			Return _CO
		End Get
		Set(ByVal Value As Nullable(Of DateTime))
			_CO = Value
		End Set
	End Property

	Public ReadOnly Property COIsNull As Boolean
		Get
			Return IIf(Me.CO Is Nothing, True, False)
		End Get
	End Property

	Private _MB As String = Nothing
	Public Property MB As String
		Get
			Return _MB
		End Get
		Set(ByVal Value As String)
			_MB = Value
		End Set
	End Property

	Public ReadOnly Property MBIsNull As Boolean
		Get
			Return IIf(Me.MB Is Nothing, True, False)
		End Get
	End Property

	Private _MO? As DateTime = Nothing
	Public Property MO() As Nullable(Of DateTime)
		Get
			Return _MO
		End Get
		Set(ByVal Value As Nullable(Of DateTime))
			_MO = Value
		End Set
	End Property

	Public ReadOnly Property MOIsNull As Boolean
		Get
			Return IIf(Me.MO Is Nothing, True, False)
		End Get
	End Property

	Private _OpenAPI As String = Nothing
	Public Property OpenAPI As String
		Get
			Return _OpenAPI
		End Get
		Set(ByVal Value As String)
			_OpenAPI = Value
		End Set
	End Property

	Public ReadOnly Property OpenAPIIsNull As Boolean
		Get
			Return IIf(Me.OpenAPI Is Nothing, True, False)
		End Get
	End Property

	Private _KodeJadwalRute As String = Nothing
	Public Property KodeJadwalRute As String
		Get
			Return _KodeJadwalRute
		End Get
		Set(ByVal Value As String)
			_KodeJadwalRute = Value
		End Set
	End Property

	Public ReadOnly Property KodeJadwalRuteIsNull As Boolean
		Get
			Return IIf(Me.KodeJadwalRute Is Nothing, True, False)
		End Get
	End Property

	Private _Tripcode As String = Nothing
	Public Property Tripcode As String
		Get
			Return _Tripcode
		End Get
		Set(ByVal Value As String)
			_Tripcode = Value
		End Set
	End Property

	Public ReadOnly Property TripcodeIsNull As Boolean
		Get
			Return IIf(Me.Tripcode Is Nothing, True, False)
		End Get
	End Property

	Private _KodeRestoran As String = Nothing
	Public Property KodeRestoran As String
		Get
			Return _KodeRestoran
		End Get
		Set(ByVal Value As String)
			_KodeRestoran = Value
		End Set
	End Property

	Public ReadOnly Property KodeRestoranIsNull As Boolean
		Get
			Return IIf(Me.KodeRestoran Is Nothing, True, False)
		End Get
	End Property

	Private _WaktuTibaRestoran? As DateTime = Nothing
	Public Property WaktuTibaRestoran() As Nullable(Of DateTime)
		Get
			Return _WaktuTibaRestoran
		End Get
		Set(ByVal Value As Nullable(Of DateTime))
			_WaktuTibaRestoran = Value
		End Set
	End Property

	Public ReadOnly Property WaktuTibaRestoranIsNull As Boolean
		Get
			Return IIf(Me.WaktuTibaRestoran Is Nothing, True, False)
		End Get
	End Property

	''' <summary>
	''' Harga and PotonganHarga are independent nullable decimals. Nothing in this class relates one
	''' to the other or checks their sign or range.
	''' </summary>
	Private _Harga As Decimal? = Nothing
	Public Property Harga() As Nullable(Of Decimal)
		Get
			Return _Harga
		End Get
		Set(ByVal Value As Nullable(Of Decimal))
			_Harga = Value
		End Set
	End Property

	Public ReadOnly Property HargaIsNull As Boolean
		Get
			Return IIf(Me.Harga Is Nothing, True, False)
		End Get
	End Property

	Private _PotonganHarga As Decimal? = Nothing
	Public Property PotonganHarga() As Nullable(Of Decimal)
		Get
			Return _PotonganHarga
		End Get
		Set(ByVal Value As Nullable(Of Decimal))
			_PotonganHarga = Value
		End Set
	End Property

	Public ReadOnly Property PotonganHargaIsNull As Boolean
		Get
			Return IIf(Me.PotonganHarga Is Nothing, True, False)
		End Get
	End Property

	''' <summary>
	''' Builds a new array on every read, so changing the returned array does not change this
	''' object. Positions follow the order in the initializer. For example, if only KodePerjalanan =
	''' "X" and Harga = 5 are set, the result is "X" at 0, Nothing at 1, DBNull.Value at 2 through
	''' 18, 5D at 19 and DBNull.Value at 20.
	''' </summary>
	Public ReadOnly Property RowArray As Object()
		Get
			' IIf evaluates both branches every time. That is harmless here because each branch
			' only reads a property or DBNull.Value. A nullable that has a value is boxed as its
			' underlying DateTime or Decimal, not as a Nullable. Adding, removing or reordering an
			' entry shifts the index of every later value.
			Return New Object() {
				Me.KodePerjalanan,
				Me.KodeRute,
				IIf(Me.KodeBus Is Nothing, DBNull.Value, Me.KodeBus),
				IIf(Me.KodeDriver Is Nothing, DBNull.Value, Me.KodeDriver),
				IIf(Me.KodeKenek Is Nothing, DBNull.Value, Me.KodeKenek),
				IIf(Me.WaktuKeberangkatan Is Nothing, DBNull.Value, Me.WaktuKeberangkatan),
				IIf(Me.WaktuSampai Is Nothing, DBNull.Value, Me.WaktuSampai),
				IIf(Me.Catatan Is Nothing, DBNull.Value, Me.Catatan),
				IIf(Me.KodeDriver2 Is Nothing, DBNull.Value, Me.KodeDriver2),
				IIf(Me.Status Is Nothing, DBNull.Value, Me.Status),
				IIf(Me.CB Is Nothing, DBNull.Value, Me.CB),
				IIf(Me.CO Is Nothing, DBNull.Value, Me.CO),
				IIf(Me.MB Is Nothing, DBNull.Value, Me.MB),
				IIf(Me.MO Is Nothing, DBNull.Value, Me.MO),
				IIf(Me.OpenAPI Is Nothing, DBNull.Value, Me.OpenAPI),
				IIf(Me.KodeJadwalRute Is Nothing, DBNull.Value, Me.KodeJadwalRute),
				IIf(Me.Tripcode Is Nothing, DBNull.Value, Me.Tripcode),
				IIf(Me.KodeRestoran Is Nothing, DBNull.Value, Me.KodeRestoran),
				IIf(Me.WaktuTibaRestoran Is Nothing, DBNull.Value, Me.WaktuTibaRestoran),
				IIf(Me.Harga Is Nothing, DBNull.Value, Me.Harga),
				IIf(Me.PotonganHarga Is Nothing, DBNull.Value, Me.PotonganHarga)
				}
		End Get
	End Property
End Class
