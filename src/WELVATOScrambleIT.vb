Imports System.Security.Cryptography

''' <summary>
''' Reads a Key1 value of the settings file: Base64 text, encrypted with TripleDES keyed from the MD5
''' hash of the password.
''' </summary>
Public Class WELVATOScrambleIT

    Private ReadOnly TripleDes As New TripleDESCryptoServiceProvider

    Public Sub New(ByVal key As String)
        TripleDes.Key = MD5.Create().ComputeHash(System.Text.Encoding.Unicode.GetBytes(key))
        TripleDes.Mode = CipherMode.ECB
    End Sub

    ''' <summary>
    ''' Text that is not Base64, or not encrypted with this password, throws.
    ''' </summary>
    Public Function DecryptData(ByVal encryptedtext As String) As String
        Dim encryptedBytes() As Byte = Convert.FromBase64String(encryptedtext)
        Dim plainBytes() As Byte = TripleDes.CreateDecryptor().TransformFinalBlock(encryptedBytes, 0, encryptedBytes.Length)
        Return System.Text.Encoding.Unicode.GetString(plainBytes)
    End Function

End Class
