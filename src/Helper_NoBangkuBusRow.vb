' Holds NoUrut, KodeTipeBus and NoBangku values and packs them into a three-element object array
' in that order, using DBNull.Value for a missing NoBangku.
Imports System.Net.Mail


Public Class Helper_NoBangkuBusRow

    Private _NoUrut As Int32 = 0
    Property NoUrut() As Int32
        Get
            Return _NoUrut
        End Get
        Set(ByVal value As Int32)
            _NoUrut = value
        End Set
    End Property
    Public ReadOnly Property NoUrutIsNull() As Boolean
        Get
            ' Boxing an Int32 never produces Nothing, so this returns False for every value,
            ' including the default 0.
            Return IIf(CObj(NoUrut) Is Nothing, True, False)
        End Get
    End Property
    Private _KodeTipeBus As String = Nothing
    Property KodeTipeBus() As String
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
    Private _NoBangku As String = Nothing
    Property NoBangku() As String
        Get
            Return _NoBangku
        End Get
        Set(ByVal value As String)
            _NoBangku = value
        End Set
    End Property
    Public ReadOnly Property NoBangkuIsNull() As Boolean
        Get
            Return IIf(NoBangku Is Nothing, True, False)
        End Get
    End Property


    Public ReadOnly Property RowArray() As Object()
        Get
            ' An upper bound of 2 gives exactly three slots, one per property.
            Dim _RowArray(2) As Object

            ' As in NoUrutIsNull, the boxed check never matches, so slot 0 always holds NoUrut.
            _RowArray(0) = IIf(CObj(NoUrut) Is Nothing, DBNull.Value, NoUrut)
            ' Unlike slots 0 and 2, a KodeTipeBus of Nothing is stored as Nothing rather than
            ' DBNull.Value.
            _RowArray(1) = KodeTipeBus
            ' A NoBangku of Nothing becomes DBNull.Value.
            _RowArray(2) = IIf(NoBangku Is Nothing, DBNull.Value, NoBangku)


            Return _RowArray
        End Get
    End Property

End Class
