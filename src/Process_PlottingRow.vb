' Holds one plotting record as nine values, each of which may be absent, and hands them over as a
' positional object array. Every value has a read-write property plus a read-only IsNull flag that
' is True while the value is Nothing. RowArray builds the array in a fixed column order and turns
' missing values into DBNull.Value, except KodePlotting.
Option Explicit On
Imports Microsoft.VisualBasic
Imports System
Imports System.Security.Cryptography
Public Class Process_PlottingRow
    ''' <summary>
    ''' Every backing field starts as Nothing, so a new row reports every IsNull property as True
    ''' until a value is assigned.
    ''' </summary>
    Private _KodePlotting As String = Nothing
    Private _KodeAgen As String = Nothing
    Private _KodeJadwal As String = Nothing
    Private _TanggalMulai As Date? = Nothing
    Private _TanggalBerakhir As Date? = Nothing
    Private _CB As String = Nothing
    Private _CO As Date? = Nothing
    Private _MB As String = Nothing
    Private _MO As Date? = Nothing


    Public Property KodePlotting() As String
        Get
            Return _KodePlotting
        End Get
        Set(ByVal value As String)
            _KodePlotting = value
        End Set
    End Property

    ''' <summary>
    ''' Each IsNull property reads through the public getter rather than the field; IIf returns
    ''' Object, so the result is converted back to Boolean on return.
    ''' </summary>
    Public ReadOnly Property KodePlottingIsNull() As Boolean
        Get
            Return IIf(KodePlotting Is Nothing, True, False)
        End Get
    End Property

    Public Property KodeAgen() As String
        Get
            Return _KodeAgen
        End Get
        Set(ByVal value As String)
            _KodeAgen = value
        End Set
    End Property

    Public ReadOnly Property KodeAgenIsNull() As Boolean
        Get
            Return IIf(KodeAgen Is Nothing, True, False)
        End Get
    End Property

    Public Property KodeJadwal() As String
        Get
            Return _KodeJadwal
        End Get
        Set(ByVal value As String)
            _KodeJadwal = value
        End Set
    End Property

    Public ReadOnly Property KodeJadwalIsNull() As Boolean
        Get
            Return IIf(KodeJadwal Is Nothing, True, False)
        End Get
    End Property

    ''' <summary>
    ''' Dates are nullable so that an unset date stays distinct from a real one; assigning Nothing
    ''' clears it and makes TanggalMulaiIsNull True again.
    ''' </summary>
    Public Property TanggalMulai() As Date?
        Get
            Return _TanggalMulai
        End Get
        Set(ByVal value As Date?)
            _TanggalMulai = value
        End Set
    End Property

    Public ReadOnly Property TanggalMulaiIsNull() As Boolean
        Get
            Return IIf(TanggalMulai Is Nothing, True, False)
        End Get
    End Property

    Public Property TanggalBerakhir() As Date?
        Get
            Return _TanggalBerakhir
        End Get
        Set(ByVal value As Date?)
            _TanggalBerakhir = value
        End Set
    End Property

    Public ReadOnly Property TanggalBerakhirIsNull() As Boolean
        Get
            Return IIf(TanggalBerakhir Is Nothing, True, False)
        End Get
    End Property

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

    Public Property CO() As Date?
        Get
            Return _CO
        End Get
        Set(ByVal value As Date?)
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
        Set(ByVal value As String)
            _MB = value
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
        Set(ByVal value As Date?)
            _MO = value
        End Set
    End Property

    Public ReadOnly Property MOIsNull() As Boolean
        Get
            Return IIf(MO Is Nothing, True, False)
        End Get
    End Property


    ''' <summary>
    ''' The order is fixed as KodePlotting, KodeAgen, KodeJadwal, TanggalMulai, TanggalBerakhir, CB,
    ''' CO, MB, MO, so any consumer matching columns by position depends on it. Every member except
    ''' KodePlotting swaps Nothing for DBNull.Value, while KodePlotting goes in unchanged. For
    ''' example, a row with only KodePlotting set yields that code followed by eight DBNull.Value
    ''' entries. IIf evaluates both branches, which has no side effect here because each branch is a
    ''' plain property read.
    ''' </summary>
    Public ReadOnly Property RowArray() As Object()
        Get
            Return New Object() {KodePlotting, IIf(KodeAgen Is Nothing, DBNull.Value, KodeAgen), IIf(KodeJadwal Is Nothing, DBNull.Value, KodeJadwal), _
                                 IIf(TanggalMulai Is Nothing, DBNull.Value, TanggalMulai), IIf(TanggalBerakhir Is Nothing, DBNull.Value, TanggalBerakhir), _
                                 IIf(CB Is Nothing, DBNull.Value, CB), IIf(CO Is Nothing, DBNull.Value, CO), IIf(MB Is Nothing, DBNull.Value, MB), _
                                 IIf(MO Is Nothing, DBNull.Value, MO)}
        End Get
    End Property
End Class
