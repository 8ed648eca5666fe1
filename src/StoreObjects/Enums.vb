Namespace StoreObjects

    ''' <summary>
    ''' Orders.PaymentStatus values (orders_details.aspx.vb, downloadfiles.aspx.vb).
    ''' </summary>
    Public Enum PaymentStatus
        NotPaid = 10
        Authorized = 20
        Paid = 30
        PaymentError = 99
    End Enum

    Public Enum OrderPaymentStatus
        Paid = 30
    End Enum

    ''' <summary>
    ''' Product.InventoryStatus values (productinfo1.aspx.vb: 2 call for pricing).
    ''' </summary>
    Public Enum InventoryStatusType
        CallForPricing = 2
    End Enum

    ''' <summary>
    ''' Product weight types (Product.vb: 1 pounds, otherwise kilograms).
    ''' </summary>
    Public Enum PriceUnitOfMeasure
        Pounds = 1
    End Enum

    ''' <summary>
    ''' Discounts.type, applyto and requirescoupon values (Discount.vb).
    ''' </summary>
    Public Enum DiscountType
        Percent = 1
        Dollars = 2
    End Enum

    Public Enum ApplyDiscount
        Products = 1
    End Enum

    Public Enum DiscountCouponRequirement
        RequiresCoupon = 1
    End Enum

    Public Class Enums
        ''' <summary>
        ''' PaymentProcessor.mode (0 test, 1 live).
        ''' </summary>
        Public Enum ProcessorMode
            LiveMode = 1
        End Enum
    End Class

    ''' <summary>
    ''' Orders.PaymentMethodID values, as orders_details.aspx.vb reads them.
    ''' </summary>
    Partial Public Class PaymentMethod
        Public Const CreditCard As Integer = 1
        Public Const Check As Integer = 2
        Public Const PurchaseOrder As Integer = 3
    End Class

End Namespace
