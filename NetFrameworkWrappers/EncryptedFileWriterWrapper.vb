Imports System.IO
Imports System.Security.Cryptography
Imports System.Text


<ComClass(EncryptedFileWriterWrapper.ClassId, EncryptedFileWriterWrapper.InterfaceId, EncryptedFileWriterWrapper.EventsId)> _
Public Class EncryptedFileWriterWrapper

    Public Const ClassId As String = "96FF4899-6B6D-479E-A97A-345359201AB5"
    Public Const InterfaceId As String = "BF1B8D33-BE0B-4442-9B9C-CC6606E902F7"
    Public Const EventsId As String = "F64437DE-0F80-440B-AF45-3DC6573250FB"

    Private fs As FileStream
    Private cs As CryptoStream
    Private sw As StreamWriter

    Public Sub Open(ByVal fileName As String, ByVal password As String, ByVal append As Boolean, _
    Optional ByVal IV As String = "")

        Dim IVbytes() As Byte
        If IV = String.Empty Then
            IVbytes = New Byte() {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
        Else
            Dim IVencoding As New ASCIIEncoding()
            IVbytes = IVencoding.GetBytes(IV)
        End If


        Dim provider As New RC2CryptoServiceProvider()

        provider.IV = IVbytes
        Dim pwdGen As New PasswordDeriveBytes(password, Nothing)
        provider.Key = pwdGen.CryptDeriveKey("RC2", "SHA1", 128, IVbytes)

        ' A second cipher chain after the padded end of the first can't be read back as one, so
        ' appending writes the old text again ahead of the new in a single chain.
        Dim existing As String = ""
        If append AndAlso File.Exists(fileName) Then
            Dim er As New EncryptedFileReaderWrapper()
            er.Open(fileName, password, IV)
            existing = er.ReadToEnd()
            er.Close()
        End If

        fs = New FileStream(fileName, FileMode.Create, FileAccess.Write)
        cs = New CryptoStream(fs, provider.CreateEncryptor(), CryptoStreamMode.Write)
        sw = New StreamWriter(cs)
        sw.Write(existing)

    End Sub

    Public Sub WriteLine(ByVal value As String)
        sw.WriteLine(value)
    End Sub

    Public Sub Write(ByVal value As String)
        sw.Write(value)
    End Sub

    Public Sub Close()
        On Error Resume Next
        If Not sw Is Nothing Then sw.Close()
        If Not cs Is Nothing Then cs.Close()
        If Not fs Is Nothing Then fs.Close()
        ' Every close is tried; then a failure to write the last block reaches the caller.
        Dim closeError As Exception = Err.GetException()
        On Error GoTo 0
        If Not closeError Is Nothing Then Throw closeError

    End Sub

End Class
