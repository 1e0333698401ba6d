''' <summary>
''' Tools > Help starts the help viewer stand-in through CreateProcess, and it prints the page.
''' </summary>
<TestFixture>
Public Class HelpTests
    Private Declare Function dup Lib "libc" (ByVal fd As Integer) As Integer
    Private Declare Function dup2 Lib "libc" (ByVal fd As Integer, ByVal fd2 As Integer) As Integer

    <Test>
    Public Sub HelpMenuPrintsTheHelpPage()
        Dim printed As String = Path.Combine(Path.GetTempPath(), "sc-help-" & Guid.NewGuid().ToString("N") & ".txt")
        Environment.CurrentDirectory = Path.GetDirectoryName(GetType(FrmMain).Assembly.Location)
        Using f As FrmMain = StartForm(), output As New FileStream(printed, FileMode.Create)
            ' The viewer prints to the standard output that it inherits: here, the file.
            Dim screen As Integer = dup(1)
            dup2(output.SafeFileHandle.DangerousGetHandle().ToInt32(), 1)
            f.MenuItem4.PerformClick()
            dup2(screen, 1)
        End Using
        Dim text As String = ""
        For i As Integer = 1 To 100
            text = File.ReadAllText(printed)
            If text.Contains("Closes the game.") Then Exit For
            Threading.Thread.Sleep(100)
        Next
        StringAssert.StartsWith("Card solitaire" & vbLf & "Goal" & vbLf, text)
        StringAssert.Contains("Tools, Help" & vbLf & "Shows this page.", text)
        StringAssert.DoesNotContain("<", text)
    End Sub
End Class
