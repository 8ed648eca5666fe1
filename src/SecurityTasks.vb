' Task ids passed to CallaRel.SecurityChecker.CheckThisPage: 1 admin area, then the area's own id
' (1000 catalogue, 2000 users, 3000 orders, 5000 content, 6000 configuration), the permission ids
' the group editor offers (Users_Groups_Edit.aspx.vb).

Public Class BVGlobals
    Public Enum FunctionId
        Configuration = 1
        SuperIUserOnlyFunctionality = 6000
        MailServerFunctionality = 6000
    End Enum
End Class

Public Class BVConstants
    Public Enum SecurityEnum
        WebEditor = 1
        DataEditor = 6000
    End Enum

    Public Enum Security
        Content = 5000
    End Enum

    Public Class Attributes
        ''' <summary>
        ''' ProductAttribute.type (3 swatch list).
        ''' </summary>
        Public Enum AttributeTypes
            Swatch = 3
        End Enum
    End Class
End Class

Public Enum ActionType
    FullContent = 1
End Enum

Public Class Enumerations
    Public Enum SecurityRole
        CustomerServiceAdmin = 1
    End Enum

    Public Enum Feature
        FULLORDERMANAGEMENT = 3000
    End Enum
End Class

Public Enum eFunctionIDs
    Product_Configuration = 1
    Advanced_View = 1000
End Enum

Public Enum PageNumber
    Product_Pictures = 1
    ProductsVariantsProperties = 1000
End Enum

Public Enum SecurityLevel
    AuthorizedUser = 1
    Administrator = 1000
End Enum

Public Enum AdminAccess
    NewsLetters = 1
    Users = 2000
End Enum
