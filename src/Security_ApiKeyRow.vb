''' <summary>
''' Holds one API key record's column values in memory, with an IsNull flag for each column, and
''' RowArray turns them into an object array in column order for database row loading, with each
''' Nothing replaced by DBNull.Value.
''' </summary>
Public Class Security_ApiKeyRow
    ''' <summary>
    ''' Integer is a value type, so this starts at 0 rather than an absent value.
    ''' </summary>
    Private _Id As Integer = Nothing
    Private _ApiKey As String = Nothing
    Private _Note As String = Nothing
    Private _CB As String = Nothing
    Private _CO As DateTime? = Nothing
    Private _RouteId As String = Nothing
    Public Property Id As Integer
        Get
          Return _Id
        End Get
        Set (value as Integer)
          _Id = value
        End Set
    End Property
    Public ReadOnly Property IdIsNull As Boolean
        Get
            ' Boxing an Integer always yields an object, so this returns False even when Id is 0.
            Return If(CObj(Id) Is Nothing,True,False)
        End Get
      End Property
    Public Property ApiKey As String
        Get
          Return _ApiKey
        End Get
        Set (value as String)
          _ApiKey = value
        End Set
    End Property
    Public ReadOnly Property ApiKeyIsNull As Boolean
        Get
            Return If(ApiKey Is Nothing,True,False)
        End Get
      End Property
    Public Property Note As String
        Get
          Return _Note
        End Get
        Set (value as String)
          _Note = value
        End Set
    End Property
    Public ReadOnly Property NoteIsNull As Boolean
        Get
            Return If(Note Is Nothing,True,False)
        End Get
      End Property
    Public Property CB As String
        Get
          Return _CB
        End Get
        Set (value as String)
          _CB = value
        End Set
    End Property
    Public ReadOnly Property CBIsNull As Boolean
        Get
            Return If(CB Is Nothing,True,False)
        End Get
      End Property
    ''' <summary>
    ''' Nothing here means no timestamp is set; it is distinct from DateTime.MinValue.
    ''' </summary>
    Public Property CO As DateTime?
        Get
          Return _CO
        End Get
        Set (value as DateTime?)
          _CO = value
        End Set
    End Property
    Public ReadOnly Property COIsNull As Boolean
        Get
            Return If(CO Is Nothing,True,False)
        End Get
      End Property
    Public Property RouteId As String
        Get
          Return _RouteId
        End Get
        Set (value as String)
          _RouteId = value
        End Set
    End Property
    Public ReadOnly Property RouteIdIsNull As Boolean
        Get
            Return If(RouteId Is Nothing,True,False)
        End Get
      End Property
    Public ReadOnly Property RowArray As Object()
        Get
            ' The first slot stays Nothing whatever Id holds, and the other five follow the field
            ' order. For example, with Note unset, index 2 holds DBNull.Value.
            Return New Object() _
            { _
                nothing _
                ,IIf(ApiKey Is Nothing, DBNull.Value ,ApiKey) _
                ,IIf(Note Is Nothing, DBNull.Value ,Note) _
                ,IIf(CB Is Nothing, DBNull.Value ,CB) _
                ,IIf(CO Is Nothing, DBNull.Value ,CO) _
                ,IIf(RouteId Is Nothing, DBNull.Value ,RouteId) _
            }
        End Get
    End Property
End Class
