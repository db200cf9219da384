' Stand-in for altaRioCryptCSharp.dll, an outside decryption library that can't be had here.
' Its own scheme is the one of MariaDB's AES_ENCRYPT: AES-128 in ECB mode with PKCS7 padding,
' under a 16-byte key made by XOR-ing the key's UTF-8 bytes in turn into 16 zero bytes. The value
' is that cipher text in Base64 (TO_BASE64(AES_ENCRYPT(text, key))); the text is UTF-8.
Imports System.Security.Cryptography
Imports System.Text

Public Class clsCryption

    Public Function decryptFromHiraEncryption(ByVal key As String, ByVal value As String, ByVal startupPath As String) As String
        Dim keyBytes(15) As Byte
        Dim i As Integer
        Dim data As Byte() = Convert.FromBase64String(value)

        For Each b As Byte In Encoding.UTF8.GetBytes(key)
            keyBytes(i Mod 16) = keyBytes(i Mod 16) Xor b
            i += 1
        Next

        Using aes As Aes = Aes.Create()
            aes.Mode = CipherMode.ECB
            aes.Padding = PaddingMode.PKCS7
            aes.Key = keyBytes
            Using decryptor As ICryptoTransform = aes.CreateDecryptor()
                Return Encoding.UTF8.GetString(decryptor.TransformFinalBlock(data, 0, data.Length))
            End Using
        End Using
    End Function

End Class
