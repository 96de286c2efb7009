Imports Microsoft.Win32

<ComClass(EventLogWrapper.ClassId, EventLogWrapper.InterfaceId, EventLogWrapper.EventsId)> _
Public Class EventLogWrapper

    Public Const ClassId As String = "332FD907-E1D8-4CB3-BA18-673E099E0ABD"
    Public Const InterfaceId As String = "F9B97A04-8428-4AE9-98EB-F7F9B736E52B"
    Public Const EventsId As String = "7D7468D8-6334-47F2-8640-026AEE268183"

    Private m_eventLog As EventLog

    Public Function GetEventLogs() As String()

        Dim i As Integer
        ' The array is sized from one listing of the logs and filled from a second listing.
        Dim names(EventLog.GetEventLogs.Length - 1) As String

        i = 0
        For Each log As EventLog In EventLog.GetEventLogs()
            names(i) = log.Log
            i += 1
        Next

        ' Names come back in alphabetical order, not in the order the system lists them.
        Array.Sort(names)
        Return names

    End Function

    Public Sub CreateEventSource(ByVal source As String, ByVal logName As String)

        ' Removing an existing source first lets it be re-registered under a different log;
        ' CreateEventSource throws for a source that already exists.
        If EventLog.SourceExists(source) Then
            EventLog.DeleteEventSource(source)
        End If
        EventLog.CreateEventSource(source, logName)

    End Sub

    Public Sub Delete(ByVal logName As String)
        EventLog.Delete(logName)

    End Sub

    ''' <summary>
    ''' Init must precede GetEntries and Clear, which use m_eventLog and fail while it is Nothing.
    ''' </summary>
    Public Sub Init(ByVal logName As String)
        m_eventLog = New EventLog(logName)

    End Sub

    Public Sub GetEntries(ByRef entries() As EventLogEntryInfo)
        Dim entry As EventLogEntry
        Dim i As Integer

        ' The caller's array is replaced with one slot per entry; an empty log gives ReDim
        ' entries(-1), a zero-length array.
        ReDim entries(m_eventLog.Entries.Count - 1)

        For i = 0 To m_eventLog.Entries.Count - 1
            entry = m_eventLog.Entries(i)
            entries(i) = New EventLogEntryInfo()
            entries(i).Category = entry.CategoryNumber
            entries(i).Message = entry.Message
            entries(i).Source = entry.Source
            entries(i).EventID = entry.EventID
            ' CType turns the enum into its numeric text, for example "1" for Error; the EntryType
            ' setter's Enum.Parse accepts numbers, so the property then reads back the name.
            entries(i).EntryType = CType(entry.EntryType, String)
        Next

    End Sub

    Public Sub Clear()
        m_eventLog.Clear()
    End Sub

    ''' <summary>
    ''' type must name an EventLogEntryType member, such as "Warning", or Enum.Parse throws
    ''' ArgumentException; eventID and category left as Nothing are 0.
    ''' </summary>
    Public Sub WriteEntry(ByVal source As String, _
    ByVal message As String, _
    Optional ByVal type As String = "Information", _
    Optional ByVal eventID As Integer = Nothing, _
    Optional ByVal category As Int16 = Nothing)

        ' Each write registers an unregistered or Application source first, so its entries have a
        ' message file to format them.
        VerifySourceRegistration(source)

        Dim t As EventLogEntryType = CType([Enum].Parse(GetType(EventLogEntryType), type), EventLogEntryType)
        System.Diagnostics.EventLog.WriteEntry(source, message, t, eventID, category)

    End Sub

    Protected Sub VerifySourceRegistration(ByVal source As String)

        ' A source registered to another log keeps that registration, and its entries go there.
        Dim logName As String = EventLog.LogNameFromSourceName(source, ".")
        ' An unregistered source gives an empty name and, like an Application source, goes on to
        ' the registry setup under Application.
        If logName <> "" AndAlso logName <> "Application" Then Return

        Dim subKey As RegistryKey
        ' Opened writable so the value can be set; CreateSubKey covers a source with no key yet,
        ' and both need write rights to HKEY_LOCAL_MACHINE.
        subKey = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\Eventlog\Application\" & source, True)
        If subKey Is Nothing Then
            subKey = Registry.LocalMachine.CreateSubKey("SYSTEM\CurrentControlSet\Services\Eventlog\Application\" & source)
        End If
        ' The message file is EventLogMessages.dll in the running runtime's directory, overwriting
        ' any earlier value.
        subKey.SetValue("EventMessageFile", IO.Path.Combine(Runtime.InteropServices.RuntimeEnvironment.GetRuntimeDirectory(), "EventLogMessages.dll"))
        subKey.Close()

    End Sub

End Class

''' <summary>
''' Filled by GetEntries, one per log entry; the m_ fields are public, so they can be set directly
''' as well as through the properties.
''' </summary>
<ComClass(EventLogEntryInfo.ClassId, EventLogEntryInfo.InterfaceId, EventLogEntryInfo.EventsId)> _
Public Class EventLogEntryInfo

    Public Const ClassId As String = "A568E2F4-CD09-420F-B6D3-9A841A33EA9E"
    Public Const InterfaceId As String = "CD12CE68-211F-4CD8-AE9B-C9FC3091E2B6"
    Public Const EventsId As String = "07DBF05F-BAE6-4BAB-A447-4065E4787C36"

    Public m_Source As String
    Public m_Message As String
    Public m_EntryType As EventLogEntryType
    Public m_EventID As Integer
    Public m_Category As Int16

    Public Property Source() As String
        Get
            Return m_Source
        End Get
        Set(ByVal Value As String)
            m_Source = Value
        End Set
    End Property

    Public Property Message() As String
        Get
            Return m_Message
        End Get
        Set(ByVal value As String)
            m_Message = value
        End Set
    End Property


    ''' <summary>
    ''' Read as the enum name; setting accepts a name or number and throws on a string that parses
    ''' to neither.
    ''' </summary>
    Public Property EntryType() As String
        Get
            Return m_EntryType.ToString()
        End Get
        Set(ByVal value As String)
            m_EntryType = CType([Enum].Parse(GetType(EventLogEntryType), value), EventLogEntryType)
        End Set
    End Property

    Public Property EventID() As Integer
        Get
            Return m_EventID
        End Get
        Set(ByVal value As Integer)
            m_EventID = value
        End Set
    End Property

    Public Property Category() As Int16
        Get
            Return m_Category
        End Get
        Set(ByVal Value As Int16)
            m_Category = Value
        End Set
    End Property

End Class
