' Stands in for the outside library BVSoftware.Encryption (DESEncryptor for card numbers and checkout tokens,
' MD5Encryptor for passwords). DES is real (System.Security.Cryptography); the output is upper-case hex text.

Namespace BVSoftware.Encryption

    Public Class DESEncryptor
        Private Const DefaultKey As String = "GarbeTor.DESEncryptor"

        Private ReadOnly _key As Byte()
        Private ReadOnly _iv As Byte()

        Public Sub New()
            Me.New(DefaultKey)
        End Sub

        ' Key and IV are the two halves of the MD5 of the key text.
        Public Sub New(ByVal key As String)
            Dim hash As Byte()
            Using md5 As MD5 = MD5.Create()
                hash = md5.ComputeHash(Encoding.UTF8.GetBytes(If(key, "")))
            End Using
            _key = New Byte(7) {}
            _iv = New Byte(7) {}
            Array.Copy(hash, 0, _key, 0, 8)
            Array.Copy(hash, 8, _iv, 0, 8)
        End Sub

        Public Function Encode(ByVal value As String) As String
            Dim data As Byte() = Encoding.UTF8.GetBytes(If(value, ""))
            Using des As New DESCryptoServiceProvider()
                Using enc As ICryptoTransform = des.CreateEncryptor(_key, _iv)
                    Dim result As Byte() = enc.TransformFinalBlock(data, 0, data.Length)
                    Dim sb As New StringBuilder(result.Length * 2)
                    For Each b As Byte In result
                        sb.Append(b.ToString("X2"))
                    Next
                    Return sb.ToString()
                End Using
            End Using
        End Function

        ' Text that is not this class's output for the same key decodes to "".
        Public Function Decode(ByVal value As String) As String
            If value Is Nothing OrElse value.Length = 0 OrElse value.Length Mod 16 <> 0 Then Return ""
            Try
                Dim data As Byte() = New Byte(value.Length \ 2 - 1) {}
                For i As Integer = 0 To data.Length - 1
                    data(i) = Convert.ToByte(value.Substring(i * 2, 2), 16)
                Next
                Using des As New DESCryptoServiceProvider()
                    Using dec As ICryptoTransform = des.CreateDecryptor(_key, _iv)
                        Return Encoding.UTF8.GetString(dec.TransformFinalBlock(data, 0, data.Length))
                    End Using
                End Using
            Catch ex As FormatException
                Return ""
            Catch ex As CryptographicException
                Return ""
            End Try
        End Function
    End Class

    Public Class MD5Encryptor
        ' Lower-case hex MD5 of the UTF-8 text value & salt (the same as MariaDB's MD5(CONCAT(value, salt))).
        Public Function Encode(ByVal value As String, ByVal salt As String) As String
            Using md5 As MD5 = MD5.Create()
                Dim hash As Byte() = md5.ComputeHash(Encoding.UTF8.GetBytes(value & salt))
                Dim sb As New StringBuilder(32)
                For Each b As Byte In hash
                    sb.Append(b.ToString("x2"))
                Next
                Return sb.ToString()
            End Using
        End Function
    End Class

End Namespace

' Stands in for the outside library TorriTra.Encryption: the same DES as BVSoftware.Encryption.DESEncryptor
' with the same default key, so it reads the tokens cart.aspx encodes.
Namespace TorriTra.Encryption

    Public Class DESEncryptor
        Inherits Global.BVSoftware.Encryption.DESEncryptor
    End Class

End Namespace
