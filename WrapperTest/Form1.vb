''' <summary>
''' Windows Forms runner for the tests. Clicking Button1 builds each test class, calls its Boolean
''' test methods in a fixed order and passes each outcome to ShowResults, which appends a green
''' Passed or red Failed line to RichTextBox1.
''' </summary>
Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' The selection colour is set before AppendText so that the new line takes that colour.
    ''' DoEvents lets the box repaint between tests, because all of them run on the UI thread inside
    ''' one click handler.
    ''' </summary>
    Sub ShowResults(ByVal testName As String, ByVal result As Boolean)
        Me.RichTextBox1.SelectionColor = CType(IIf(result, System.Drawing.Color.Green, System.Drawing.Color.Red), Color)
        Me.RichTextBox1.AppendText(testName & " : " & IIf(result, "Passed", "Failed") & vbNewLine)
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Tests run one after another, and each name string is only the label shown. Process2 runs
    ''' before Process1, and both begin by killing every running calc process.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim et As New EventLogTest
        ShowResults("EventLogTest.EventLog0", et.EventLog0)
        ShowResults("EventLogTest.EventLog1", et.EventLog1)
        ShowResults("EventLogTest.EventLog2", et.EventLog2)
        ShowResults("EventLogTest.EventLog3", et.EventLog3)

        Dim gt As New GuidTest()
        ShowResults("GuidTest.Guid1", gt.Guid1)

        Dim pt As New ProcessTest()
        ShowResults("ProcessTest.Process2", pt.Process2)
        ShowResults("ProcessTest.Process1", pt.Process1)

        Dim ct As New CompressTest()
        ShowResults("CompressTest.Zip2", ct.Zip2)
        ShowResults("CompressTest.Zip1", ct.Zip1)
        ShowResults("CompressTest.Write1", ct.Write1)
        ShowResults("CompressTest.ReadLine1", ct.ReadLine1)

        Dim eft As New EncryptedFileTest()
        ShowResults("EncryptedFileTest.ReadLine1", eft.ReadLine1)
        ShowResults("EncryptedFileTest.WriteWithPassword1", eft.WriteWithPassword1)
        ShowResults("EncryptedFileTest.WriteWithPassword2", eft.WriteWithPassword2)

        Dim wct As New WebClientTest()
        ShowResults("WebClientTest.DownloadFileAsString1", wct.DownloadFileAsString1)
        ShowResults("WebClientTest.DownloadFile1", wct.DownloadFile1)

        Dim rt As New RegexTest()
        ShowResults("RegexTest.IsMatchTest1", rt.IsMatchTest1)
        ShowResults("RegexText.IsMatchTest2", rt.IsMatchTest2)
        ShowResults("RegexText.MatchesTest1", rt.MatchesTest1)
        ShowResults("RegexText.IgnoreCase1", rt.IgnoreCase1)
        ShowResults("RegexText.SetOrder1", rt.SetOrder1)
        ShowResults("RegexText.SetOrder2", rt.SetOrder2)

    End Sub
End Class
