' Round-trip tests for EncryptedFileWriterWrapper and EncryptedFileReaderWrapper, using one file
' under the user app data folder and a password held in a field. WriteWithPassword1 and ReadLine1
' write with that password, close the writer, reopen the file with the same password and compare
' the text. WriteWithPassword2 reopens the file with a different password and passes only when
' reading fails with a recognised decryption error. Option Strict On is not set here, so the
' untyped password field is an Object.
Option Explicit On
Imports System.IO
Imports System.Security.Cryptography

Public Class EncryptedFileTest
    Private fileName As String = Application.UserAppDataPath & "\encfile.bin"
    Private password = "Password"

    ''' <summary>
    ''' Creates the folder that holds fileName, and each test calls it before opening the writer.
    ''' </summary>
    Private Sub CheckDir()
        If Not Directory.Exists(Application.UserAppDataPath) Then Directory.CreateDirectory(Application.UserAppDataPath)
    End Sub

    Public Function WriteWithPassword1() As Boolean
        Dim ew As NetFrameworkWrappers.EncryptedFileWriterWrapper
        Dim er As NetFrameworkWrappers.EncryptedFileReaderWrapper
        Dim writeValue As String
        Dim readValue As String

        CheckDir()
        writeValue = "This is a test" & vbNewLine

        ew = New NetFrameworkWrappers.EncryptedFileWriterWrapper
        ' Same as the gzip test: the line is written without its break, and reading it back with
        ' the same password must return it with the break that WriteLine writes.
        ew.Open(Me.fileName, Me.password, False, "")
        ew.WriteLine(writeValue.Substring(0, writeValue.Length - 2))
        ew.Close()

        er = New NetFrameworkWrappers.EncryptedFileReaderWrapper
        er.Open(Me.fileName, Me.password, "")
        readValue = er.ReadToEnd
        er.Close()

        Return (readValue = writeValue.Replace(vbNewLine, Environment.NewLine))
    End Function

    ''' <summary>
    ''' result starts False and is set True in the Catch when decrypting with the wrong password
    ''' raises one of the expected errors.
    ''' </summary>
    Public Function WriteWithPassword2() As Boolean
        Dim ew As NetFrameworkWrappers.EncryptedFileWriterWrapper
        Dim er As NetFrameworkWrappers.EncryptedFileReaderWrapper
        Dim writeValue As String

        CheckDir()
        writeValue = "This is a test" & vbNewLine

        ew = New NetFrameworkWrappers.EncryptedFileWriterWrapper
        ew.Open(Me.fileName, Me.password, False, "")
        ew.WriteLine(writeValue.Substring(0, writeValue.Length - 2))
        ew.Close()

        er = New NetFrameworkWrappers.EncryptedFileReaderWrapper
        ' Opens the file with a password other than the one used to write it, so decryption is
        ' expected to fail during the read.
        er.Open(Me.fileName, "p", "")
        Dim result As Boolean

        Try
            result = CBool(er.ReadToEnd)
        Catch ex As CryptographicException
            ' Only a message starting with "Bad Data" (CryptoAPI) or "Bad PKCS7 padding" (Mono)
            ' counts as a pass; any other wording leaves result False.
            If ex.Message.StartsWith("Bad Data") OrElse ex.Message.StartsWith("Bad PKCS7 padding") Then
                result = True
            End If
        End Try

        er.Close()

        Return result
    End Function

    ''' <summary>
    ''' Runs the same count-and-compare check as CompressTest.ReadLine1, but through encryption. All
    ''' 500 identical lines must read back unchanged, and exactly 500 must be read before EOF.
    ''' </summary>
    Public Function ReadLine1() As Boolean
        Dim writeValue As String
        Dim readValue As String
        Dim i As Integer
        Dim lc As Integer
        Dim er As NetFrameworkWrappers.EncryptedFileReaderWrapper
        Dim ew As NetFrameworkWrappers.EncryptedFileWriterWrapper
        Dim result As Boolean = True
        CheckDir()

        lc = 500
        writeValue = "This is a test"

        ew = New NetFrameworkWrappers.EncryptedFileWriterWrapper
        ew.Open(Me.fileName, Me.password, False, "")
        For i = 1 To lc
            ew.WriteLine(writeValue)
        Next i
        ew.Close()

        er = New NetFrameworkWrappers.EncryptedFileReaderWrapper
        er.Open(Me.fileName, Me.password, "")

        i = 0
        While Not (er.EOF)
            readValue = er.ReadLine
            If readValue <> writeValue Then
                result = False
                Exit While
            End If
            i = i + 1
        End While

        er.Close()
        If i <> lc Then result = False
        Return result
    End Function


End Class
