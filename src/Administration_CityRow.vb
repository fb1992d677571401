''' <summary>
''' Holds one city record as six values: a code, a name, two strings and two nullable dates, all
''' starting as Nothing. Each value has a matching IsNull flag that is true while the value is
''' Nothing. RowArray packs the six values into an Object array in a fixed order, with some Nothing
''' values swapped for DBNull.Value.
''' </summary>
Public Class Administration_CityRow
    Private _KodeKota As String = Nothing
    Property KodeKota As String
        Get
            Return _KodeKota
        End Get
        Set(value As String)
            _KodeKota = value
        End Set
    End Property
    ReadOnly Property KodeKotaIsNull As Boolean
        Get
            ' IIf returns an Object, which is converted to Boolean on return; the same check is
            ' repeated for every field.
            Return IIf(KodeKota Is Nothing, True, False)
        End Get
    End Property
    Private _NamaKota As String = Nothing
    Property NamaKota As String
        Get
            Return _NamaKota
        End Get
        Set(value As String)
            _NamaKota = value
        End Set
    End Property
    ReadOnly Property NamaKotaIsNull As Boolean
        Get
            Return IIf(NamaKota Is Nothing, True, False)
        End Get
    End Property
    Private _CB As String = Nothing
    Property CB As String
        Get
            Return _CB
        End Get
        Set(value As String)
            _CB = value
        End Set
    End Property
    ReadOnly Property CBIsNull As Boolean
        Get
            Return IIf(CB Is Nothing, True, False)
        End Get
    End Property
    Private _CO As Date? = Nothing
    Property CO As Date?
        Get
            Return _CO
        End Get
        Set(value As Date?)
            _CO = value
        End Set
    End Property
    ReadOnly Property COIsNull As Boolean
        Get
            ' For a nullable Date, Is Nothing is true exactly when no date has been set.
            Return IIf(CO Is Nothing, True, False)
        End Get
    End Property
    Private _MB As String = Nothing
    Property MB As String
        Get
            Return _MB
        End Get
        Set(value As String)
            _MB = value
        End Set
    End Property
    ReadOnly Property MBIsNull As Boolean
        Get
            Return IIf(MB Is Nothing, True, False)
        End Get
    End Property
    Private _MO As Date? = Nothing
    Property MO As Date?
        Get
            Return _MO
        End Get
        Set(value As Date?)
            _MO = value
        End Set
    End Property
    ReadOnly Property MOIsNull As Boolean
        Get
            Return IIf(MO Is Nothing, True, False)
        End Get
    End Property
    ReadOnly Property RowArray As Object()
        Get
            ' The order is KodeKota, NamaKota, CB, CO, MB, MO. Only NamaKota, MB and MO are turned
            ' into DBNull.Value when Nothing; KodeKota, CB and CO are placed as they are, so an
            ' unset one stays Nothing.
            Return {
                KodeKota,
                IIf(NamaKota Is Nothing, DBNull.Value, CObj(NamaKota)),
                CB,
                CO,
                IIf(MB Is Nothing, DBNull.Value, CObj(MB)),
                IIf(MO Is Nothing, DBNull.Value, CObj(MO))
            }
        End Get
    End Property
End Class
