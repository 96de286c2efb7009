' Writes a new gzip-compressed file from strings or raw bytes through a FileStream,
' GZipOutputStream and StreamWriter chain that Open sets up; Open must run first and
' FileMode.Create overwrites any existing file. Text waits in sw's buffer while WriteBytes writes
' to zs directly, so bytes written after text can land ahead of text not yet flushed. The file is
' complete only after Close.
Imports ICSharpCode.SharpZipLib.GZip
Imports System.IO

<ComClass(GZipFileWriterWrapper.ClassId, GZipFileWriterWrapper.InterfaceId, GZipFileWriterWrapper.EventsId)> _
Public Class GZipFileWriterWrapper

    Public Const ClassId As String = "156C4F37-9BEB-4133-8BF3-E2C56DD20CC6"
    Public Const InterfaceId As String = "1848EA15-9769-4472-BACD-EB473DFDF560"
    Public Const EventsId As String = "58DAE182-CA53-413F-84DA-662CF4B0F66B"

    Private fs As FileStream
    Private zs As GZipOutputStream
    Private sw As StreamWriter

    Public Sub Open(ByVal fileName As String)
        fs = New FileStream(fileName, FileMode.Create, FileAccess.Write)
        zs = New GZipOutputStream(fs)
        sw = New StreamWriter(zs)
    End Sub

    Public Sub WriteLine(ByVal value As String)
        sw.WriteLine(value)
    End Sub

    Public Sub Write(ByVal value As String)
        sw.Write(value)
    End Sub

    Public Sub WriteBytes(ByRef bytes() As Byte)
        zs.Write(bytes, 0, bytes.Length)
    End Sub

    Public Sub Close()
        ' Every close is tried, and the last error then reaches the caller; sw closes first so its
        ' buffered text is compressed before the gzip trailer.
        On Error Resume Next
        If sw IsNot Nothing Then
            sw.Close()
        End If

        If zs IsNot Nothing Then
            zs.Close()
        End If

        If fs IsNot Nothing Then
            fs.Close()
        End If
        Dim closeError As Exception = Err.GetException()
        ' Normal error handling is restored before the Throw so that the exception leaves the
        ' method instead of being resumed past.
        On Error GoTo 0
        If Not closeError Is Nothing Then Throw closeError
    End Sub

End Class
