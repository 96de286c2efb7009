Option Strict On
Option Explicit On
Imports System.IO

''' <summary>
''' Copies a reference page to a fixed path in its constructor, then checks that the wrapper's two
''' download calls return exactly that page's text. DownloadFileAsString1 compares the returned
''' string directly. DownloadFile1 saves to a file in the per-user app data folder and compares that
''' file's contents. Both tests fetch the copy made by the constructor, so the copy must succeed
''' first or every test fails.
''' </summary>
Public Class WebClientTest
    Private referenceFile As String
    Private downloadFileName As String

    Public Sub New()
        ' The first ".." drops the exe file name and the second drops its folder. For example,
        ' C:\p\bin\App.exe\..\..\TestPage1.htm becomes C:\p\TestPage1.htm.
        referenceFile = Path.GetFullPath(Application.ExecutablePath & "\..\..\TestPage1.htm")
        ' The constructor's copy target is also the source each test passes to the wrapper.
        downloadFileName = "c:\inetpub\wwwroot\testpage1.htm"

        ' Overwrites the copy left by an earlier run.
        File.Copy(referenceFile, downloadFileName, True)
    End Sub

    Public Function DownloadFileAsString1() As Boolean
        Dim testText As String
        Dim refText As String

        Dim sr As New StreamReader(Me.referenceFile)
        refText = sr.ReadToEnd
        sr.Close()

        Dim t As New NetFrameworkWrappers.WebClientWrapper
        testText = t.DownloadFileAsString(downloadFileName)

        ' Any difference between the two texts, including line endings, fails the test.
        If testText <> refText Then Return False
        Return True
    End Function

    Public Function DownloadFile1() As Boolean
        Dim testText As String
        Dim refText As String
        Dim tmpFile As String
        Dim sr As StreamReader

        sr = New StreamReader(Me.referenceFile)
        refText = sr.ReadToEnd
        sr.Close()

        Dim t As New NetFrameworkWrappers.WebClientWrapper

        tmpFile = Application.UserAppDataPath & "\testpage1.htm"
        t.DownloadFile(downloadFileName, tmpFile)

        sr = New StreamReader(Me.referenceFile)
        refText = sr.ReadToEnd
        sr.Close()

        sr = New StreamReader(tmpFile)
        testText = sr.ReadToEnd
        sr.Close()

        If testText <> refText Then Return False

        Return True
    End Function
End Class
