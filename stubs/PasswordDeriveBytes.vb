' Stand-in for Windows CryptoAPI key derivation (PasswordDeriveBytes.CryptDeriveKey), which Mono
' does not support. Compiled into NetFrameworkWrappers only when not building on Windows, so the
' wrappers' New PasswordDeriveBytes(password, Nothing) binds to this class.
Imports System.Security.Cryptography
Imports System.Text

Friend Class PasswordDeriveBytes

    Private m_password As String

    Public Sub New(ByVal password As String, ByVal salt() As Byte)
        m_password = password
    End Sub

    ''' <summary>
    ''' The first keySize / 8 bytes of the SHA1 hash of the password, as CryptoAPI derives a key
    ''' that is no longer than the hash.
    ''' </summary>
    Public Function CryptDeriveKey(ByVal algname As String, ByVal alghashname As String, ByVal keySize As Integer, ByVal rgbIV() As Byte) As Byte()
        Dim hash() As Byte = SHA1.Create().ComputeHash(Encoding.UTF8.GetBytes(m_password))
        Dim key(keySize \ 8 - 1) As Byte
        Array.Copy(hash, key, key.Length)
        Return key
    End Function

End Class
