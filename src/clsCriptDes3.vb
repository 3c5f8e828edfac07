Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Triple DES for the settings file's encrypted values; the key and IV both come from the key
''' text, so the same text and key always give the same result.
''' </summary>
Public Class clsCriptDes3
    '*******************************************************************************
    '　暗号化（True：平文→Base64）／復号（False：Base64→平文）
    '*******************************************************************************
    Public Shared Function CryptDesStrs(ByVal text As String, ByVal encrypt As Boolean, ByVal key As String) As String
        Try
            Dim hash As Byte() = New MD5CryptoServiceProvider().ComputeHash(Encoding.UTF8.GetBytes(key))
            Dim des As New TripleDESCryptoServiceProvider()
            des.Key = hash
            des.IV = hash.Take(8).ToArray()
            If encrypt Then
                Dim b As Byte() = Encoding.UTF8.GetBytes(text)
                Return Convert.ToBase64String(des.CreateEncryptor().TransformFinalBlock(b, 0, b.Length))
            End If
            Dim c As Byte() = Convert.FromBase64String(text)
            Return Encoding.UTF8.GetString(des.CreateDecryptor().TransformFinalBlock(c, 0, c.Length))
        Catch ex As Exception
            ' Text that can't be decrypted reads as empty, which LicCheck refuses.
            Return ""
        End Try
    End Function
End Class
