Namespace CallaRel
''' <summary>
''' Plain holder for account fields. Every string field starts empty rather than Nothing, so reading
''' a field that was never set returns an empty string.
''' </summary>
Public Class UserAccount
    Private _Guid As String = ""
    Private _UserName As String = ""
    Private _Password As String = ""
    Private _FirstName As String = ""
    Private _LastName As String = ""
    ''' <summary>
    ''' ID reads and writes the _Guid field, and nothing here checks the value's format.
    ''' </summary>
    Public Property ID() As String
        Get
            Return Me._Guid
        End Get
        Set(ByVal Value As String)
            Me._Guid = Value
        End Set
    End Property
    Property UserName() As String
        Get
            Return _UserName
        End Get
        Set(ByVal Value As String)
            _UserName = Value
        End Set
    End Property
    ''' <summary>
    ''' Password is stored and returned exactly as given.
    ''' </summary>
    Property Password() As String
        Get
            Return _Password
        End Get
        Set(ByVal Value As String)
            _Password = Value
        End Set
    End Property
    Property FirstName() As String
        Get
            Return _FirstName
        End Get
        Set(ByVal Value As String)
            _FirstName = Value
        End Set
    End Property
    ''' <summary>
    ''' LastName is typed Object but backed by a String field. The setter converts implicitly, so a
    ''' value that can't become a String throws when assigned.
    ''' </summary>
    Property LastName() As Object
        Get
            Return _LastName
        End Get
        Set(ByVal Value As Object)
            _LastName = Value
        End Set
    End Property
End Class
End Namespace
