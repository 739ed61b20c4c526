Imports System.Security.Cryptography
Imports System.Text
''' <summary>
''' Decrypts values stored in the settings file, such as the database password: TripleDES in ECB
''' mode with PKCS7 padding, keyed by the MD5 hash of the key's UTF-8 bytes, the text in Base64.
''' </summary>
Public Class clsMaHoa

    Public Shared Function GiaiMa(ByVal strText As String, ByVal strKey As String) As String
        If strText = "" Then Return ""
        Using md5 As New MD5CryptoServiceProvider, des As New TripleDESCryptoServiceProvider
            des.Key = md5.ComputeHash(Encoding.UTF8.GetBytes(strKey))
            des.Mode = CipherMode.ECB
            des.Padding = PaddingMode.PKCS7
            Dim bytes() As Byte = Convert.FromBase64String(strText)
            Return Encoding.UTF8.GetString(des.CreateDecryptor().TransformFinalBlock(bytes, 0, bytes.Length))
        End Using
    End Function

End Class
