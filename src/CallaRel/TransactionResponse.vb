Namespace CallaRel

''' <summary>
''' Holds the outcome of an operation. Completed starts False and ErrorMessage starts empty, so a
''' new instance reads as not completed, with no message, until a caller sets them.
''' </summary>
Public Class TransactionResponse
    Private _Completed As Boolean = False
    Private _ErrorMessage As String = ""

    Public Property Completed() As Boolean
        Get
            Return _Completed
        End Get
        Set(ByVal Value As Boolean)
            _Completed = Value
        End Set
    End Property
    Public Property ErrorMessage() As String
        Get
            Return _ErrorMessage
        End Get
        Set(ByVal Value As String)
            _ErrorMessage = Value
        End Set
    End Property
End Class
End Namespace
