Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Reversible, deterministic text encryption: the same text always gives the same Base64 text,
''' so an encrypted value can be compared in SQL. Nothing or "" gives "".
''' </summary>
Public Class Crypto
    Private Shared ReadOnly key As Byte() = Encoding.ASCII.GetBytes("Telbebex.Common.Crypto.Key.2008!")
    Private Shared ReadOnly iv As Byte() = Encoding.ASCII.GetBytes("Telbebex.Common.")

    Private Sub New()
    End Sub

    Public Shared Function EncryptText(ByVal text As String) As String
        If String.IsNullOrEmpty(text) Then Return ""
        Return System.Convert.ToBase64String(Transform(Encoding.UTF8.GetBytes(text), True))
    End Function

    Public Shared Function DecryptText(ByVal text As String) As String
        If String.IsNullOrEmpty(text) Then Return ""
        Return Encoding.UTF8.GetString(Transform(System.Convert.FromBase64String(text), False))
    End Function

    Private Shared Function Transform(ByVal data As Byte(), ByVal encrypt As Boolean) As Byte()
        Using alg As Aes = Aes.Create()
            Using t As ICryptoTransform = If(encrypt, alg.CreateEncryptor(key, iv), alg.CreateDecryptor(key, iv))
                Return t.TransformFinalBlock(data, 0, data.Length)
            End Using
        End Using
    End Function
End Class
