' Holds one refund record as seventeen independent fields, each starting as Nothing, and turns
' them into a positional object array for database-style use. Each value has a get/set property
' with no validation, plus a read-only IsNull flag that reports whether that value is currently
' Nothing. RowArray reads the properties at call time, so it reflects whatever was last assigned.
' Every column after the third that is unset becomes DBNull.Value in that array, and the first
' three columns are passed through unchanged.
Option Explicit On

Imports System
Imports System.ServiceModel
Imports System.Data.Common

Public Class Process_RefundRow
    
    ''' <summary>
    ''' Every field starts as Nothing, which this class treats as "no value". The IsNull properties
    ''' and RowArray both depend on that.
    ''' </summary>
    Private _KodeRefund As String = Nothing
    Private _KodePerjalanan As String = Nothing
    Private _NomorBangku As String = Nothing
    Private _NamaPenumpang As String = Nothing
    Private _NoHP As String = Nothing
    ''' <summary>
    ''' Harga is a nullable Decimal, so an unset price stays distinct from a real price of 0.
    ''' </summary>
    Private _Harga As Nullable(Of Decimal) = Nothing
    Private _KodePickup As String = Nothing
    Private _KodeDestinasi As String = Nothing
    Private _KodeAgen As String = Nothing
    ''' <summary>
    ''' RefundValue is stored apart from Harga. Nothing in this class links the two amounts or
    ''' checks one against the other.
    ''' </summary>
    Private _RefundValue As Nullable(Of Decimal) = Nothing
    Private _Confirmed As String = Nothing
    Private _ConfirmedBy As String = Nothing
    Private _ConfirmedOn As Nullable(Of Date) = Nothing
    ''' <summary>
    ''' _CB, _CO, _MB and _MO form two string/date pairs. They follow the same Nothing-means-unset
    ''' rule as the other fields.
    ''' </summary>
    Private _CB As String = Nothing
    Private _CO As Nullable(Of Date) = Nothing
    Private _MB As String = Nothing
    Private _MO As Nullable(Of Date) = Nothing
    
    ''' <summary>
    ''' Setters store the value exactly as given, with no trimming or validation. An empty string is
    ''' kept as a value and is not treated as null.
    ''' </summary>
    Public Property KodeRefund() As String
        Get
            Return _KodeRefund
        End Get
        Set
            _KodeRefund = Value
        End Set
    End Property
    
    ''' <summary>
    ''' IIf returns Object, and the result is converted back to Boolean here. Both IIf arguments are
    ''' constants, so evaluating both branches has no side effects.
    ''' </summary>
    Public ReadOnly Property KodeRefundIsNull() As Boolean
        Get
            Return IIf((KodeRefund Is Nothing), True, False)
        End Get
    End Property
    
    Public Property KodePerjalanan() As String
        Get
            Return _KodePerjalanan
        End Get
        Set
            _KodePerjalanan = Value
        End Set
    End Property
    
    Public ReadOnly Property KodePerjalananIsNull() As Boolean
        Get
            Return IIf((KodePerjalanan Is Nothing), True, False)
        End Get
    End Property
    
    Public Property NomorBangku() As String
        Get
            Return _NomorBangku
        End Get
        Set
            _NomorBangku = Value
        End Set
    End Property
    
    Public ReadOnly Property NomorBangkuIsNull() As Boolean
        Get
            Return IIf((NomorBangku Is Nothing), True, False)
        End Get
    End Property
    
    Public Property NamaPenumpang() As String
        Get
            Return _NamaPenumpang
        End Get
        Set
            _NamaPenumpang = Value
        End Set
    End Property
    
    Public ReadOnly Property NamaPenumpangIsNull() As Boolean
        Get
            Return IIf((NamaPenumpang Is Nothing), True, False)
        End Get
    End Property
    
    Public Property NoHP() As String
        Get
            Return _NoHP
        End Get
        Set
            _NoHP = Value
        End Set
    End Property
    
    Public ReadOnly Property NoHPIsNull() As Boolean
        Get
            Return IIf((NoHP Is Nothing), True, False)
        End Get
    End Property
    
    ''' <summary>
    ''' The getter returns the Nullable wrapper itself. Callers must check HasValue or HargaIsNull
    ''' before reading .Value, or an unset price will throw.
    ''' </summary>
    Public Property Harga() As Nullable(Of Decimal)
        Get
            Return _Harga
        End Get
        Set
            _Harga = Value
        End Set
    End Property
    
    Public ReadOnly Property HargaIsNull() As Boolean
        Get
            ' Applied to a Nullable, "Is Nothing" is true only when it has no value. For example,
            ' a Harga of 0D gives False here.
            Return IIf((Harga Is Nothing), True, False)
        End Get
    End Property
    
    Public Property KodePickup() As String
        Get
            Return _KodePickup
        End Get
        Set
            _KodePickup = Value
        End Set
    End Property
    
    Public ReadOnly Property KodePickupIsNull() As Boolean
        Get
            Return IIf((KodePickup Is Nothing), True, False)
        End Get
    End Property
    
    Public Property KodeDestinasi() As String
        Get
            Return _KodeDestinasi
        End Get
        Set
            _KodeDestinasi = Value
        End Set
    End Property
    
    Public ReadOnly Property KodeDestinasiIsNull() As Boolean
        Get
            Return IIf((KodeDestinasi Is Nothing), True, False)
        End Get
    End Property
    
    Public Property KodeAgen() As String
        Get
            Return _KodeAgen
        End Get
        Set
            _KodeAgen = Value
        End Set
    End Property
    
    Public ReadOnly Property KodeAgenIsNull() As Boolean
        Get
            Return IIf((KodeAgen Is Nothing), True, False)
        End Get
    End Property
    
    Public Property RefundValue() As Nullable(Of Decimal)
        Get
            Return _RefundValue
        End Get
        Set
            _RefundValue = Value
        End Set
    End Property
    
    Public ReadOnly Property RefundValueIsNull() As Boolean
        Get
            ' RefundValue follows the same rule as Harga: a refund of 0D is a value, not null.
            Return IIf((RefundValue Is Nothing), True, False)
        End Get
    End Property
    
    Public Property Confirmed() As String
        Get
            Return _Confirmed
        End Get
        Set
            _Confirmed = Value
        End Set
    End Property
    
    Public ReadOnly Property ConfirmedIsNull() As Boolean
        Get
            Return IIf((Confirmed Is Nothing), True, False)
        End Get
    End Property
    
    Public Property ConfirmedBy() As String
        Get
            Return _ConfirmedBy
        End Get
        Set
            _ConfirmedBy = Value
        End Set
    End Property
    
    Public ReadOnly Property ConfirmedByIsNull() As Boolean
        Get
            Return IIf((ConfirmedBy Is Nothing), True, False)
        End Get
    End Property
    
    Public Property ConfirmedOn() As Nullable(Of Date)
        Get
            Return _ConfirmedOn
        End Get
        Set
            _ConfirmedOn = Value
        End Set
    End Property
    
    Public ReadOnly Property ConfirmedOnIsNull() As Boolean
        Get
            ' ConfirmedOn is not tied to Confirmed or ConfirmedBy. Any of these three can be set
            ' or unset independently of the others.
            Return IIf((ConfirmedOn Is Nothing), True, False)
        End Get
    End Property
    
    Public Property CB() As String
        Get
            Return _CB
        End Get
        Set
            _CB = Value
        End Set
    End Property
    
    Public ReadOnly Property CBIsNull() As Boolean
        Get
            Return IIf((CB Is Nothing), True, False)
        End Get
    End Property
    
    Public Property CO() As Nullable(Of Date)
        Get
            Return _CO
        End Get
        Set
            _CO = Value
        End Set
    End Property
    
    Public ReadOnly Property COIsNull() As Boolean
        Get
            Return IIf((CO Is Nothing), True, False)
        End Get
    End Property
    
    Public Property MB() As String
        Get
            Return _MB
        End Get
        Set
            _MB = Value
        End Set
    End Property
    
    Public ReadOnly Property MBIsNull() As Boolean
        Get
            Return IIf((MB Is Nothing), True, False)
        End Get
    End Property
    
    Public Property MO() As Nullable(Of Date)
        Get
            Return _MO
        End Get
        Set
            _MO = Value
        End Set
    End Property
    
    Public ReadOnly Property MOIsNull() As Boolean
        Get
            Return IIf((MO Is Nothing), True, False)
        End Get
    End Property
    
    ''' <summary>
    ''' The array is built fresh on every read. Later property changes show up on the next call, but
    ''' not in arrays already returned.
    ''' </summary>
    Public ReadOnly Property RowArray As Object()
        Get
            ' Positions follow the field declaration order, 0 to 16, so inserting a field here
            ' shifts every later index. For example, with NoHP unset and Harga = 12.5D, index 4
            ' holds DBNull.Value and index 5 holds a boxed Decimal 12.5. Indexes 0 to 2 are not
            ' wrapped in IIf, so an unset KodeRefund, KodePerjalanan or NomorBangku shows up as
            ' Nothing, not DBNull.Value. IIf evaluates both branches every time, but each branch
            ' here only reads a property. The date values are boxed through IIf's Object
            ' parameters without an explicit CType.
            Return New Object() {KodeRefund, KodePerjalanan, NomorBangku, (IIf((NamaPenumpang Is Nothing), CType(DBNull.Value,Object), NamaPenumpang)), (IIf((NoHP Is Nothing), CType(DBNull.Value,Object), NoHP)), (IIf((Harga Is Nothing), CType(DBNull.Value,Object), CType(Harga,Object))), (IIf((KodePickup Is Nothing), CType(DBNull.Value,Object), KodePickup)), (IIf((KodeDestinasi Is Nothing), CType(DBNull.Value,Object), KodeDestinasi)), (IIf((KodeAgen Is Nothing), CType(DBNull.Value,Object), KodeAgen)), (IIf((RefundValue Is Nothing), CType(DBNull.Value,Object), CType(RefundValue,Object))), (IIf((Confirmed Is Nothing), CType(DBNull.Value,Object), Confirmed)), (IIf((ConfirmedBy Is Nothing), CType(DBNull.Value,Object), ConfirmedBy)), (IIf((ConfirmedOn Is Nothing), CType(DBNull.Value,Object), ConfirmedOn)), (IIf((CB Is Nothing), CType(DBNull.Value,Object), CB)), (IIf((CO Is Nothing), CType(DBNull.Value,Object), CO)), (IIf((MB Is Nothing), CType(DBNull.Value,Object), MB)), (IIf((MO Is Nothing), CType(DBNull.Value,Object), MO))}
        End Get
    End Property
    
End Class
