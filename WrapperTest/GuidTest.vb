' Checks that GuidWrapper.GuidValue is a lowercase, hyphenated 8-4-4-4-12 hex string, using an
' anchored regex.
Option Strict On
Option Explicit On

Imports NetFrameworkWrappers
Public Class GuidTest


    Public Sub New()

    End Sub


    Public Function Guid1() As Boolean
        Dim gw As New GuidWrapper
        Dim re As New System.Text.RegularExpressions.Regex("^[a-f0-9]{8}-[a-f0-9]{4}-[a-f0-9]{4}-[a-f0-9]{4}-[a-f0-9]{12}$")
        Return (re.IsMatch(gw.GuidValue))
    End Function

End Class
