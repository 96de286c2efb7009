' Wraps one .NET regular expression for COM callers. SetIgnoreCase and SetCompiled add options,
' SetExpression then builds the Regex with them, and after that the option calls throw. Matches
' and IsMatch need SetExpression first, because r starts as Nothing.
Imports System.Text.RegularExpressions

<ComClass(RegexWrapper.ClassId, RegexWrapper.InterfaceId, RegexWrapper.EventsId)> _
Public Class RegexWrapper

    Public Const ClassId As String = "73EE93CB-2E36-4D8E-9026-651DF5BE9EA7"
    Public Const InterfaceId As String = "174DA33A-8EBF-42EF-AE75-629D7371D3CD"
    Public Const EventsId As String = "32E4A11F-08A2-495D-A118-58F0C0E8F48E"

    Private r As Regex
    Private pattern As String = ""
    Private options As RegexOptions = 0
    ''' <summary>
    ''' Once set, this flag stays True, so a later SetExpression reuses the options chosen before
    ''' the first one.
    ''' </summary>
    Private setExpressionCalled As Boolean = False

    Sub SetExpression(ByVal patternString As String)
        pattern = patternString
        r = New Regex(pattern, options)
        setExpressionCalled = True
    End Sub

    Sub SetIgnoreCase()
        If setExpressionCalled Then
            Throw New ApplicationException("SetIgnoreCase must be called before calling SetExpression")
        End If
        options = options Or RegexOptions.IgnoreCase
    End Sub

    Sub SetCompiled()
        If setExpressionCalled Then
            Throw New ApplicationException("SetCompiled must be called before calling SetExpression")
        End If
        options = options Or RegexOptions.Compiled
    End Sub

    Public Function Matches(ByVal input As String) As String()
        Dim matchCol As MatchCollection = r.Matches(input)
        ' With no match, Count is 0 and the bound is -1, which declares an empty array, so zero
        ' elements are returned.
        Dim results(matchCol.Count - 1) As String

        Dim i As Integer
        For i = 0 To matchCol.Count - 1
            ' Group 0 is the text of the whole match.
            results(i) = matchCol(i).Groups(0).Value
        Next

        Return results
    End Function

    Public Function IsMatch(ByVal input As String) As Boolean
        Return r.IsMatch(input)
    End Function
End Class
