' Compresses a whole folder tree or a single file into a new zip archive, and extracts the first
' entry of an archive to a file, all through SharpZipLib streams. ZipFolder opens the output
' stream and hands it to ZipCurrent, which walks the tree recursively; for each file it builds an
' entry with attributes, timestamp and size and passes it to WriteFileData to copy the bytes.
' ZipFile builds one such entry itself. Entry names are paths relative to the source root, joined
' with backslashes. UnzipFile reads only the first entry and, when no destination is given, names
' the output through ResolveEntryPath, which keeps it under the current directory.
Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core

<ComClass(FileZipWrapper.ClassId, FileZipWrapper.InterfaceId, FileZipWrapper.EventsId)> _
Public Class FileZipWrapper

    ''' <summary>
    ''' The three GUIDs fix the COM identities of the class, its interface and its event interface,
    ''' so changing them changes what registered COM clients bind to.
    ''' </summary>
    Public Const ClassId As String = "9B3B2FBC-4DB5-4EF9-97C5-7257E6F2F8F6"
    Public Const InterfaceId As String = "AD72792F-1F8F-40E8-B096-F38EA838585D"
    Public Const EventsId As String = "02320C6C-9DEE-4DFD-BCCA-B0089EFBCB81"

    Sub ZipFolder(ByVal source As String, ByVal dest As String)
        Dim dirStream As ZipOutputStream

        Try
            ' File.Create overwrites an existing archive at dest.
            dirStream = New ZipOutputStream(System.IO.File.Create(dest))
            ZipCurrent(dirStream, source, "")
            ' A failure to write the central directory reaches the caller.
            dirStream.Close()
        Finally
            ' This Close sits in its own Try so that it cannot replace an exception from the block
            ' above. That matters when dirStream is still Nothing because File.Create failed, and
            ' when the normal Close has already run.
            Try
                dirStream.Close()
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' root is the top folder and subFolder is the path below it, "" at the top level. Files at
    ''' each level are written before recursing, so a folder's files precede the entries of its
    ''' subfolders in the archive.
    ''' </summary>
    Protected Sub ZipCurrent(ByVal output As ZipOutputStream, ByVal root As String, ByVal subFolder As String)
        Dim entry As ZipEntry
        Dim relativepath As String
        Dim rawfile As FileInfo
        Dim file As String
        Dim input As FileStream

        ' At the top level this is root plus a trailing backslash, which names the same folder.
        Dim files() As String = System.IO.Directory.GetFiles(root + "\" + subFolder)
        For Each file In files
            input = IO.File.OpenRead(file)
            If subFolder <> "" Then
                relativepath = subFolder + "\" + System.IO.Path.GetFileName(file)
            Else
                relativepath = System.IO.Path.GetFileName(file)
            End If
            entry = New ZipEntry(relativepath)

            rawfile = New FileInfo(file)
            entry.ExternalFileAttributes = Convert.ToInt32(rawfile.Attributes)
            entry.DateTime = rawfile.LastWriteTime
            entry.Size = rawfile.Length

            Try
                WriteFileData(output, input, entry)
            Finally
                input.Close()
            End Try
        Next

        Dim dir As String
        Dim short_dir As String
        Dim dirs() As String = System.IO.Directory.GetDirectories(root + "\" + subFolder)
        For Each dir In dirs
            ' root must not end in a separator, because the +1 accounts for exactly one backslash.
            ' Example: root "C:\src" (6 chars) and dir "C:\src\a\b" (10 chars) keep the last
            ' 10-7=3 chars, "a\b", which becomes the next subFolder.
            short_dir = Right(dir, dir.Length - (root.Length + 1))
            ZipCurrent(output, root, short_dir)
        Next

    End Sub

    ''' <summary>
    ''' PutNextEntry opens the entry, and the loop copies 8 KB blocks until Read returns 0. The
    ''' entry is finished by the next PutNextEntry or by closing output.
    ''' </summary>
    Protected Sub WriteFileData(ByVal output As ZipOutputStream, ByVal input As FileStream, ByVal entry As ZipEntry)
        output.PutNextEntry(entry)
        Dim buff(8191) As Byte
        Dim size As Integer
        Do
            size = input.Read(buff, 0, buff.Length)
            If size > 0 Then
                output.Write(buff, 0, size)
            End If
        Loop Until size = 0
    End Sub

    ''' <summary>
    ''' The metadata is read first, so a missing source makes FileInfo.Length throw before any
    ''' archive file is created.
    ''' </summary>
    Public Sub ZipFile(ByVal source As String, ByVal dest As String)

        Dim entry As ZipEntry = New ZipEntry(Path.GetFileName(source))
        Dim rawfile As FileInfo = New FileInfo(source)
        entry.ExternalFileAttributes = Convert.ToInt32(rawfile.Attributes)
        entry.DateTime = rawfile.LastWriteTime
        entry.Size = rawfile.Length

        Dim input As FileStream = System.IO.File.OpenRead(source)

        Dim output As ZipOutputStream
        Try
            output = New ZipOutputStream(System.IO.File.Create(dest))
            WriteFileData(output, input, entry)
            ' Closing output finishes the entry and writes the zip's central directory; a failure
            ' here reaches the caller.
            output.Close()
        Finally
            Try
                output.Close()
            Catch
            End Try
            ' input is closed in a separate Try so that a failing output close cannot leave the
            ' source file open.
            Try
                input.Close()
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Only the first entry is extracted, and its name is ignored when dest is given. With dest ""
    ''' and an archive that has no entries, entryIn is Nothing and reading its Name raises an
    ''' exception.
    ''' </summary>
    Public Sub UnzipFile(ByVal source As String, Optional ByVal dest As String = "")
        Dim unzipStream As ZipInputStream
        Dim output As FileStream

        Try
            unzipStream = New ZipInputStream(System.IO.File.OpenRead(source))
            Dim entryIn As ZipEntry = unzipStream.GetNextEntry()
            Dim size As Integer
            Dim destPath As String
            If dest = "" Then
                destPath = ResolveEntryPath(entryIn.Name)
            Else
                destPath = dest
            End If
            output = System.IO.File.Create(destPath)
            Dim buff(8191) As Byte

            ' Read returns only the current entry's decompressed bytes and gives 0 at that entry's
            ' end.
            Do
                size = unzipStream.Read(buff, 0, buff.Length)
                If size > 0 Then
                    output.Write(buff, 0, size)
                End If
            Loop Until size = 0
        Finally
            Try
                unzipStream.Close()
            Catch
            End Try
            Try
                output.Close()
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Example: with base "C:\work\" the entry "..\x.txt" resolves to "C:\x.txt", which does not
    ''' start with the base, so an IOException is raised.
    ''' </summary>
    Private Function ResolveEntryPath(ByVal entryName As String) As String
        Dim baseDir As String = Path.GetFullPath(Directory.GetCurrentDirectory())
        ' The trailing separator stops a sibling such as "C:\work2\f" from passing the prefix test
        ' for "C:\work".
        If Not baseDir.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            baseDir += Path.DirectorySeparatorChar
        End If
        Dim fullPath As String = Path.GetFullPath(Path.Combine(baseDir, entryName))
        If Not fullPath.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase) Then
            Throw New IOException("Zip entry is outside the target directory: " & entryName)
        End If
        Return fullPath
    End Function


End Class
