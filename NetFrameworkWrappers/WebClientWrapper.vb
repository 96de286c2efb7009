' Downloads a URL's content as a string or into a file through one WebClient per instance. The
' constructor adds a browser-style user-agent header, which stays in the client's header
' collection for its requests.
Imports System.Net
Imports System.IO

<ComClass(WebClientWrapper.ClassId, WebClientWrapper.InterfaceId, WebClientWrapper.EventsId)> _
Public Class WebClientWrapper

    Public Const ClassId As String = "855444E8-CF79-4B03-B0B1-24952717CFE2"
    Public Const InterfaceId As String = "AEDD59ED-6552-4136-92C6-54A6BC19B335"
    Public Const EventsId As String = "52AE1955-4860-49F6-A785-847951CF32B4"

    Private w As WebClient = New WebClient()

    Public Sub New()
        w.Headers.Add("user-agent", "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.2; .NET CLR 1.0.3705;)")
    End Sub

    Function DownloadFileAsString(ByVal url As String) As String
        ' StreamReader decodes as UTF-8 unless a byte order mark says otherwise; the response's
        ' charset header is not consulted.
        Dim sr As StreamReader = New StreamReader(w.OpenRead(url))
        Dim result As String
        Try
            result = sr.ReadToEnd()
        Finally
            sr.Close()
        End Try
        Return result
    End Function

    Function DownloadFile(ByVal url As String, ByVal fileName As String)
        ' An existing file at fileName is overwritten.
        w.DownloadFile(url, fileName)
    End Function

End Class
