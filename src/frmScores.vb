' Lists saved scores from scores.txt under MyPath in a list view and lets the user delete that
' file. The list loads only when the file exists.
Imports System.IO

Public Class FrmScores

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub FrmScores_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If IO.File.Exists(MyPath & "\scores.txt") Then
            PopulateScores()
        End If
    End Sub
    Private Sub PopulateScores()
        Dim va As StreamReader = File.OpenText(MyPath & "\scores.txt")
        Dim i As Integer
        ' Starts empty and grows by one slot for each line read.
        Dim lines(-1) As String
        Dim eLine As ListViewItem
        Dim b As String
        Dim s As String
        Do While (va.Peek <> -1)
            ReDim Preserve lines(i)
            lines(i) = va.ReadLine
            i += 1
        Loop
        va.Close()
        ' Lines are sorted as whole strings, so a line starting 10: comes before one starting 9:.
        Array.Sort(lines)
        LvScores.Font = New Font("Tahoma", 9, FontStyle.Regular)
        For j As Integer = 0 To UBound(lines)
            ' Splits at the first colon, which every line must contain.
            b = Microsoft.VisualBasic.Left(lines(j), InStr(lines(j), ":") - 1)
            s = Microsoft.VisualBasic.Right(lines(j), Len(lines(j)) - InStr(lines(j), ":"))
            ' The columns are rank j + 1, the text after the colon, and the text before it.
            eLine = New ListViewItem(New String() {j + 1, s, b})
            LvScores.Items.Add(eLine)
        Next
    End Sub

    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        If MessageBox.Show("Are you sure you want to clear scores?", "Spanish Castles", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            ' Runs only after the user confirms with Yes; No is the default button.
            File.Delete(MyPath & "\scores.txt")
            LvScores.Items.Clear()
        End If


    End Sub
End Class
