''' <summary>
''' Holds one configuration row of three nullable strings (key, value, available value), each with
''' an IsNull flag, and exposes the row as an object array whose slots follow that fixed order, so
''' column positions depend on it.
''' </summary>
Public Class Security_AppConfigRow
    Private _ConfigKey As String = Nothing
    Private _ConfigValue As String = Nothing
    Private _AvailableValue As String = Nothing

    Public Property ConfigKey() As String
        Get
            Return _ConfigKey
        End Get
        Set(ByVal value As String)
            _ConfigKey = value
        End Set
    End Property
    Public ReadOnly Property ConfigKeyIsNull() As Boolean
        Get
            ' True only when the key is Nothing; an empty string counts as not null.
            Return IIf(ConfigKey Is Nothing, True, False)
        End Get
    End Property

    Public Property ConfigValue() As String
        Get
            Return _ConfigValue
        End Get
        Set(ByVal value As String)
            _ConfigValue = value
        End Set
    End Property
    Public ReadOnly Property ConfigValueIsNull() As Boolean
        Get
            Return IIf(ConfigValue Is Nothing, True, False)
        End Get
    End Property

    Public Property AvailableValue() As String
        Get
            Return _AvailableValue
        End Get
        Set(ByVal value As String)
            _AvailableValue = value
        End Set
    End Property
    Public ReadOnly Property AvailableValueIsNull() As Boolean
        Get
            Return IIf(AvailableValue Is Nothing, True, False)
        End Get
    End Property

    Public ReadOnly Property RowArray() As Object()
        Get
            ' ConfigValue and AvailableValue become DBNull.Value when Nothing, but the key is
            ' passed as is, so an unset key leaves Nothing in slot 0.
            Return New Object() {Me.ConfigKey, IIf(Me.ConfigValue Is Nothing, DBNull.Value, Me.ConfigValue), IIf(Me.AvailableValue Is Nothing, DBNull.Value, Me.AvailableValue)}
        End Get
    End Property

End Class
