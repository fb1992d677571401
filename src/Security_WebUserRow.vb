' Holds one web user record as a set of nullable column values and turns it back into a positional
' object array. Each column has a plain property over a private backing field, plus a read-only
' companion that reports whether the value is Nothing. Callers fill the properties in any order,
' then read RowArray, whose element order is fixed; RowArray substitutes DBNull.Value for only
' some of the columns. The fields of one instance are the only state, and nothing here validates,
' hashes or interprets the values.
Imports System.Data.SqlClient

Public Class Security_WebUserRow

    ''' <summary>
    ''' Every string column starts as Nothing rather than an empty string, which is what the IsNull
    ''' properties and the DBNull substitution in RowArray test for.
    ''' </summary>
    Private _UserId As String = Nothing
    Private _UserFullName As String = Nothing
    Private _BranchCode As String = Nothing
    Private _EmployeeCode As String = Nothing
    Private _UserProfileId As String = Nothing
    Private _Password As String = Nothing
    Private _Biometric As String = Nothing
    Private _Email As String = Nothing
    Private _ForgotPassword As String = Nothing
    Private _ForgotPasswordToken As String = Nothing
    Private _MustChangePassword As String = Nothing
    ''' <summary>
    ''' Nullable dates start with no value; assigning Nothing to a Date? leaves HasValue False, so
    ''' LastPasswordChangeIsNull reads True until a date is set.
    ''' </summary>
    Private _LastPasswordChange As Date? = Nothing
    Private _PreviousPassword1 As String = Nothing
    Private _PreviousPassword2 As String = Nothing
    Private _PreviousPassword3 As String = Nothing
    Private _Suspended As String = Nothing
    Private _Active As String = Nothing
    Private _IsLoggedOut As String = Nothing
    ''' <summary>
    ''' Assigning Nothing to an Integer stores 0, so the counter starts at zero and has no way to
    ''' hold a missing value.
    ''' </summary>
    Private _CurrentFailedLoginAttempt As Integer = Nothing
    Private _LastLogin As Date? = Nothing
    Private _CB As String = Nothing
    Private _CO As Date? = Nothing
    Private _MB As String = Nothing
    Private _MO As Date? = Nothing

    ''' <summary>
    ''' Leaves every field at its initializer: strings are Nothing, dates have no value and the
    ''' failed-attempt counter is 0.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Property UserId As String
        Get
            Return _UserId
        End Get
        Set(value As String)
            _UserId = value
        End Set
    End Property

    ''' <summary>
    ''' IIf returns Object, and the result is converted to Boolean on return. Only Nothing gives
    ''' True; an empty string "" counts as present. Every other IsNull property repeats this test on
    ''' its own column.
    ''' </summary>
    Public ReadOnly Property UserIdIsNull As Boolean
        Get
            Return IIf(UserId Is Nothing, True, False)
        End Get
    End Property

    Public Property UserFullName As String
        Get
            Return _UserFullName
        End Get
        Set(value As String)
            _UserFullName = value
        End Set
    End Property

    Public ReadOnly Property UserFullNameIsNull As Boolean
        Get
            Return IIf(UserFullName Is Nothing, True, False)
        End Get
    End Property

    Public Property BranchCode As String
        Get
            Return _BranchCode
        End Get
        Set(value As String)
            _BranchCode = value
        End Set
    End Property

    Public ReadOnly Property BranchCodeIsNull As Boolean
        Get
            Return IIf(BranchCode Is Nothing, True, False)
        End Get
    End Property

    Public Property EmployeeCode As String
        Get
            Return _EmployeeCode
        End Get
        Set(value As String)
            _EmployeeCode = value
        End Set
    End Property

    Public ReadOnly Property EmployeeCodeIsNull As Boolean
        Get
            Return IIf(EmployeeCode Is Nothing, True, False)
        End Get
    End Property

    Public Property UserProfileId As String
        Get
            Return _UserProfileId
        End Get
        Set(value As String)
            _UserProfileId = value
        End Set
    End Property

    Public ReadOnly Property UserProfileIdIsNull As Boolean
        Get
            Return IIf(UserProfileId Is Nothing, True, False)
        End Get
    End Property

    ''' <summary>
    ''' The value is kept exactly as assigned; this class does no hashing or comparison, so whatever
    ''' form is stored here is what RowArray emits.
    ''' </summary>
    Public Property Password As String
        Get
            Return _Password
        End Get
        Set(value As String)
            _Password = value
        End Set
    End Property

    Public ReadOnly Property PasswordIsNull As Boolean
        Get
            Return IIf(Password Is Nothing, True, False)
        End Get
    End Property

    Public Property Biometric As String
        Get
            Return _Biometric
        End Get
        Set(value As String)
            _Biometric = value
        End Set
    End Property

    Public ReadOnly Property BiometricIsNull As Boolean
        Get
            Return IIf(Biometric Is Nothing, True, False)
        End Get
    End Property

    Public Property Email As String
        Get
            Return _Email
        End Get
        Set(value As String)
            _Email = value
        End Set
    End Property

    Public ReadOnly Property EmailIsNull As Boolean
        Get
            Return IIf(Email Is Nothing, True, False)
        End Get
    End Property

    Public Property ForgotPassword As String
        Get
            Return _ForgotPassword
        End Get
        Set(value As String)
            _ForgotPassword = value
        End Set
    End Property

    Public ReadOnly Property ForgotPasswordIsNull As Boolean
        Get
            Return IIf(ForgotPassword Is Nothing, True, False)
        End Get
    End Property

    Public Property ForgotPasswordToken As String
        Get
            Return _ForgotPasswordToken
        End Get
        Set(value As String)
            _ForgotPasswordToken = value
        End Set
    End Property

    Public ReadOnly Property ForgotPasswordTokenIsNull As Boolean
        Get
            Return IIf(ForgotPasswordToken Is Nothing, True, False)
        End Get
    End Property

    Public Property MustChangePassword As String
        Get
            Return _MustChangePassword
        End Get
        Set(value As String)
            _MustChangePassword = value
        End Set
    End Property

    Public ReadOnly Property MustChangePasswordIsNull As Boolean
        Get
            Return IIf(MustChangePassword Is Nothing, True, False)
        End Get
    End Property

    Public Property LastPasswordChange As Date?
        Get
            Return _LastPasswordChange
        End Get
        Set(value As Date?)
            _LastPasswordChange = value
        End Set
    End Property

    ''' <summary>
    ''' On a Nullable(Of Date), Is Nothing is True exactly when HasValue is False, so a stored date
    ''' of any value, even the minimum date, reports False.
    ''' </summary>
    Public ReadOnly Property LastPasswordChangeIsNull As Boolean
        Get
            Return IIf(LastPasswordChange Is Nothing, True, False)
        End Get
    End Property

    ''' <summary>
    ''' The three previous-password slots are independent fields; setting one never shifts the
    ''' others, so any rotation from slot 1 to 2 to 3 has to be done by assigning each slot.
    ''' </summary>
    Public Property PreviousPassword1 As String
        Get
            Return _PreviousPassword1
        End Get
        Set(value As String)
            _PreviousPassword1 = value
        End Set
    End Property

    Public ReadOnly Property PreviousPassword1IsNull As Boolean
        Get
            Return IIf(PreviousPassword1 Is Nothing, True, False)
        End Get
    End Property

    Public Property PreviousPassword2 As String
        Get
            Return _PreviousPassword2
        End Get
        Set(value As String)
            _PreviousPassword2 = value
        End Set
    End Property

    Public ReadOnly Property PreviousPassword2IsNull As Boolean
        Get
            Return IIf(PreviousPassword2 Is Nothing, True, False)
        End Get
    End Property

    Public Property PreviousPassword3 As String
        Get
            Return _PreviousPassword3
        End Get
        Set(value As String)
            _PreviousPassword3 = value
        End Set
    End Property

    Public ReadOnly Property PreviousPassword3IsNull As Boolean
        Get
            Return IIf(PreviousPassword3 Is Nothing, True, False)
        End Get
    End Property

    ''' <summary>
    ''' Suspended, Active, IsLoggedOut, ForgotPassword and MustChangePassword are plain strings; the
    ''' class attaches no meaning to their contents and accepts any text.
    ''' </summary>
    Public Property Suspended As String
        Get
            Return _Suspended
        End Get
        Set(value As String)
            _Suspended = value
        End Set
    End Property

    Public ReadOnly Property SuspendedIsNull As Boolean
        Get
            Return IIf(Suspended Is Nothing, True, False)
        End Get
    End Property

    Public Property Active As String
        Get
            Return _Active
        End Get
        Set(value As String)
            _Active = value
        End Set
    End Property

    Public ReadOnly Property ActiveIsNull As Boolean
        Get
            Return IIf(Active Is Nothing, True, False)
        End Get
    End Property

    Public Property IsLoggedOut As String
        Get
            Return _IsLoggedOut
        End Get
        Set(value As String)
            _IsLoggedOut = value
        End Set
    End Property

    Public ReadOnly Property IsLoggedOutIsNull As Boolean
        Get
            Return IIf(IsLoggedOut Is Nothing, True, False)
        End Get
    End Property

    ''' <summary>
    ''' There is no range check, so negative or very large counts are stored as given.
    ''' </summary>
    Public Property CurrentFailedLoginAttempt As Integer
        Get
            Return _CurrentFailedLoginAttempt
        End Get
        Set(value As Integer)
            _CurrentFailedLoginAttempt = value
        End Set
    End Property

    ''' <summary>
    ''' CObj boxes the Integer into a non-null object, so this property returns False for every
    ''' value, including 0; it cannot tell an untouched counter from a real zero.
    ''' </summary>
    Public ReadOnly Property CurrentFailedLoginAttemptIsNull As Boolean
        Get
            Return IIf(CObj(CurrentFailedLoginAttempt) Is Nothing, True, False)
        End Get
    End Property

    Public Property LastLogin As Date?
        Get
            Return _LastLogin
        End Get
        Set(value As Date?)
            _LastLogin = value
        End Set
    End Property

    Public ReadOnly Property LastLoginIsNull As Boolean
        Get
            Return IIf(LastLogin Is Nothing, True, False)
        End Get
    End Property

    Public Property CB As String
        Get
            Return _CB
        End Get
        Set(value As String)
            _CB = value
        End Set
    End Property

    Public ReadOnly Property CBIsNull As Boolean
        Get
            Return IIf(CB Is Nothing, True, False)
        End Get
    End Property

    ''' <summary>
    ''' RowArray places this value directly instead of through IIf, so a CO with no value shows up
    ''' there as Nothing rather than DBNull.Value.
    ''' </summary>
    Public Property CO As Date?
        Get
            Return _CO
        End Get
        Set(value As Date?)
            _CO = value
        End Set
    End Property

    Public ReadOnly Property COIsNull As Boolean
        Get
            Return IIf(CO Is Nothing, True, False)
        End Get
    End Property

    Public Property MB As String
        Get
            Return _MB
        End Get
        Set(value As String)
            _MB = value
        End Set
    End Property

    Public ReadOnly Property MBIsNull As Boolean
        Get
            Return IIf(MB Is Nothing, True, False)
        End Get
    End Property

    ''' <summary>
    ''' Unlike CO, a missing MO is turned into DBNull.Value by RowArray.
    ''' </summary>
    Public Property MO As Date?
        Get
            Return _MO
        End Get
        Set(value As Date?)
            _MO = value
        End Set
    End Property

    Public ReadOnly Property MOIsNull As Boolean
        Get
            Return IIf(MO Is Nothing, True, False)
        End Get
    End Property

    ''' <summary>
    ''' Builds a new 24-element array on every read, one element per column in the order listed
    ''' below. Positions are the contract: adding or reordering a column means changing this list,
    ''' the array below and any code that reads the array by index, together.
    ''' </summary>
    Public ReadOnly Property RowArray As Object()

        'UserId
        'UserFullName
        'BranchCode
        'EmployeeCode
        'UserProfileId
        'Password
        'Biometric
        'Email
        'ForgotPassword
        'ForgotPasswordToken
        'MustChangePassword
        'LastPasswordChange
        'PreviousPassword1
        'PreviousPassword2
        'PreviousPassword3
        'Suspended
        'Active
        'IsLoggedOut
        'CurrentFailedLoginAttempt
        'LastLogin
        'CB
        'CO
        'MB
        'MO

        Get
            ' BranchCode, EmployeeCode, Biometric, Email, ForgotPasswordToken, MustChangePassword,
            ' LastPasswordChange, the three previous passwords, LastLogin, MB and MO become
            ' DBNull.Value when missing. UserId, UserFullName, UserProfileId, Password,
            ' ForgotPassword, Suspended, Active, IsLoggedOut, CB and CO are placed as-is. For
            ' example, with both UserId and Email unset, element 0 is Nothing while element 7 is
            ' DBNull.Value. IIf evaluates both branches before choosing, which only reads
            ' properties here. A set Date? ends up as a boxed Date.
            Return New Object() {
                UserId,
                UserFullName,
                IIf(BranchCode Is Nothing, DBNull.Value, BranchCode),
                IIf(EmployeeCode Is Nothing, DBNull.Value, EmployeeCode),
                UserProfileId,
                Password,
                IIf(Biometric Is Nothing, DBNull.Value, Biometric),
                IIf(Email Is Nothing, DBNull.Value, Email),
                ForgotPassword,
                IIf(ForgotPasswordToken Is Nothing, DBNull.Value, ForgotPasswordToken),
                IIf(MustChangePassword Is Nothing, DBNull.Value, MustChangePassword),
                IIf(LastPasswordChange Is Nothing, DBNull.Value, LastPasswordChange),
                IIf(PreviousPassword1 Is Nothing, DBNull.Value, PreviousPassword1),
                IIf(PreviousPassword2 Is Nothing, DBNull.Value, PreviousPassword2),
                IIf(PreviousPassword3 Is Nothing, DBNull.Value, PreviousPassword3),
                Suspended,
                Active,
                IsLoggedOut,
                CurrentFailedLoginAttempt,
                IIf(LastLogin Is Nothing, DBNull.Value, LastLogin),
                CB,
                CO,
                IIf(MB Is Nothing, DBNull.Value, MB),
                IIf(MO Is Nothing, DBNull.Value, MO)
            }
        End Get
    End Property

End Class
