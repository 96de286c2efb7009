<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ProgramTest

    <Fact>
    Public Sub TestButtonPassesEveryCheck()
        Using form As New WrapperTest.Form1()
            form.Show()
            ' A second click must find nothing left open or in the way by the first.
            CType(form.Controls("Button1"), Button).PerformClick()
            CType(form.Controls("Button1"), Button).PerformClick()
            Dim lines() As String = form.Controls("RichTextBox1").Text.Split(New Char() {ChrW(13), ChrW(10)}, StringSplitOptions.RemoveEmptyEntries)
            Assert.Equal(2 * 22, lines.Length)
            Assert.DoesNotContain(lines, Function(line) line.EndsWith("Failed"))
        End Using
    End Sub

End Class
