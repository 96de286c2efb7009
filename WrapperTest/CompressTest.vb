' Round-trip tests for the NetFrameworkWrappers compression classes, each returning True on a
' pass. Write1 and ReadLine1 write text with GZipFileWriterWrapper and close the writer. They then
' reopen the same file with GZipFileReaderWrapper and compare what is read. Zip1 zips a file,
' unzips it and compares the text, while Zip2 zips a folder and checks only the archive's byte
' length.
Option Strict On
Option Explicit On


Imports System.IO

Public Class CompressTest

    ''' <summary>
    ''' All paths sit under the per-user application data folder, which CheckDir creates when it is
    ''' missing. Write1 and ReadLine1 both use gzipFileName.
    ''' </summary>
    Private gzipFileName As String = Application.UserAppDataPath & "\file.gzip"
    Private zipFileName As String = Application.UserAppDataPath & "\file.zip"
    Private unzipFileName As String = Application.UserAppDataPath & "\unzip.txt"

    Private Sub CheckDir()
        If Not Directory.Exists(Application.UserAppDataPath) Then Directory.CreateDirectory(Application.UserAppDataPath)
    End Sub

    Public Function Write1() As Boolean
        Dim gfwt As NetFrameworkWrappers.GZipFileWriterWrapper
        Dim gfrt As NetFrameworkWrappers.GZipFileReaderWrapper
        Dim writeValue As String
        Dim readValue As String

        CheckDir()
        writeValue = "This is a test" & vbNewLine

        gfwt = New NetFrameworkWrappers.GZipFileWriterWrapper
        gfwt.Open(Me.gzipFileName)
        ' Substring drops the trailing vbNewLine (2 chars): the 16-char value becomes 14.
        ' WriteLine adds back the line break it writes, Environment.NewLine, so ReadToEnd must
        ' equal writeValue with that break.
        gfwt.WriteLine(writeValue.Substring(0, writeValue.Length - 2))
        gfwt.Close()

        gfrt = New NetFrameworkWrappers.GZipFileReaderWrapper
        gfrt.Open(Me.gzipFileName)
        readValue = gfrt.ReadToEnd
        gfrt.Close()

        Return (readValue = writeValue.Replace(vbNewLine, Environment.NewLine))
    End Function

    Public Function ReadLine1() As Boolean
        Dim writeValue As String
        Dim readValue As String
        Dim i As Integer
        Dim lc As Integer
        Dim gfrt As NetFrameworkWrappers.GZipFileReaderWrapper
        Dim gfwt As NetFrameworkWrappers.GZipFileWriterWrapper
        Dim result As Boolean = True
        CheckDir()

        lc = 500
        writeValue = "This is a test"

        gfwt = New NetFrameworkWrappers.GZipFileWriterWrapper
        gfwt.Open(Me.gzipFileName)
        For i = 1 To lc
            gfwt.WriteLine(writeValue)
        Next i
        gfwt.Close()

        gfrt = New NetFrameworkWrappers.GZipFileReaderWrapper
        gfrt.Open(Me.gzipFileName)

        i = 0
        While Not (gfrt.EOF)
            readValue = gfrt.ReadLine
            If readValue <> writeValue Then
                result = False
                Exit While
            End If
            i = i + 1
        End While

        gfrt.Close()
        If i <> lc Then result = False
        Return result
    End Function

    ''' <summary>
    ''' The source path ..\tozip.txt is resolved against the current directory. The test passes when
    ''' the full text of the unzipped copy equals the original's, and both readers are closed after
    ''' the comparison is taken.
    ''' </summary>
    Public Function Zip1() As Boolean
        Dim z As New NetFrameworkWrappers.FileZipWrapper()
        z.ZipFile("..\tozip.txt", Me.zipFileName)
        z.UnzipFile(Me.zipFileName, unzipFileName)

        Dim sr1 As New StreamReader("..\tozip.txt")
        Dim sr2 As New StreamReader(unzipFileName)

        Dim result As Boolean = (sr1.ReadToEnd = sr2.ReadToEnd)
        sr1.Close()
        sr2.Close()

        Return result
    End Function

    ''' <summary>
    ''' Passes only when the archive is exactly 50005 bytes, so any change to the files in the ToZip
    ''' folder changes the outcome.
    ''' </summary>
    Public Function Zip2() As Boolean
        Dim z As New NetFrameworkWrappers.FileZipWrapper()
        z.ZipFolder(Path.GetFullPath("..\ZipTest\ToZip"), Path.GetFullPath("..\ZipTest\ToZip.zip"))
        Dim fi As New FileInfo(Path.GetFullPath("..\ZipTest\ToZip.zip"))
        Return (fi.Length = 50005)
    End Function

End Class
