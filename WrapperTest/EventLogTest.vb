' Tests EventLogWrapper against the machine's real event logs, so results depend on which logs
' exist and on permission to clear and create them. EventLog1 and EventLog3 clear the Application
' log before writing, so the entry they wrote is the one read back at index 0. EventLog2 reuses
' EventLog0 to confirm that the log count returns to three.
Option Strict On
Option Explicit On
Imports System.Diagnostics

Public Class EventLogTest

    ''' <summary>
    ''' Passes only when exactly three logs exist, in the order Application, Security, System.
    ''' </summary>
    Public Function EventLog0() As Boolean
        Dim ev As New NetFrameworkWrappers.EventLogWrapper
        Dim evlg As String()
        evlg = ev.GetEventLogs
        If evlg.Length <> 3 Then Return False
        If evlg(0) <> "Application" Then Return False
        If evlg(1) <> "Security" Then Return False
        If evlg(2) <> "System" Then Return False
        Return True
    End Function

    Public Function EventLog1() As Boolean
        Const msg As String = "this is a test"

        Dim entries As NetFrameworkWrappers.EventLogEntryInfo()
        Dim log As New EventLog("Application")

        log.Clear()
        EventLog.WriteEntry("test", msg)
        log.Close()

        Dim ewr As New NetFrameworkWrappers.EventLogWrapper
        ewr.Init("Application")
        ewr.GetEntries(entries)

        If entries(0).Message <> msg Then Return False
        Return True
    End Function

    ''' <summary>
    ''' A Return inside the Try still runs the Finally, so cleanup happens on every path. On the
    ''' passing path the log is already deleted, so the second Delete's error is swallowed.
    ''' </summary>
    Public Function EventLog2() As Boolean
        Dim ew As New NetFrameworkWrappers.EventLogWrapper
        Dim el As String()

        'create a dummy log
        ew.CreateEventSource("test source", "test log")
        Try
            'make sure it got created
            el = ew.GetEventLogs
            If el.Length <> 4 Then Return False
            If el(3) <> "test log" Then Return False

            'remove it so I can check for the right number
            ew.Delete("test log")

            If Not EventLog0() Then Return False
        Finally
            Try
                ew.Delete("test log")
            Catch
            End Try
        End Try

        Return True
    End Function

    Public Function EventLog3() As Boolean
        Dim es As New NetFrameworkWrappers.EventLogWrapper
        Dim entries As NetFrameworkWrappers.EventLogEntryInfo()

        es.Init("Application")
        es.Clear()
        ' The arguments are source, message, entry type name, event ID and category, and each is
        ' checked below against the entry read back.
        es.WriteEntry("my app", "test message", "Error", 1, 2)
        es.GetEntries(entries)

        'remove it so it does not clutter up the log
        es.Clear()

        'now can I check each part?
        If entries(0).Message <> "test message" Then Return False
        If entries(0).Source <> "my app" Then Return False
        If entries(0).EntryType <> EventLogEntryType.Error.ToString Then Return False
        If entries(0).EventID <> 1 Then Return False
        If entries(0).Category <> 2 Then Return False

        Return True
    End Function

End Class
