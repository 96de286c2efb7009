Option Strict On
Option Explicit On
Imports System.Diagnostics
Imports NetFrameworkWrappers

''' <summary>
''' Both checks start by killing every running calc, so the name lookup finds only the instance they
''' start.
''' </summary>
Public Class ProcessTest

    Public Function Process2() As Boolean
        'kill all instances of calculator now
        Me.Kill("calc")

        'get an instance of a calculator process
        System.Diagnostics.Process.Start("calc.exe")
        Dim pi As ProcessInfo
        ' GetProcessByName takes a fresh process list on every call, so each priority is read back
        ' through a new ProcessInfo, not the one that was set.
        pi = Me.GetProcessByName("calc")
        If pi Is Nothing Then Return False

        'test the valid priority classes
        pi.PriorityClass = "RealTime"
        Dim check As ProcessInfo = Me.GetProcessByName("calc")
        If check.PriorityClass <> "RealTime" Then Return False

        pi.PriorityClass = "High"
        check = Me.GetProcessByName("calc")
        If check.PriorityClass <> "High" Then Return False

        pi.PriorityClass = "AboveNormal"
        check = Me.GetProcessByName("calc")
        If check.PriorityClass <> "AboveNormal" Then Return False

        pi.PriorityClass = "Normal"
        check = Me.GetProcessByName("calc")
        If check.PriorityClass <> "Normal" Then Return False

        pi.PriorityClass = "BelowNormal"
        check = Me.GetProcessByName("calc")
        If check.PriorityClass <> "BelowNormal" Then Return False

        pi.PriorityClass = "Idle"
        check = Me.GetProcessByName("calc")
        If check.PriorityClass <> "Idle" Then Return False

        'now kill the calculator process I started
        pi.Kill()
        ' Waiting for exit keeps the next check from still seeing this process.
        pi.WaitForExit()
        Return True
    End Function

    Public Function Process1() As Boolean

        'kill all instances of calculator now
        Me.Kill("calc")

        'start an instance of calculator
        Dim pw As New NetFrameworkWrappers.ProcessWrapper()
        pw.Start("Calc.exe")

        Dim pi As ProcessInfo

        'test if the process is now running
        pi = Me.GetProcessByName("calc")
        If pi Is Nothing Then Return False

        'kill it and wait for the kill to succed
        pi.Kill()
        pi.WaitForExit()

        'test if the process is running now
        pi = Me.GetProcessByName("calc")
        ' Any calc still running fails this, including one not started here.
        If Not pi Is Nothing Then Return False

        Return True
    End Function

    Public Sub Kill(ByVal procName As String)
        Dim processes() As ProcessInfo

        Dim p As New NetFrameworkWrappers.ProcessWrapper()
        p.GetProcesses(processes)
        Dim pi As ProcessInfo
        For Each pi In processes
            ' Names are compared case-insensitively, so "calc" also matches "Calc". Every match is
            ' killed, not only the first.
            If LCase(pi.ProcessName) = LCase(procName) Then
                pi.Kill()
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns the first process whose name matches, or Nothing when none does.
    ''' </summary>
    Public Function GetProcessByName(ByVal name As String) As NetFrameworkWrappers.ProcessInfo
        Dim processes() As ProcessInfo

        Dim p As New NetFrameworkWrappers.ProcessWrapper()
        p.GetProcesses(processes)
        Dim pi As ProcessInfo
        For Each pi In processes
            If LCase(pi.ProcessName) = LCase(name) Then
                Return pi
            End If
        Next

        Return Nothing
    End Function


End Class
