''' <summary>
''' Holds one row made of two string values, a plotting code and a seat number, and reports whether
''' each is Nothing.
''' </summary>
Public Class Process_PlottingSeatRow

    Private _KodePlotting As String = Nothing
    Property KodePlotting() As String
        Get
            Return _KodePlotting
        End Get
        Set(ByVal Value As String)
            _KodePlotting = Value
        End Set
    End Property
    ReadOnly Property KodePlottingIsNull() As Boolean
        Get
            ' Only Nothing counts as null here, so an empty string reads as set; IIf returns
            ' Object, which is converted to Boolean.
            Return IIf(KodePlotting Is Nothing, True, False)
        End Get
    End Property

    Private _NoBangku As String = Nothing
    Property NoBangku() As String
        Get
            Return _NoBangku
        End Get
        Set(ByVal Value As String)
            _NoBangku = Value
        End Set
    End Property
    ReadOnly Property NoBangkuIsNull() As Boolean
        Get
            Return IIf(NoBangku Is Nothing, True, False)
        End Get
    End Property


    ''' <summary>
    ''' Builds a new array on each call, always in the order KodePlotting then NoBangku, so
    ''' position-based readers depend on that order.
    ''' </summary>
    ReadOnly Property RowArray() As Object()
        Get
            Return New Object() { _
                                                 Me.KodePlotting, _
                                                 Me.NoBangku _
                                                 }
        End Get
    End Property


End Class
