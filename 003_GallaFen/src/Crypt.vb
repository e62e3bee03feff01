Imports System.Security.Cryptography

''' <summary>
''' Encrypts and decrypts a text (the emulation's FTP password) with TripleDES. Key and IV are
''' derived from the key text by hashing; the encrypted text is Base64.
''' </summary>
Public Class Crypt
    Private ReadOnly TripleDes As New TripleDESCryptoServiceProvider

    Public Sub New(ByVal key As String)
        TripleDes.Key = prf_hash(key, TripleDes.KeySize \ 8)
        TripleDes.IV = prf_hash("", TripleDes.BlockSize \ 8)
    End Sub

    Private Function prf_hash(ByVal key As String, ByVal length As Integer) As Byte()
        Dim hash As Byte() = New SHA1CryptoServiceProvider().ComputeHash(System.Text.Encoding.Unicode.GetBytes(key))
        ReDim Preserve hash(length - 1)
        Return hash
    End Function

    Public Function EncryptData(ByVal plaintext As String) As String
        Dim plaintextBytes() As Byte = System.Text.Encoding.Unicode.GetBytes(plaintext)
        Using ms As New IO.MemoryStream, encStream As New CryptoStream(ms, TripleDes.CreateEncryptor(), CryptoStreamMode.Write)
            encStream.Write(plaintextBytes, 0, plaintextBytes.Length)
            encStream.FlushFinalBlock()
            Return Convert.ToBase64String(ms.ToArray)
        End Using
    End Function

    ''' <summary>
    ''' A new emulation file holds no encrypted password yet: Nothing or "" decrypts to "".
    ''' </summary>
    Public Function DecryptData(ByVal encryptedtext As String) As String
        If String.IsNullOrEmpty(encryptedtext) Then Return ""
        Dim encryptedBytes() As Byte = Convert.FromBase64String(encryptedtext)
        Using ms As New IO.MemoryStream, decStream As New CryptoStream(ms, TripleDes.CreateDecryptor(), CryptoStreamMode.Write)
            decStream.Write(encryptedBytes, 0, encryptedBytes.Length)
            decStream.FlushFinalBlock()
            Return System.Text.Encoding.Unicode.GetString(ms.ToArray)
        End Using
    End Function
End Class
