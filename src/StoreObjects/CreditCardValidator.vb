Namespace StoreObjects

    ''' <summary>
    ''' Checks a card number at checkout against the card type chosen (PaymentCards.code: A American
    ''' Express, V VISA, M MasterCard, J JCB, D Discover, C Diner's Club): its prefix, its length
    ''' and its Luhn check digit. ErrorMessage says why the last check failed.
    ''' </summary>
    Public Class CreditCardValidator

        ''' <summary>
        ''' Reset to "" at the start of each ValidateCardType call, so it describes only the latest
        ''' call and stays "" after a number passes.
        ''' </summary>
        Private _errorMessage As String = ""

        Public ReadOnly Property ErrorMessage() As String
            Get
                Return _errorMessage
            End Get
        End Property

        ''' <summary>
        ''' The digits of the number, without spaces, dashes or other characters.
        ''' </summary>
        Public Function CleanCardNumber(ByVal cardNumber As String) As String
            ' Keeps only the characters Char.IsDigit accepts, so "4111 1111-1111 1111" becomes
            ' "4111111111111111". Nothing gives "", which ValidateCardType reports as a missing
            ' number.
            Dim digits As New System.Text.StringBuilder
            If Not cardNumber Is Nothing Then
                For Each c As Char In cardNumber
                    If Char.IsDigit(c) Then digits.Append(c)
                Next
            End If
            Return digits.ToString()
        End Function

        Public Function ValidateCardType(ByVal cardNumber As String, ByVal cardType As String) As Boolean
            _errorMessage = ""
            Dim number As String = CleanCardNumber(cardNumber)
            ' The empty check comes before the card type check, so an empty number with no type
            ' selected reports the missing number.
            If number.Length = 0 Then
                _errorMessage = "Please enter a credit card number"
                Return False
            End If

            Dim prefixOK As Boolean
            Dim lengthOK As Boolean
            ' The code is trimmed and upper-cased, so " v" matches "V". Any code without a case,
            ' including "", fails with the card type message.
            Select Case UCase(Trim(cardType))
                Case "A"
                    prefixOK = HasPrefix(number, "34", "37")
                    lengthOK = (number.Length = 15)
                Case "V"
                    prefixOK = number.StartsWith("4")
                    lengthOK = (number.Length = 13 Or number.Length = 16)
                Case "M"
                    ' InRange reads the leading digits as a number. For "2300...", the first two
                    ' digits give 23, outside 51 to 55. The first four give 2300, inside 2221 to
                    ' 2720, so the prefix is accepted.
                    prefixOK = InRange(number, 2, 51, 55) Or InRange(number, 4, 2221, 2720)
                    lengthOK = (number.Length = 16)
                Case "J"
                    prefixOK = InRange(number, 4, 3528, 3589) Or HasPrefix(number, "2131", "1800")
                    ' A 15-digit number passes only with prefix 2131 or 1800. Sixteen digits pass
                    ' with any accepted prefix.
                    lengthOK = (number.Length = 16) Or (number.Length = 15 And HasPrefix(number, "2131", "1800"))
                Case "D"
                    prefixOK = HasPrefix(number, "6011", "65") Or InRange(number, 3, 644, 649) Or InRange(number, 6, 622126, 622925)
                    lengthOK = (number.Length = 16)
                Case "C"
                    prefixOK = InRange(number, 3, 300, 305) Or HasPrefix(number, "36", "38")
                    lengthOK = (number.Length = 14)
                Case Else
                    _errorMessage = "Please select a card type"
                    Return False
            End Select

            ' Prefix, then length, then check digit. The first failure sets the message, so a
            ' number with a wrong prefix and a wrong length reports the prefix.
            If Not prefixOK Then
                _errorMessage = "The card number does not match the card type selected"
                Return False
            End If
            If Not lengthOK Then
                _errorMessage = "The card number has the wrong number of digits"
                Return False
            End If
            If Not PassesLuhnCheck(number) Then
                _errorMessage = "The card number is not valid"
                Return False
            End If
            Return True
        End Function

        Private Shared Function HasPrefix(ByVal number As String, ByVal ParamArray prefixes() As String) As Boolean
            For Each p As String In prefixes
                If number.StartsWith(p) Then Return True
            Next
            Return False
        End Function

        Private Shared Function InRange(ByVal number As String, ByVal digits As Integer, ByVal low As Integer, ByVal high As Integer) As Boolean
            ' A shorter number cannot hold the prefix, and returning False keeps Substring from
            ' throwing. The number is digits only, so CInt cannot fail, and six digits fit an
            ' Integer.
            If number.Length < digits Then Return False
            Dim prefix As Integer = CInt(number.Substring(0, digits))
            Return prefix >= low And prefix <= high
        End Function

        ''' <summary>
        ''' Luhn check, working leftwards from the rightmost digit. Every second digit is doubled,
        ''' with 9 taken off when the double exceeds 9, and the total must end in 0. "79927398713"
        ''' sums to 70 and passes.
        ''' </summary>
        Private Shared Function PassesLuhnCheck(ByVal number As String) As Boolean
            Dim sum As Integer = 0
            Dim doubleIt As Boolean = False
            For i As Integer = number.Length - 1 To 0 Step -1
                Dim d As Integer = AscW(number.Chars(i)) - AscW("0"c)
                If doubleIt Then
                    d *= 2
                    If d > 9 Then d -= 9
                End If
                sum += d
                doubleIt = Not doubleIt
            Next
            Return sum Mod 10 = 0
        End Function

    End Class

End Namespace
