''' <summary>
''' Tests of the wrappers, called as a COM caller calls them. Files are written to
''' the working folder, WrapperTest's bin.
''' </summary>
Public Class WrapperTests

    <Fact>
    Public Sub EncryptedFileReadsBackOnlyWithItsPassword()
        Dim writer As New EncryptedFileWriterWrapper()
        ' The third argument is False here and True on the reopen below, and the reader must then
        ' return both lines, so the second open adds to the file instead of replacing it.
        writer.Open("encrypted.bin", "secret", False, "initvect")
        writer.WriteLine("first")
        writer.Close()
        writer.Open("encrypted.bin", "secret", True, "initvect")
        writer.Write("second")
        writer.Close()

        Dim reader As New EncryptedFileReaderWrapper()
        reader.Open("encrypted.bin", "secret", "initvect")
        Assert.Equal("first", reader.ReadLine())
        ' EOF stays False while "second" is unread; that text was written with Write and no line
        ' end, yet ReadLine must still return it as the last line.
        Assert.False(reader.EOF())
        Assert.Equal("second", reader.ReadLine())
        Assert.True(reader.EOF())
        reader.Close()

        ' The same file and IV opened with another password must fail as a CryptographicException
        ' on reading, not return altered text.
        reader.Open("encrypted.bin", "other", "initvect")
        Assert.Throws(Of CryptographicException)(Function() reader.ReadToEnd())
        reader.Close()
    End Sub

    <Fact>
    Public Sub GZipFileReadsBackWrittenBytes()
        ' The values cover zero, 127 and 128 on either side of the 7-bit boundary, and 255.
        Dim bytes() As Byte = {0, 1, 127, 128, 255}
        Dim writer As New GZipFileWriterWrapper()
        writer.Open("bytes.gz")
        writer.WriteBytes(bytes)
        writer.Close()

        Dim reader As New GZipFileReaderWrapper()
        reader.Open("bytes.gz")
        ' A 16-byte buffer is larger than the 5 bytes written, so Read must return the count it
        ' actually filled, here 5, and only those bytes are compared.
        Dim buffer(15) As Byte
        Assert.Equal(bytes.Length, reader.Read(buffer, buffer.Length))
        reader.Close()
        Assert.Equal(bytes, buffer.Take(bytes.Length))
    End Sub

    <Fact>
    Public Sub ZipFolderKeepsRelativePathsAndUnzipStaysInWorkingFolder()
        Dim root As String = Path.GetFullPath("zipfolder")
        If Directory.Exists(root) Then Directory.Delete(root, True)
        ' The folder "empty" must add no entry, and deep.txt must keep its relative path a/b,
        ' because the expected list holds exactly two names in that order.
        Directory.CreateDirectory(Path.Combine(root, "a", "b"))
        Directory.CreateDirectory(Path.Combine(root, "empty"))
        File.WriteAllText(Path.Combine(root, "top.txt"), "top")
        File.WriteAllText(Path.Combine(root, "a", "b", "deep.txt"), "deep")

        Dim wrapper As New FileZipWrapper()
        wrapper.ZipFolder(root, "folder.zip")
        Using archive As New ZipFile("folder.zip")
            ' Backslashes become forward slashes, so either separator in entry names passes.
            Assert.Equal(New String() {"top.txt", "a/b/deep.txt"}, archive.Cast(Of ZipEntry).Select(Function(e) e.Name.Replace("\", "/")))
        End Using

        ' The extracted top.txt is read from the working folder, not from root.
        wrapper.UnzipFile("folder.zip")
        Assert.Equal("top", File.ReadAllText("top.txt"))

        Using output As New ZipOutputStream(File.Create("outside.zip"))
            ' The entry name climbs out of the target folder with "..\", and unzipping must refuse
            ' it with an IOException; closing the stream finishes the archive.
            output.PutNextEntry(New ZipEntry("..\outside.txt"))
        End Using
        Assert.Throws(Of IOException)(Sub() wrapper.UnzipFile("outside.zip"))

        ' /dev/full refuses every write, as a full disk does, so only the closing writes fail.
        Assert.Throws(Of IOException)(Sub() wrapper.ZipFile(Path.Combine(root, "top.txt"), "/dev/full"))
        Assert.Throws(Of IOException)(Sub() wrapper.ZipFolder(root, "/dev/full"))
    End Sub

    <Fact>
    Public Sub EventLogEntryReadsBackWithTypeIdAndCategory()
        Dim log As New EventLogWrapper()
        log.Init("Application")
        ' Clearing first makes the entry written next the first one returned.
        log.Clear()
        log.WriteEntry("wrapper tests", "a warning", "Warning", 7, 3)

        Dim entries() As EventLogEntryInfo
        log.GetEntries(entries)
        ' The log is cleared again before any assertion can throw and leave the entry behind.
        log.Clear()
        Assert.Equal("a warning", entries(0).Message)
        Assert.Equal("wrapper tests", entries(0).Source)
        Assert.Equal("Warning", entries(0).EntryType)
        Assert.Equal(7, entries(0).EventID)
        ' 3S is a Short literal, so Category is compared as a Short.
        Assert.Equal(3S, entries(0).Category)

        ' "Loud" is no entry type name, so the write is rejected.
        Assert.Throws(Of ArgumentException)(Sub() log.WriteEntry("wrapper tests", "a message", "Loud"))

        ' A source registered to another log gets no second registration under Application.
        Const applicationKey As String = "SYSTEM\CurrentControlSet\Services\Eventlog\Application\other source"
        ' DeleteSubKey with False ignores a missing key, so a key left by an earlier run cannot
        ' fail the final check.
        Microsoft.Win32.Registry.LocalMachine.DeleteSubKey(applicationKey, False)
        log.CreateEventSource("other source", "other log")
        log.WriteEntry("other source", "elsewhere")
        log.Delete("other log")
        ' The key staying absent shows the write to "other source" went to "other log".
        Assert.Null(Microsoft.Win32.Registry.LocalMachine.OpenSubKey(applicationKey))
    End Sub

    <Fact>
    Public Sub StartedProcessTakesPriorityByNameAndIsKilled()
        Dim wrapper As New ProcessWrapper()
        Dim started As ProcessInfo = wrapper.Start("calc.exe")
        Dim processes() As ProcessInfo
        wrapper.GetProcesses(processes)
        ' Single throws unless exactly one listed process has the started Id.
        Dim listed As ProcessInfo = processes.Single(Function(p) p.Id = started.Id)

        ' The lowercase name is accepted and read back as "BelowNormal", so the name is matched
        ' without regard to case.
        listed.PriorityClass = "belownormal"
        Assert.Equal("BelowNormal", listed.PriorityClass)
        Assert.Throws(Of ArgumentException)(Sub() listed.PriorityClass = "Hurried")

        listed.Kill()
        started.WaitForExit()
        ' Once the process has exited, ProcessName reads as an empty string instead of throwing.
        Assert.Equal("", listed.ProcessName)
    End Sub

    <Fact>
    Public Sub RegexWithoutMatchGivesEmptyArrayAndRefusesLateOptions()
        Dim regex As New RegexWrapper()
        regex.SetCompiled()
        regex.SetExpression("\d+")
        Assert.Empty(regex.Matches("no digits"))
        ' SetCompiled before SetExpression works, but SetIgnoreCase afterwards raises an
        ' ApplicationException.
        Assert.Throws(Of ApplicationException)(Sub() regex.SetIgnoreCase())
    End Sub

    <Fact>
    Public Sub WebClientDownloadsServedText()
        Const text As String = "<p>served</p>" & vbLf
        Dim free As New Sockets.TcpListener(IPAddress.Loopback, 0)
        free.Start()
        Dim url As String = "http://127.0.0.1:" & CType(free.LocalEndpoint, IPEndPoint).Port & "/page.htm"
        free.Stop()

        Using listener As New HttpListener()
            listener.Prefixes.Add(url.Replace("page.htm", ""))
            listener.Start()
            Task.Run(
                Sub()
                    ' Exactly two requests are served, one for each download below.
                    For i As Integer = 1 To 2
                        Dim context As HttpListenerContext = listener.GetContext()
                        Dim body() As Byte = Encoding.UTF8.GetBytes(text)
                        context.Response.OutputStream.Write(body, 0, body.Length)
                        context.Response.Close()
                    Next
                End Sub)

            Dim client As New WebClientWrapper()
            Assert.Equal(text, client.DownloadFileAsString(url))
            ' Removing the file first keeps a copy from an earlier run from passing the check.
            File.Delete("downloaded.htm")
            client.DownloadFile(url, "downloaded.htm")
            Assert.Equal(text, File.ReadAllText("downloaded.htm"))
        End Using
    End Sub

End Class
