' Reads a gzip-compressed file as text or as raw decompressed bytes through a FileStream,
' GZipInputStream and StreamReader chain held in fields. Open must run before any read. Close
' releases the reader first and the file last.
Imports ICSharpCode.SharpZipLib.GZip
Imports System.IO

<ComClass(GZipFileReaderWrapper.ClassId, GZipFileReaderWrapper.InterfaceId, GZipFileReaderWrapper.EventsId)> _
Public Class GZipFileReaderWrapper

    Public Const ClassId As String = "8C797D65-1609-4F26-8E27-E7361792F666"
    Public Const InterfaceId As String = "C71E512A-25DD-4109-8F6B-E7F880B65027"
    Public Const EventsId As String = "4DABC61C-7367-43CB-B2F9-12969D336DDD"

    Private fs As FileStream
    Private zs As GZipInputStream
    Private sr As StreamReader

    Public Sub Open(ByVal fileName As String)
        fs = New FileStream(fileName, FileMode.Open, FileAccess.Read)
        zs = New GZipInputStream(fs)
        sr = New StreamReader(zs)
    End Sub

    Public Function ReadLine() As String
        Return sr.ReadLine()
    End Function

    Public Function ReadToEnd() As String
        Return sr.ReadToEnd()
    End Function

    ''' <summary>
    ''' Read goes to zs directly and bypasses sr. After text reads, sr may already hold data read
    ''' ahead, so mixing the two styles loses that data. bytes must already hold at least len
    ''' elements.
    ''' </summary>
    Public Function Read(ByRef bytes() As Byte, ByVal len As Integer) As Integer
        Return zs.Read(bytes, 0, len)
    End Function

    Public Function EOF() As Boolean
        ' Peek returns -1 once the decompressed text is exhausted; it may fill sr's buffer to look
        ' ahead.
        Return (sr.Peek() = -1)
    End Function

    Public Sub Close()
        ' Errors from each close are discarded, and the remaining closes still run.
        On Error Resume Next

        If sr IsNot Nothing Then
            sr.Close()
        End If

        If zs IsNot Nothing Then
            zs.Close()
        End If

        If fs IsNot Nothing Then
            fs.Close()
        End If
    End Sub

End Class
