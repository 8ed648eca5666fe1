''' <summary>
''' Typed data set of postal addresses: a user's address book (AddressBook.addressData) and a
''' cart's billing and shipping address (CartData.addressData, row 0 billing, row 1 shipping).
''' Stored with GetXml and read back with ReadXml into the same table.
''' </summary>
Public Class BV2Addresses
    Inherits DataSet

    ''' <summary>
    ''' The set's single table, created in the constructor and returned by BV2Address.
    ''' </summary>
    Private _address As BV2AddressDataTable

    ''' <summary>
    ''' "BV2Addresses" and "BV2Address" are the XML element names GetXml writes and ReadXml matches,
    ''' so stored address books and cart addresses depend on them.
    ''' </summary>
    Public Sub New()
        MyBase.New("BV2Addresses")
        _address = New BV2AddressDataTable
        ' Adding the table to Tables is what puts it in GetXml output and lets ReadXml fill it.
        Tables.Add(_address)
    End Sub

    Public ReadOnly Property BV2Address() As BV2AddressDataTable
        Get
            Return _address
        End Get
    End Property

    Public Class BV2AddressDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("BV2Address")
            ' Column order matters here. These nine text columns take ItemArray positions 0 to 8,
            ' CountryID and StateID take positions 9 and 10 as Long, and Reserved takes position
            ' 11.
            For Each name As String In New String() {"FirstName", "LastName", "Address1", "Address2", "City", "State", "Zip", "Country", "Phone"}
                Columns.Add(name, GetType(String))
            Next
            Columns.Add("CountryID", GetType(Long))
            Columns.Add("StateID", GetType(Long))
            ' Kept so rows take the twelve values ShoppingCart.vb adds; nothing reads it.
            Columns.Add("Reserved", GetType(String))
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As BV2AddressRow
            Get
                Return CType(Rows(index), BV2AddressRow)
            End Get
        End Property

        ''' <summary>
        ''' Same as Rows.Count; it is 0 for an empty address book, such as the one BV2Store returns
        ''' when no one is signed in.
        ''' </summary>
        Public ReadOnly Property Count() As Integer
            Get
                Return Rows.Count
            End Get
        End Property

        ''' <summary>
        ''' Returns a detached row with this table's columns. It is not in the table, and not in
        ''' GetXml output, until AddBV2AddressRow(row) adds it.
        ''' </summary>
        Public Function NewBV2AddressRow() As BV2AddressRow
            Return CType(NewRow(), BV2AddressRow)
        End Function

        Public Sub AddBV2AddressRow(ByVal row As BV2AddressRow)
            Rows.Add(row)
        End Sub

        ''' <summary>
        ''' Builds and appends a row from twelve positional values and returns it; the tenth
        ''' argument, CountryID, lands in column 9.
        ''' </summary>
        Public Function AddBV2AddressRow(ByVal FirstName As String, ByVal LastName As String, ByVal Address1 As String, ByVal Address2 As String, ByVal City As String, ByVal State As String, ByVal Zip As String, ByVal Country As String, ByVal Phone As String, ByVal CountryID As Long, ByVal StateID As Long, ByVal Reserved As String) As BV2AddressRow
            Dim row As BV2AddressRow = NewBV2AddressRow()
            ' The order must match the constructor's columns. Swapping State and StateID would put
            ' text into a Long column, and the assignment would throw.
            row.ItemArray = New Object() {FirstName, LastName, Address1, Address2, City, State, Zip, Country, Phone, CountryID, StateID, Reserved}
            Rows.Add(row)
            Return row
        End Function

        Protected Overrides Function CreateInstance() As DataTable
            Return New BV2AddressDataTable
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(BV2AddressRow)
        End Function

        ''' <summary>
        ''' Each NewRow and each row ReadXml loads is made here as a BV2AddressRow, so the casts in
        ''' Item and NewBV2AddressRow hold. CreateInstance does the same for copies of the table.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New BV2AddressRow(builder)
        End Function
    End Class

    Public Class BV2AddressRow
        Inherits DataRow

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        ''' <summary>
        ''' Shared by the typed getters. DBNull raises StrongTypingException naming the column, so
        ''' test IsXxxNull before reading a column that may be empty.
        ''' </summary>
        Private Function GetValue(ByVal column As String) As Object
            If IsNull(column) Then
                Throw New StrongTypingException("The value for column '" & column & "' in table 'BV2Address' is DBNull.", Nothing)
            End If
            Return Me(column)
        End Function

        Public Property FirstName() As String
            Get
                Return CStr(GetValue("FirstName"))
            End Get
            Set(ByVal value As String)
                Me("FirstName") = value
            End Set
        End Property

        Public Property LastName() As String
            Get
                Return CStr(GetValue("LastName"))
            End Get
            Set(ByVal value As String)
                Me("LastName") = value
            End Set
        End Property

        Public Property Address1() As String
            Get
                Return CStr(GetValue("Address1"))
            End Get
            Set(ByVal value As String)
                Me("Address1") = value
            End Set
        End Property

        Public Property Address2() As String
            Get
                Return CStr(GetValue("Address2"))
            End Get
            Set(ByVal value As String)
                Me("Address2") = value
            End Set
        End Property

        Public Property City() As String
            Get
                Return CStr(GetValue("City"))
            End Get
            Set(ByVal value As String)
                Me("City") = value
            End Set
        End Property

        Public Property State() As String
            Get
                Return CStr(GetValue("State"))
            End Get
            Set(ByVal value As String)
                Me("State") = value
            End Set
        End Property

        Public Property Zip() As String
            Get
                Return CStr(GetValue("Zip"))
            End Get
            Set(ByVal value As String)
                Me("Zip") = value
            End Set
        End Property

        Public Property Country() As String
            Get
                Return CStr(GetValue("Country"))
            End Get
            Set(ByVal value As String)
                Me("Country") = value
            End Set
        End Property

        Public Property Phone() As String
            Get
                Return CStr(GetValue("Phone"))
            End Get
            Set(ByVal value As String)
                Me("Phone") = value
            End Set
        End Property

        ''' <summary>
        ''' The value reads back as Long because the column is typed. A missing CountryID element in
        ''' the XML leaves DBNull, and this getter then throws.
        ''' </summary>
        Public Property CountryID() As Long
            Get
                Return CLng(GetValue("CountryID"))
            End Get
            Set(ByVal value As Long)
                Me("CountryID") = value
            End Set
        End Property

        Public Property StateID() As Long
            Get
                Return CLng(GetValue("StateID"))
            End Get
            Set(ByVal value As Long)
                Me("StateID") = value
            End Set
        End Property

        ''' <summary>
        ''' These checks read the column directly and never throw.
        ''' </summary>
        Public Function IsFirstNameNull() As Boolean
            Return IsNull("FirstName")
        End Function

        Public Function IsLastNameNull() As Boolean
            Return IsNull("LastName")
        End Function

        Public Function IsAddress1Null() As Boolean
            Return IsNull("Address1")
        End Function

        Public Function IsAddress2Null() As Boolean
            Return IsNull("Address2")
        End Function

        Public Function IsCityNull() As Boolean
            Return IsNull("City")
        End Function

        Public Function IsStateNull() As Boolean
            Return IsNull("State")
        End Function

        Public Function IsZipNull() As Boolean
            Return IsNull("Zip")
        End Function

        Public Function IsPhoneNull() As Boolean
            Return IsNull("Phone")
        End Function

        Public Function IsCountryIDNull() As Boolean
            Return IsNull("CountryID")
        End Function

        Public Function IsStateIDNull() As Boolean
            Return IsNull("StateID")
        End Function
    End Class

End Class
