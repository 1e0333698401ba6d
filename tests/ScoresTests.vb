''' <summary>
''' The score of a finished game, written beside the program and listed by the Scores dialog.
''' </summary>
<TestFixture>
Public Class ScoresTests
    ''' <summary>
    ''' Started afresh by SetUp for each test and disposed by TearDown.
    ''' </summary>
    Private Form As FrmMain

    <SetUp>
    Public Sub StartWithoutScores()
        Form = StartForm()
        ' Each test begins without a scores file; File.Delete does nothing when there is none.
        File.Delete(General.MyPath & "\scores.txt")
    End Sub

    <TearDown>
    Public Sub CloseGame()
        Form.Dispose()
    End Sub

    Private Shared Function Rows(ByVal scores As FrmScores) As String()
        ' Each list row becomes its sub-item texts, rank, name and time, joined by spaces, as in 1
        ' Ann 42.
        Return scores.LvScores.Items.Cast(Of ListViewItem).Select(Function(i) String.Join(" ", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))).ToArray()
    End Function

    <Test>
    Public Sub FinishedGameAsksForTheNameWritesTheTimeAndListsIt()
        ' GameTimer_Tick is private, so it is found and invoked by reflection, which runs one tick
        ' at once instead of waiting on the timer.
        Dim tick As MethodInfo = GetType(FrmMain).GetMethod("GameTimer_Tick", BindingFlags.NonPublic Or BindingFlags.Instance)
        GameOf(Form).GameEnd = True
        General.GameTime = 42
        ' With GameEnd True the tick stops the timer and opens modal boxes in turn; AnsweringBoxes
        ' types Ann and presses OK in each of them.
        Dim boxes As List(Of Form) = AnsweringBoxes(Sub() tick.Invoke(Form, New Object() {Form.GameTimer, EventArgs.Empty}), "Ann", "OK")
        Assert.IsFalse(Form.GameTimer.Enabled)
        Assert.AreEqual(Path.GetDirectoryName(GetType(FrmMain).Assembly.Location), General.MyPath)
        ' Each score is one line holding the time, a colon and the name, in the folder of the
        ' program's assembly.
        Assert.AreEqual(New String() {"42:Ann"}, File.ReadAllLines(Path.Combine(General.MyPath, "scores.txt")))
        ' The first box takes the name; the second is the Scores dialog, which lists the new score
        ' ranked 1.
        Assert.AreEqual(2, boxes.Count)
        Assert.AreEqual(New String() {"1 Ann 42"}, Rows(boxes(1)))
    End Sub

    <Test>
    Public Sub ScoresAreListedInSortedOrderWithTheirRanks()
        ' Written unsorted; the dialog orders the rows by time, 37, 40, 42, and numbers them from
        ' 1.
        File.WriteAllLines(General.MyPath & "\scores.txt", New String() {"42:Ann", "37:Bob", "40:Cy"})
        Using scores As New FrmScores
            scores.Show()
            Assert.AreEqual(New String() {"1 Bob 37", "2 Cy 40", "3 Ann 42"}, Rows(scores))
        End Using
    End Sub

    <Test>
    Public Sub EmptyScoresFileListsNothing()
        File.WriteAllText(General.MyPath & "\scores.txt", "")
        Using scores As New FrmScores
            scores.Show()
            Assert.AreEqual(0, scores.LvScores.Items.Count)
        End Using
    End Sub

    <Test>
    Public Sub ClearScoresKeepsThemOnNoAndDeletesThemOnYes()
        File.WriteAllLines(General.MyPath & "\scores.txt", New String() {"42:Ann"})
        Using scores As New FrmScores
            scores.Show()
            ' MenuItem1 asks for confirmation: No keeps both the list and the file, and Yes below
            ' empties the list and deletes the file.
            AnsweringBoxes(Sub() scores.MenuItem1.PerformClick(), "", "No")
            Assert.AreEqual(1, scores.LvScores.Items.Count)
            Assert.IsTrue(File.Exists(General.MyPath & "\scores.txt"))
            AnsweringBoxes(Sub() scores.MenuItem1.PerformClick(), "", "Yes")
            Assert.AreEqual(0, scores.LvScores.Items.Count)
            Assert.IsFalse(File.Exists(General.MyPath & "\scores.txt"))
        End Using
    End Sub
End Class
