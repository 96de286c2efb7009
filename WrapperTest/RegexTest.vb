' Tests RegexWrapper, which is configured in steps: options such as SetIgnoreCase or SetCompiled,
' then SetExpression, then IsMatch or Matches. The last two tests pass only when setting an option
' after the expression throws, so callers must set options first.
Option Strict On
Option Explicit On


Imports NetFrameworkWrappers

Public Class RegexTest

    Public Function IsMatchTest1() As Boolean
        Dim expected As Boolean = True
        Dim r As New RegexWrapper()
        r.SetExpression("^\d+$")
        Dim result As Boolean = r.IsMatch("1234")
        Return (result = expected)
    End Function

    Public Function IsMatchTest2() As Boolean
        Dim expected As Boolean = False
        Dim r As New RegexWrapper()
        r.SetExpression("^\d+$")
        Dim result As Boolean = r.IsMatch("abcd")
        Return (result = expected)
    End Function

    Public Function MatchesTest1() As Boolean
        Dim expected() As String = {"a", "a", "a"}
        Dim r As New RegexWrapper()
        r.SetExpression("[a]")
        Dim result() As String = r.Matches("abcabcabc")

        ' Needs at least three matches. "abcabcabc" contains three "a" characters, so "[a]" yields
        ' {"a", "a", "a"}, and each match is compared in turn.
        If result.Length < expected.Length Then Return False
        Dim equal As Boolean = True
        For i As Integer = 0 To result.Length - 1
            If expected(i) <> result(i) Then equal = False
        Next
        Return (equal)
    End Function

    Public Function IgnoreCase1() As Boolean
        Dim expected() As String = {"a", "a", "a"}
        Dim r As New RegexWrapper()
        ' Called before the expression is set, so the uppercase "[A]" matches each lowercase "a"
        ' in the input.
        r.SetIgnoreCase()
        r.SetExpression("[A]")
        Dim result() As String = r.Matches("abcabcabc")

        If result.Length < expected.Length Then Return False
        Dim equal As Boolean = True
        For i As Integer = 0 To result.Length - 1
            If expected(i) <> result(i) Then equal = False
        Next
        Return (equal)
    End Function

    ''' <summary>
    ''' Passes only when calling SetIgnoreCase after SetExpression throws, and any exception type
    ''' counts.
    ''' </summary>
    Public Function SetOrder1() As Boolean
        Try
            Dim r As New RegexWrapper()
            r.SetExpression("[A]")
            r.SetIgnoreCase()
        Catch ex As Exception
            Return True
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Same check for SetCompiled called after SetExpression.
    ''' </summary>
    Public Function SetOrder2() As Boolean
        Try
            Dim r As New RegexWrapper()
            r.SetExpression("[A]")
            r.SetCompiled()
        Catch ex As Exception
            Return True
        End Try
        Return False
    End Function

End Class
