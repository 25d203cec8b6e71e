' Stand-in for the runtime library BaseClasses, which is not to be had: encryption of cookie values and
' URL parameters.
Imports System.Security.Cryptography
Imports System.Text

Namespace BaseClasses.Utils
    Public Class Crypto

        ''' <summary>
        ''' AES of the text (in the given encoding) under a key made from keyString; the result is
        ''' base64 with the URL-safe alphabet and no padding, so it can stand in a query string or a
        ''' cookie as it is. The same text and key always give the same result.
        ''' </summary>
        Public Function Encrypt(ByVal text As String, ByVal keyString As String, ByVal textEncoding As Encoding, ByVal urlParameter As Boolean) As String
            If text Is Nothing Then Return Nothing
            Using aes As Aes = CreateAes(keyString)
                Using enc As ICryptoTransform = aes.CreateEncryptor()
                    Dim plain As Byte() = textEncoding.GetBytes(text)
                    Dim cipher As Byte() = enc.TransformFinalBlock(plain, 0, plain.Length)
                    Return Convert.ToBase64String(cipher).TrimEnd("="c).Replace("+"c, "-"c).Replace("/"c, "_"c)
                End Using
            End Using
        End Function

        ''' <summary>The text that Encrypt turned into cipherText; "" when cipherText was not made with this key.</summary>
        Public Function Decrypt(ByVal cipherText As String, ByVal keyString As String, ByVal textEncoding As Encoding, ByVal urlParameter As Boolean) As String
            If cipherText Is Nothing Then Return Nothing
            Dim b64 As String = cipherText.Trim().Replace("-"c, "+"c).Replace("_"c, "/"c).Replace(" "c, "+"c)
            b64 &= New String("="c, (4 - b64.Length Mod 4) Mod 4)
            Try
                Dim cipher As Byte() = Convert.FromBase64String(b64)
                ' Cipher text is made of whole 16-byte blocks.
                If cipher.Length = 0 OrElse cipher.Length Mod 16 <> 0 Then Return ""
                Using aes As Aes = CreateAes(keyString)
                    Using dec As ICryptoTransform = aes.CreateDecryptor()
                        Return textEncoding.GetString(dec.TransformFinalBlock(cipher, 0, cipher.Length))
                    End Using
                End Using
            Catch ex As FormatException
                Return ""
            Catch ex As CryptographicException
                Return ""
            End Try
        End Function

        Private Shared Function CreateAes(ByVal keyString As String) As Aes
            Dim aes As Aes = Aes.Create()
            Using sha As SHA256 = SHA256.Create()
                Dim hash As Byte() = sha.ComputeHash(Encoding.UTF8.GetBytes(If(keyString, "")))
                aes.Key = hash
                Dim iv(15) As Byte
                Array.Copy(sha.ComputeHash(hash), iv, 16)
                aes.IV = iv
            End Using
            aes.Mode = CipherMode.CBC
            aes.Padding = PaddingMode.PKCS7
            Return aes
        End Function

    End Class
End Namespace
