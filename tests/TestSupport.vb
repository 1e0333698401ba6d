''' <summary>
''' Shared set-up: a registry file of each test's own for the coredll stand-in, the program's main
''' form started inside the trial, and the game's private depots and moves.
''' </summary>
Module TestSupport
    Public Const Piq As Integer = 1, Cross As Integer = 2, Coeur As Integer = 3, Caro As Integer = 4
    Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    Public Sub UseOwnRegistry()
        Environment.SetEnvironmentVariable("COREDLL_REGISTRY", Path.Combine(Path.GetTempPath(), "sc-registry-" & Guid.NewGuid().ToString("N") & ".txt"))
    End Sub

    ''' <summary>
    ''' Stores the trial's start date as a first start records it, so that no first-run box opens.
    ''' </summary>
    Public Sub StoreTrialStart(ByVal start As Date)
        CreateNewKey(HKEY_LOCAL_MACHINE, "SOFTWARE\Mvnta\tools")
        SetKeyValue(HKEY_LOCAL_MACHINE, "SOFTWARE\Mvnta\tools", "show", Format(start, "MM/dd/yy"), REG_SZ)
    End Sub

    ''' <summary>
    ''' Starts the main form on a registry of its own, inside the trial; its Load deals a game.
    ''' </summary>
    Public Function StartForm() As FrmMain
        UseOwnRegistry()
        StoreTrialStart(Today)
        Dim f As New FrmMain
        f.Show()
        Return f
    End Function

    Public Function GameOf(ByVal f As FrmMain) As ClassGame
        Return GetType(FrmMain).GetField("Game", Hidden).GetValue(f)
    End Function

    Public Function Depot(ByVal g As ClassGame, ByVal n As Integer) As ClassDepot
        Dim depots As Collection = GetType(ClassGame).GetField("Depots", Hidden).GetValue(g)
        Return depots.Item(n)
    End Function

    ''' <summary>
    ''' A press inside depot n, as FrmMain_MouseDown hands it to the game.
    ''' </summary>
    Public Sub ClickDepot(ByVal g As ClassGame, ByVal n As Integer)
        Dim d As ClassDepot = Depot(g, n)
        g.ChangingStatus(d.LeftTop.X + 2, d.LeftTop.Y + 2, Now)
    End Sub

    ''' <summary>
    ''' A press on card k (from 0) of the pane at the bottom of the board.
    ''' </summary>
    Public Sub ClickPane(ByVal g As ClassGame, ByVal k As Integer)
        g.ChangingStatus(3 + 21 * k + 5, g.Height - 30 + 10, Now)
    End Sub

    Public Function MovingCard(ByVal g As ClassGame, ByVal src As Integer, ByVal dst As Integer) As Boolean
        Return GetType(ClassGame).GetMethod("MovingCard", Hidden).Invoke(g, New Object() {src, dst})
    End Function

    ''' <summary>
    ''' Empties all 17 depots and returns the dealt cards, face-down and not selected.
    ''' </summary>
    Public Function TakeAllCards(ByVal g As ClassGame) As List(Of ClassCard)
        Dim cards As New List(Of ClassCard)
        For n As Integer = 1 To 17
            For Each c As ClassCard In Depot(g, n).Cards
                c.Status = ClassCard.State.Closed
                c.SubStatus = ClassCard.SubState.NotActive
                cards.Add(c)
            Next
            Depot(g, n).Cards = New Collection
        Next
        Return cards
    End Function

    Public Function CardOf(ByVal g As ClassGame, ByVal cards As List(Of ClassCard), ByVal grade As Integer, ByVal suit As Integer) As ClassCard
        Return cards.Find(Function(c) c.Grade = grade And c.Suit Is g.Suits.Item(suit))
    End Function

    ''' <summary>
    ''' Lays cards on depot n, the first at the bottom, face-up or face-down as asked.
    ''' </summary>
    Public Sub Put(ByVal g As ClassGame, ByVal n As Integer, ByVal opened As Boolean, ByVal ParamArray cards() As ClassCard)
        For Each c As ClassCard In cards
            If opened Then c.Status = ClassCard.State.Opened
            Depot(g, n).Cards.Add(c)
        Next
    End Sub
End Module

''' <summary>
''' Answers the modal boxes that open while an action runs, as a user would: types the given text
''' into a box's text field and presses the named button, or closes a box without that button.
''' Returns the boxes it met, in order.
''' </summary>
Module BoxAnswers
    Public Function AnsweringBoxes(ByVal action As Action, ByVal typed As String, ByVal button As String) As List(Of Form)
        Dim met As New List(Of Form)
        Dim clock As New Timer With {.Interval = 200}
        AddHandler clock.Tick, Sub()
                                   For Each box As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If box.Modal AndAlso Not met.Contains(box) Then
                                           met.Add(box)
                                           Answer(box, typed, button)
                                       End If
                                   Next
                               End Sub
        clock.Start()
        Try
            action()
        Finally
            clock.Dispose()
        End Try
        Return met
    End Function

    Private Sub Answer(ByVal box As Form, ByVal typed As String, ByVal button As String)
        Dim pressed As Button = Nothing
        For Each c As Control In All(box)
            If TypeOf c Is TextBox Then c.Text = typed
            If TypeOf c Is Button AndAlso c.Text.Replace("&", "") = button Then pressed = c
        Next
        If pressed Is Nothing Then box.Close() Else pressed.PerformClick()
    End Sub

    Private Function All(ByVal parent As Control) As List(Of Control)
        Dim found As New List(Of Control)
        For Each c As Control In parent.Controls
            found.Add(c)
            found.AddRange(All(c))
        Next
        Return found
    End Function
End Module
