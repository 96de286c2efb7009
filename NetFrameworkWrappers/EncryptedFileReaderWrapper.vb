Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

<ComClass(EncryptedFileReaderWrapper.ClassId, EncryptedFileReaderWrapper.InterfaceId, EncryptedFileReaderWrapper.EventsId)> _
Public Class EncryptedFileReaderWrapper

    Public Const ClassId As String = "1E991ACF-2E89-4677-AE52-9DA99038F239"
    Public Const InterfaceId As String = "405B0F72-9302-49B5-B044-8961683D6446"
    Public Const EventsId As String = "039D0D6B-5691-4110-9C00-14EC1EE60948"

    Private fs As FileStream
    Private cs As CryptoStream
    Private sr As StreamReader

    ''' <summary>
    ''' Open must run before ReadLine, ReadToEnd or EOF, which all use the reader it builds; the
    ''' password and IV must match those used to write the file, since both produce the key.
    ''' </summary>
    Public Sub Open(ByVal fileName As String, ByVal password As String, Optional ByVal IV As String = "")

        Dim IVbytes() As Byte
        If IV = String.Empty Then
            IVbytes = New Byte() {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
        Else
            Dim IVencoding As New ASCIIEncoding()
            ' ASCII gives one byte per character, and the IV setter below throws unless the length
            ' matches RC2's 8-byte block, so IV must be exactly 8 characters.
            IVbytes = IVencoding.GetBytes(IV)
        End If


        Dim provider As New RC2CryptoServiceProvider()
        provider.IV = IVbytes
        Dim pwdGen As New PasswordDeriveBytes(password, Nothing)
        ' The same IV bytes feed the key derivation as well as the cipher, so the key depends on
        ' both password and IV.
        provider.Key = pwdGen.CryptDeriveKey("RC2", "SHA1", 128, IVbytes)

        fs = New FileStream(fileName, FileMode.Open, FileAccess.Read)
        cs = New CryptoStream(fs, provider.CreateDecryptor(), CryptoStreamMode.Read)
        ' Text reader over decryptor over file; Close releases them from the top down.
        sr = New StreamReader(cs)

    End Sub

    Public Function ReadLine() As String
        Return sr.ReadLine
    End Function

    Public Function ReadToEnd() As String
        Return sr.ReadToEnd()
    End Function

    Public Function EOF() As Boolean
        ' Peek returns -1 without consuming a character once the decrypted text is exhausted.
        Return (sr.Peek() = -1)
    End Function

    Public Sub Close()
        ' Each close is attempted even if an earlier one fails, and any error is dropped.
        On Error Resume Next
        If Not sr Is Nothing Then sr.Close()
        If Not cs Is Nothing Then cs.Close()
        If Not fs Is Nothing Then fs.Close()
    End Sub

End Class
