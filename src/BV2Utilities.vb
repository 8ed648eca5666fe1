''' <summary>
''' Small helpers shared by the store: embed markup for .swf/.svg images, random passwords and
''' unit conversions, plus the admin page permissions.
''' </summary>
Public Class BV2Utilities

    ''' <summary>
    ''' Task ids passed to SecurityChecker.CheckThisPage (the group editor's permission ids).
    ''' </summary>
    Public Enum PagePermissions
        GeneralAccess = 1
        CanManageCustomerService = 5000
        CanConfigureStoreSettings = 6000
    End Enum

    Private Const PasswordCharacters As String = "abcdefghjkmnpqrstuvwxyzABCDEFGHJKLMNPQRSTUVWXYZ23456789"
    Private Const PasswordLength As Integer = 8

    Public Shared Function GetSWFTag(ByVal url As String, ByVal width As Integer, ByVal height As Integer) As String
        Return GetEmbedTag(url, "application/x-shockwave-flash", width, height)
    End Function

    Public Shared Function GetSVGTag(ByVal url As String, ByVal width As Integer, ByVal height As Integer) As String
        Return GetEmbedTag(url, "image/svg+xml", width, height)
    End Function

    Private Shared Function GetEmbedTag(ByVal url As String, ByVal mimeType As String, ByVal width As Integer, ByVal height As Integer) As String
        Return "<embed src=""" & HttpUtility.HtmlAttributeEncode(url) & """ type=""" & mimeType & """ width=""" & width & """ height=""" & height & """></embed>"
    End Function

    ''' <summary>
    ''' Eight random letters and digits, leaving out look-alikes (0/O, 1/l/I).
    ''' </summary>
    Public Shared Function GenerateRandomPassword() As String
        Dim bytes(PasswordLength - 1) As Byte
        Dim rng As New System.Security.Cryptography.RNGCryptoServiceProvider
        rng.GetBytes(bytes)
        Dim password As New System.Text.StringBuilder
        For Each b As Byte In bytes
            password.Append(PasswordCharacters.Chars(b Mod PasswordCharacters.Length))
        Next
        Return password.ToString()
    End Function

    Public Shared Function ConvertCentrimetersToInches(ByVal centimeters As Double) As Double
        Return centimeters / 2.54
    End Function

    Public Shared Function ConvertInchesToCentimeters(ByVal inches As Double) As Double
        Return inches * 2.54
    End Function

    Public Shared Function ConvertKilogramsToPounds(ByVal kilograms As Double) As Double
        Return kilograms / 0.45359237
    End Function

    Public Shared Function ConvertPoundsToKilograms(ByVal pounds As Double) As Double
        Return pounds * 0.45359237
    End Function

    ''' <summary>
    ''' The whole weight in ounces, a part ounce counting as a full one (1.1 lb gives 18).
    ''' </summary>
    Public Shared Function ConvertPoundsToOunces(ByVal pounds As Double) As Integer
        Return CInt(Math.Ceiling(Math.Round(pounds * 16, 6)))
    End Function

End Class

Namespace Utilities

    Public Class PasswordGenerator

        Public Shared Function GeneratePassword() As String
            Return BV2Utilities.GenerateRandomPassword()
        End Function

    End Class

End Namespace
