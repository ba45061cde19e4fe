Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Symmetric cipher keyed by the string it is given: AES-256 in CBC mode, key and IV derived from that
''' string, so the same text always gives the same Base64 text.
''' </summary>
Public Class cCrypto
    Private ReadOnly mKey As Byte()
    Private ReadOnly mIV As Byte()

    Public Sub New(Key As String)
        Using sha As SHA256 = SHA256.Create()
            mKey = sha.ComputeHash(Encoding.UTF8.GetBytes(Key))
        End Using
        Using md5 As MD5 = MD5.Create()
            mIV = md5.ComputeHash(Encoding.UTF8.GetBytes(Key))
        End Using
    End Sub

    Public Function EncryptData(PlainText As String) As String
        Using aes As Aes = Aes.Create()
            Dim data As Byte() = Encoding.UTF8.GetBytes(PlainText)
            Return Convert.ToBase64String(aes.CreateEncryptor(mKey, mIV).TransformFinalBlock(data, 0, data.Length))
        End Using
    End Function

    ''' <summary>
    ''' Throws on text that is not Base64 or not made by EncryptData with the same key.
    ''' </summary>
    Public Function DecryptData(EncryptedText As String) As String
        Using aes As Aes = Aes.Create()
            Dim data As Byte() = Convert.FromBase64String(EncryptedText)
            Return Encoding.UTF8.GetString(aes.CreateDecryptor(mKey, mIV).TransformFinalBlock(data, 0, data.Length))
        End Using
    End Function
End Class
