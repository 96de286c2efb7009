' Exposes system processes to COM clients as ProcessInfo objects that wrap Process instances.
' ProcessWrapper lists every current process or starts one. Each ProcessInfo forwards property
' reads, priority changes, Kill and waits to its Process. Some getters catch exceptions and return
' a default (False, Normal, ""), while the others let errors through. Processor times come back as
' TimeSpan strings.
Imports System.Diagnostics

<ComClass(ProcessWrapper.ClassId, ProcessWrapper.InterfaceId, ProcessWrapper.EventsId)> _
Public Class ProcessWrapper

    Public Const ClassId As String = "C655826A-F52C-4DE8-91DF-61B6C439B839"
    Public Const InterfaceId As String = "2205598A-B161-421A-A6FF-2741418F2817"
    Public Const EventsId As String = "9A7918EE-E3BA-41C8-A514-04B8D18DE605"

    Public Sub GetProcesses(ByRef procInfos() As ProcessInfo)
        Dim procs() As Process = Process.GetProcesses()
        ' ReDim replaces the caller's array with one sized to this snapshot; each element wraps a
        ' process that may exit afterwards.
        ReDim procInfos(procs.Length - 1)
        Dim i As Integer
        For i = 0 To procs.Length - 1
            procInfos(i) = New ProcessInfo(procs(i))
        Next
    End Sub

    Public Function Start(ByVal command As String) As ProcessInfo
        ' Process.Start returns Nothing when no new process is started, and the ProcessInfo then
        ' wraps Nothing.
        Return New ProcessInfo(Process.Start(command))
    End Function

End Class

<ComClass(ProcessInfo.ClassId, ProcessInfo.InterfaceId, ProcessInfo.EventsId)> _
Public Class ProcessInfo

    Public Const ClassId As String = "19532348-0292-406A-B96D-57B2968A3815"
    Public Const InterfaceId As String = "383BC8DD-7270-4C22-9304-E14744F46B56"
    Public Const EventsId As String = "C8A142F7-1C63-44B6-90FE-69557BBC55B0"

    Private m_Process As Process

    ''' <summary>
    ''' This constructor leaves m_Process Nothing. Every member then throws, except the getters that
    ''' catch errors and return defaults: HasExited, PriorityBoostEnabled, PriorityClass and
    ''' ProcessName.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal process As Process)
        m_Process = process
    End Sub

    ReadOnly Property Id As Integer
        Get
            Return m_Process.Id
        End Get
    End Property

    ReadOnly Property BasePriority As Integer
        Get
            Return m_Process.BasePriority
        End Get
    End Property

    ReadOnly Property HasExited As Boolean
        Get
            Try 'fails sometimes for, i.e., notepad.exe
                Return m_Process.HasExited
            Catch
            End Try
            Return False
        End Get
    End Property

    ReadOnly Property MainWindowHandle As IntPtr
        Get
            Return m_Process.MainWindowHandle
        End Get
    End Property

    ReadOnly Property MainWindowTitle As String
        Get
            Return m_Process.MainWindowTitle
        End Get
    End Property

    ReadOnly Property PeakVirtualMemorySize As Integer
        Get
            Return m_Process.PeakVirtualMemorySize
        End Get
    End Property

    ReadOnly Property PeakWorkingSet As Integer
        Get
            Return m_Process.PeakWorkingSet
        End Get
    End Property

    Property PriorityBoostEnabled As Boolean
        Get
            Try 'fails sometimes for, i.e., notepad.exe
                Return m_Process.PriorityBoostEnabled
            Catch
            End Try
            Return False
        End Get
        Set(ByVal value As Boolean)
            m_Process.PriorityBoostEnabled = value
        End Set
    End Property

    Property PriorityClass As String
        Get
            Try 'fails sometimes for, i.e., notepad.exe
                Return m_Process.PriorityClass.ToString()
            Catch
            End Try
            Return ProcessPriorityClass.Normal.ToString()
        End Get
        Set(ByVal value As String)
            ' Parsing ignores case, so "high" and "HIGH" both give High; a name that is not in the
            ' enum raises ArgumentException.
            m_Process.PriorityClass = CType([Enum].Parse(GetType(ProcessPriorityClass), value, True), ProcessPriorityClass)
        End Set
    End Property

    ReadOnly Property ProcessName As String
        Get
            ' Returns "" for a process that exited before its name was read.
            Try
                Return m_Process.ProcessName
            Catch
            End Try
            Return ""
        End Get
    End Property

    ReadOnly Property Responding As Boolean
        Get
            Return m_Process.Responding
        End Get
    End Property

    ReadOnly Property TotalProcessorTime As String
        Get
            ' Example: 90.5 seconds of CPU time gives "00:01:30.5000000", with a "d." day prefix
            ' once it reaches a day.
            Return m_Process.TotalProcessorTime.ToString()
        End Get
    End Property

    ReadOnly Property UserProcessorTime As String
        Get
            Return m_Process.UserProcessorTime.ToString()
        End Get
    End Property

    ReadOnly Property VirtualMemorySize As Integer
        Get
            Return m_Process.VirtualMemorySize
        End Get
    End Property

    ReadOnly Property WorkingSet As Integer
        Get
            Return m_Process.WorkingSet
        End Get
    End Property

    Public Sub Kill()
        m_Process.Kill()
    End Sub

    Public Sub WaitForExit()
        m_Process.WaitForExit()
    End Sub

    Public Sub WaitForExitMilliseconds(ByVal milliseconds As Integer)
        ' The Boolean that tells whether the process exited in time is discarded, so callers check
        ' HasExited afterwards.
        m_Process.WaitForExit(milliseconds)
    End Sub

End Class
