''' <summary>
''' Typed data set of a cart's payment and shipping choices (CartData.legacyData): one
''' CreditCardInfo row and one ShippingInfo row. Stored with GetXml and read back with ReadXml into
''' the same tables.
''' </summary>
Public Class BV1CartLegacyData
    Inherits DataSet

    Private _creditCardInfo As CreditCardInfoDataTable
    Private _shippingInfo As ShippingInfoDataTable

    ''' <summary>
    ''' The data set and table names set here become the XML element names GetXml writes; ReadXml
    ''' matches stored XML back to these tables by those names, so renaming either stops saved carts
    ''' from loading.
    ''' </summary>
    Public Sub New()
        MyBase.New("BV1CartLegacyData")
        _creditCardInfo = New CreditCardInfoDataTable
        _shippingInfo = New ShippingInfoDataTable
        ' Adding the tables to Tables is what puts them in GetXml output and lets ReadXml fill
        ' them; the fields alone would not.
        Tables.Add(_creditCardInfo)
        Tables.Add(_shippingInfo)
    End Sub

    ''' <summary>
    ''' Callers reach rows through this table's default Item property, e.g. CreditCardInfo(0) for
    ''' the first row.
    ''' </summary>
    Public ReadOnly Property CreditCardInfo() As CreditCardInfoDataTable
        Get
            Return _creditCardInfo
        End Get
    End Property

    Public ReadOnly Property ShippingInfo() As ShippingInfoDataTable
        Get
            Return _shippingInfo
        End Get
    End Property

    ' Shared by both rows: a typed read of a null column throws, as in a generated data set.
    Private Shared Function GetValue(ByVal row As DataRow, ByVal column As String) As Object
        ' Every typed getter goes through here, so a DBNull column raises StrongTypingException
        ' instead of a cast error; callers test the matching IsXxxNull method first.
        If row.IsNull(column) Then
            Throw New StrongTypingException("The value for column '" & column & "' in table '" & row.Table.TableName & "' is DBNull.", Nothing)
        End If
        ' The raw value is returned, and the calling property converts it with CStr, CLng or CDbl.
        Return row(column)
    End Function

#Region " CreditCardInfo "

    Public Class CreditCardInfoDataTable
        Inherits DataTable

        ' The order of the fourteen values ShoppingCart.vb passes to AddCreditCardInfoRow. The
        ' Reserved columns fill that row out; nothing reads them.
        Private Shared ReadOnly ColumnNames() As String = {"NameOnCard", "CardNumber", "CardType", "ExpMonth", "ExpYear", "CVV", "Email", "Reserved1", "Reserved2", "Reserved3", "PaymentMethodID", "PaymentMethodName", "Reserved4", "Reserved5"}

        Public Sub New()
            MyBase.New("CreditCardInfo")
            ' Columns are created in ColumnNames order. Only ExpMonth and ExpYear are typed Long,
            ' so a month of 12 read back from XML is a number, while every other column stays
            ' text.
            For Each name As String In ColumnNames
                If name = "ExpMonth" OrElse name = "ExpYear" Then
                    Columns.Add(name, GetType(Long))
                Else
                    Columns.Add(name, GetType(String))
                End If
            Next
        End Sub

        ''' <summary>
        ''' The cast works because NewRowFromBuilder makes every row of this table a
        ''' CreditCardInfoRow; an index past the last row throws.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As CreditCardInfoRow
            Get
                Return CType(Rows(index), CreditCardInfoRow)
            End Get
        End Property

        ''' <summary>
        ''' Appends a row and returns it. Nothing here keeps the table to one row, so a second call
        ''' adds a second row rather than replacing the first.
        ''' </summary>
        Public Function AddCreditCardInfoRow(ByVal NameOnCard As String, ByVal CardNumber As String, ByVal CardType As String, ByVal ExpMonth As Long, ByVal ExpYear As Long, ByVal CVV As String, ByVal Email As String, ByVal Reserved1 As String, ByVal Reserved2 As String, ByVal Reserved3 As String, ByVal PaymentMethodID As String, ByVal PaymentMethodName As String, ByVal Reserved4 As String, ByVal Reserved5 As String) As CreditCardInfoRow
            Dim row As CreditCardInfoRow = CType(NewRow(), CreditCardInfoRow)
            ' ItemArray is positional. The fourth argument lands in column 3 (ExpMonth) and the
            ' eleventh in column 10 (PaymentMethodID), so the arguments and ColumnNames must stay
            ' in the same order.
            row.ItemArray = New Object() {NameOnCard, CardNumber, CardType, ExpMonth, ExpYear, CVV, Email, Reserved1, Reserved2, Reserved3, PaymentMethodID, PaymentMethodName, Reserved4, Reserved5}
            Rows.Add(row)
            Return row
        End Function

        ''' <summary>
        ''' DataTable calls this when it copies or clones the table, so copies keep the typed class
        ''' and its columns.
        ''' </summary>
        Protected Overrides Function CreateInstance() As DataTable
            Return New CreditCardInfoDataTable
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(CreditCardInfoRow)
        End Function

        ''' <summary>
        ''' Each NewRow, and each row ReadXml loads, is built here, which is why the CType casts in
        ''' Item and AddCreditCardInfoRow succeed.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New CreditCardInfoRow(builder)
        End Function
    End Class

    ''' <summary>
    ''' A typed view over one row. Its properties read and write columns by name, so they do not
    ''' depend on column order.
    ''' </summary>
    Public Class CreditCardInfoRow
        Inherits DataRow

        ''' <summary>
        ''' Friend, so outside this assembly rows come only from the table's NewRow.
        ''' </summary>
        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property NameOnCard() As String
            Get
                Return CStr(GetValue(Me, "NameOnCard"))
            End Get
            Set(ByVal value As String)
                Me("NameOnCard") = value
            End Set
        End Property

        Public Property CardNumber() As String
            Get
                Return CStr(GetValue(Me, "CardNumber"))
            End Get
            Set(ByVal value As String)
                Me("CardNumber") = value
            End Set
        End Property

        Public Property CardType() As String
            Get
                Return CStr(GetValue(Me, "CardType"))
            End Get
            Set(ByVal value As String)
                Me("CardType") = value
            End Set
        End Property

        ''' <summary>
        ''' The column is Long, and CLng hands back the stored number; an ExpMonth of 7 reads back
        ''' as 7 after a GetXml/ReadXml round trip.
        ''' </summary>
        Public Property ExpMonth() As Long
            Get
                Return CLng(GetValue(Me, "ExpMonth"))
            End Get
            Set(ByVal value As Long)
                Me("ExpMonth") = value
            End Set
        End Property

        Public Property ExpYear() As Long
            Get
                Return CLng(GetValue(Me, "ExpYear"))
            End Get
            Set(ByVal value As Long)
                Me("ExpYear") = value
            End Set
        End Property

        Public Property CVV() As String
            Get
                Return CStr(GetValue(Me, "CVV"))
            End Get
            Set(ByVal value As String)
                Me("CVV") = value
            End Set
        End Property

        Public Property Email() As String
            Get
                Return CStr(GetValue(Me, "Email"))
            End Get
            Set(ByVal value As String)
                Me("Email") = value
            End Set
        End Property

        Public Property PaymentMethodID() As String
            Get
                Return CStr(GetValue(Me, "PaymentMethodID"))
            End Get
            Set(ByVal value As String)
                Me("PaymentMethodID") = value
            End Set
        End Property

        Public Property PaymentMethodName() As String
            Get
                Return CStr(GetValue(Me, "PaymentMethodName"))
            End Get
            Set(ByVal value As String)
                Me("PaymentMethodName") = value
            End Set
        End Property

        ''' <summary>
        ''' These checks guard the getters above, which throw on DBNull. A row loaded by ReadXml
        ''' holds DBNull in any column whose element was absent from the XML.
        ''' </summary>
        Public Function IsNameOnCardNull() As Boolean
            Return IsNull("NameOnCard")
        End Function

        Public Function IsCardNumberNull() As Boolean
            Return IsNull("CardNumber")
        End Function

        Public Function IsCardTypeNull() As Boolean
            Return IsNull("CardType")
        End Function

        Public Function IsExpMonthNull() As Boolean
            Return IsNull("ExpMonth")
        End Function

        Public Function IsExpYearNull() As Boolean
            Return IsNull("ExpYear")
        End Function

        Public Function IsCVVNull() As Boolean
            Return IsNull("CVV")
        End Function

        Public Function IsEmailNull() As Boolean
            Return IsNull("Email")
        End Function

        Public Function IsPaymentMethodIDNull() As Boolean
            Return IsNull("PaymentMethodID")
        End Function
    End Class

#End Region

#Region " ShippingInfo "

    ''' <summary>
    ''' Same pattern as CreditCardInfoDataTable, with four columns in the order AddShippingInfoRow
    ''' fills them. ShipMethodPrice is the only Double column.
    ''' </summary>
    Public Class ShippingInfoDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("ShippingInfo")
            Columns.Add("ShipMethodID", GetType(Long))
            Columns.Add("ShipMethodName", GetType(String))
            Columns.Add("ShipMethodPrice", GetType(Double))
            Columns.Add("ShipMethodType", GetType(Long))
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As ShippingInfoRow
            Get
                Return CType(Rows(index), ShippingInfoRow)
            End Get
        End Property

        ''' <summary>
        ''' Appends one row with values taken by position, so the first argument fills ShipMethodID
        ''' and the third fills ShipMethodPrice.
        ''' </summary>
        Public Function AddShippingInfoRow(ByVal ShipMethodID As Long, ByVal ShipMethodName As String, ByVal ShipMethodPrice As Double, ByVal ShipMethodType As Long) As ShippingInfoRow
            Dim row As ShippingInfoRow = CType(NewRow(), ShippingInfoRow)
            row.ItemArray = New Object() {ShipMethodID, ShipMethodName, ShipMethodPrice, ShipMethodType}
            Rows.Add(row)
            Return row
        End Function

        Protected Overrides Function CreateInstance() As DataTable
            Return New ShippingInfoDataTable
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(ShippingInfoRow)
        End Function

        ''' <summary>
        ''' Makes each row a ShippingInfoRow, which the cast in Item relies on.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New ShippingInfoRow(builder)
        End Function
    End Class

    ''' <summary>
    ''' Getters throw StrongTypingException when their column is DBNull, e.g. after ReadXml of a
    ''' ShippingInfo element with no ShipMethodPrice.
    ''' </summary>
    Public Class ShippingInfoRow
        Inherits DataRow

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public Property ShipMethodID() As Long
            Get
                Return CLng(GetValue(Me, "ShipMethodID"))
            End Get
            Set(ByVal value As Long)
                Me("ShipMethodID") = value
            End Set
        End Property

        Public Property ShipMethodName() As String
            Get
                Return CStr(GetValue(Me, "ShipMethodName"))
            End Get
            Set(ByVal value As String)
                Me("ShipMethodName") = value
            End Set
        End Property

        ''' <summary>
        ''' CDbl returns the stored Double, and the setter stores the value as given, with no
        ''' rounding.
        ''' </summary>
        Public Property ShipMethodPrice() As Double
            Get
                Return CDbl(GetValue(Me, "ShipMethodPrice"))
            End Get
            Set(ByVal value As Double)
                Me("ShipMethodPrice") = value
            End Set
        End Property

        Public Property ShipMethodType() As Long
            Get
                Return CLng(GetValue(Me, "ShipMethodType"))
            End Get
            Set(ByVal value As Long)
                Me("ShipMethodType") = value
            End Set
        End Property
    End Class

#End Region

End Class
