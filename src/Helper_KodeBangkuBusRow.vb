''' <summary>
''' Holds two string codes that may be Nothing, with an IsNull check for each, and returns both as a
''' two-element object array in which only a missing KodeBangku is turned into DBNull.Value.
''' </summary>
Public Class Helper_KodeBangkuBusRow

    Private _KodeTipeBus As String = Nothing

    Private _KodeBangku As String = Nothing

    Public Property KodeTipeBus() As String
        Get
            Return Me._KodeTipeBus
        End Get
        Set(ByVal value As String)
            Me._KodeTipeBus = value
        End Set
    End Property

    Public ReadOnly Property KodeTipeBusIsNull() As Boolean
        Get
            ' True only when the field is Nothing; an empty string still counts as set.
            Return IIf(Me.KodeTipeBus Is Nothing, True, False)
        End Get
    End Property

    Public Property KodeBangku() As String
        Get
            Return Me._KodeBangku
        End Get
        Set(ByVal value As String)
            Me._KodeBangku = value
        End Set
    End Property

    Public ReadOnly Property KodeBangkuIsNull() As Boolean
        Get
            Return IIf(Me.KodeBangku Is Nothing, True, False)
        End Get
    End Property

    Public ReadOnly Property RowArray() As Object()
        Get
            ' Order is KodeTipeBus then KodeBangku; for example, both unset gives {Nothing,
            ' DBNull.Value}.
            Return New Object() {Me.KodeTipeBus, IIf(Me.KodeBangku Is Nothing, System.DBNull.Value, Me.KodeBangku)}
        End Get
    End Property

End Class
