Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Encrypts settings values for clsDryNI: DES run with a double-length key (TripleDES keyed with
''' the 16 byte MD5 hash of the key text), written as Base64 text so it can live in the XML file.
''' </summary>
Public Class clsCrypt

    Public Function EncryptDDES(ByVal strText As String, ByVal strKey As String) As String
        Dim bytIn() As Byte = Encoding.UTF8.GetBytes(strText)
        Using des As TripleDES = GetDDES(strKey), xfm As ICryptoTransform = des.CreateEncryptor
            Return Convert.ToBase64String(xfm.TransformFinalBlock(bytIn, 0, bytIn.Length))
        End Using
    End Function

    ''' <summary>
    ''' A wrong key or a damaged value throws: bad Base64, bad padding or text that is not UTF-8.
    ''' </summary>
    Public Function DecryptDDES(ByVal strText As String, ByVal strKey As String) As String
        Dim bytIn() As Byte = Convert.FromBase64String(strText)
        Using des As TripleDES = GetDDES(strKey), xfm As ICryptoTransform = des.CreateDecryptor
            Return New UTF8Encoding(False, True).GetString(xfm.TransformFinalBlock(bytIn, 0, bytIn.Length))
        End Using
    End Function

    Private Function GetDDES(ByVal strKey As String) As TripleDES
        Dim des As New TripleDESCryptoServiceProvider
        Using md5 As New MD5CryptoServiceProvider
            des.Key = md5.ComputeHash(Encoding.UTF8.GetBytes(strKey))
        End Using
        des.Mode = CipherMode.ECB
        des.Padding = PaddingMode.PKCS7
        Return des
    End Function

End Class
