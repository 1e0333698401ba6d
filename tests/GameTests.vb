''' <summary>
''' The deal, turning up, selecting and moving cards, auto-move and the win, through the game's own
''' entry ChangingStatus, on a game that the main form deals.
''' </summary>
<TestFixture>
Public Class GameTests
    ''' <summary>
    ''' A fresh form for each test, from StartForm in SetUp; its Load has already dealt the game
    ''' that Game holds, and TearDown disposes it.
    ''' </summary>
    Private Form As FrmMain
    Private Game As ClassGame
    ''' <summary>
    ''' Nothing until a test first calls Card; then it holds every card of the deal, taken off the
    ''' board once, so later calls of Card return the same objects and AreSame checks hold.
    ''' </summary>
    Private Cards As List(Of ClassCard)

    <SetUp>
    Public Sub StartGame()
        Form = StartForm()
        Game = GameOf(Form)
        ' Cleared so that this test's first Card call empties this form's game; a list left from
        ' the last test would hold cards of a disposed game.
        Cards = Nothing
    End Sub

    <TearDown>
    Public Sub CloseGame()
        Form.Dispose()
    End Sub

    ''' <summary>
    ''' Takes the deal off the board, so that a test can lay out known cards.
    ''' </summary>
    Private Function Card(ByVal grade As Integer, ByVal suit As Integer) As ClassCard
        ' The first call empties all 17 depots, so a test that asks for any card works on a bare
        ' board holding only what it lays with Put.
        If Cards Is Nothing Then Cards = TakeAllCards(Game)
        Return CardOf(Game, Cards, grade, suit)
    End Function

    Private Function Count(ByVal n As Integer) As Integer
        Return Depot(Game, n).Cards.Count
    End Function

    Private Function Top(ByVal n As Integer) As ClassCard
        ' Depot collections count from 1, so Item(Count) is the top card; an empty depot has none
        ' to return.
        Return Depot(Game, n).Cards.Item(Count(n))
    End Function

    Private Shared Sub AssertDealt(ByVal g As ClassGame)
        For n As Integer = 1 To 13
            Dim d As ClassDepot = Depot(g, n)
            Assert.AreEqual(4, d.Cards.Count, "pile " & n)
            For i As Integer = 1 To 4
                Dim c As ClassCard = d.Cards.Item(i)
                ' Cards 1 to 3 of each pile lie face-down and only the fourth, the top, is
                ' face-up.
                Assert.AreEqual(If(i = 4, ClassCard.State.Opened, ClassCard.State.Closed), c.Status, "pile " & n & " card " & i)
            Next
        Next
        ' Depots 14 to 17 are the foundations, the ones MovingCard handles in its dstDepot > 13
        ' branch.
        For n As Integer = 14 To 17
            Assert.AreEqual(0, Depot(g, n).Cards.Count, "foundation " & n)
        Next
    End Sub

    <Test>
    Public Sub StartDealsFourCardsToEachPileWithTheTopFaceUp()
        AssertDealt(Game)
    End Sub

    <Test>
    Public Sub NewGameDealsAgain()
        Form.MenuItem2.PerformClick()
        ' A new ClassGame object replaces the old one, rather than the old one being dealt again.
        Assert.AreNotSame(Game, GameOf(Form))
        AssertDealt(GameOf(Form))
    End Sub

    <Test>
    Public Sub PressOnAFaceDownTopCardTurnsItUp()
        ' Both cards stay face-down as TakeAllCards left them, so 5 Piq is a face-down top card
        ' with 9 Cross under it.
        Put(Game, 1, False, Card(9, Cross), Card(5, Piq))
        ClickDepot(Game, 1)
        Assert.AreEqual(ClassCard.State.Opened, Top(1).Status)
        Assert.AreEqual(ClassCard.State.Closed, Card(9, Cross).Status)
        ' Turning a card up does not also select it.
        Assert.AreEqual(ClassCard.SubState.NotActive, Top(1).SubStatus)
    End Sub

    <Test>
    Public Sub SelectedAceGoesToAnEmptyFoundationAndThePileIsRedrawnEmpty()
        Put(Game, 1, True, Card(1, Piq))
        ClickDepot(Game, 1)
        ' The first press on a face-up top card selects it; the press on depot 14 then moves it
        ' there.
        Assert.AreEqual(ClassCard.SubState.Active, Card(1, Piq).SubStatus)
        ClickDepot(Game, 14)
        Assert.AreEqual(0, Count(1))
        Assert.AreSame(Card(1, Piq), Top(14))
        ' MovingCard resets SubStatus on each card it moves, so the card arrives unselected.
        Assert.AreEqual(ClassCard.SubState.NotActive, Card(1, Piq).SubStatus)
        Using board As New Bitmap(Game.Width, Game.Height), g As Graphics = Graphics.FromImage(board)
            Game.Refresh(g)
            Dim p As Point = Depot(Game, 1).LeftTop
            ' A point inside depot 1 must show the green of an empty depot, which proves that
            ' RedrawDepots repainted the board rather than leaving the moved Ace drawn there.
            Assert.AreEqual(Color.Green.ToArgb(), board.GetPixel(p.X + 12, p.Y + 17).ToArgb())
        End Using
    End Sub

    <Test>
    Public Sub CardGoesOntoAPileOneGradeHigherOfTheOtherColour()
        Put(Game, 1, True, Card(5, Coeur))
        Put(Game, 2, True, Card(6, Piq))
        ' 5 on 6 meets the pile rule c.Grade = wTop.Grade - 1, and the two suits must differ in
        ' colour for MovingCard to take it.
        ClickDepot(Game, 1)
        ClickDepot(Game, 2)
        Assert.AreEqual(0, Count(1))
        Assert.AreSame(Card(5, Coeur), Top(2))
    End Sub

    <Test>
    Public Sub RunPickedInThePaneMovesWithTheCardsAboveIt()
        Put(Game, 1, False, Card(9, Cross))
        Put(Game, 1, True, Card(6, Piq), Card(5, Coeur))
        Put(Game, 2, True, Card(7, Caro))
        ClickDepot(Game, 1)
        ' Pane card 0 is 6 Piq, the lowest face-up card: MovingCard finds it at index 2 of pile 1
        ' and removes index 2 twice, carrying 6 Piq and then 5 Coeur, so pile 1 keeps the
        ' face-down 9 and pile 2 grows from 1 to 3 cards in the same order.
        ClickPane(Game, 0)
        ClickDepot(Game, 2)
        Assert.AreEqual(1, Count(1))
        Assert.AreEqual(3, Count(2))
        Assert.AreSame(Card(6, Piq), Depot(Game, 2).Cards.Item(2))
        Assert.AreSame(Card(5, Coeur), Top(2))
    End Sub

    <Test>
    Public Sub AnyCardGoesOntoAnEmptyPile()
        ' An empty pile has no top card to compare, so MovingCard lets any card onto it; only a
        ' foundation asks for an Ace.
        Put(Game, 1, True, Card(8, Caro))
        ClickDepot(Game, 1)
        ClickDepot(Game, 2)
        Assert.AreEqual(0, Count(1))
        Assert.AreSame(Card(8, Caro), Top(2))
    End Sub

    <Test>
    Public Sub MovesAgainstTheRulesAreRefusedAndChangeNothing()
        Put(Game, 1, True, Card(5, Piq))
        Put(Game, 2, True, Card(6, Cross))
        Put(Game, 3, True, Card(4, Coeur))
        Put(Game, 4, True, Card(2, Caro))
        Put(Game, 5, False, Card(6, Coeur))
        Put(Game, 15, True, Card(1, Coeur))
        ' The press selects 5 Piq; each rule below is then tried by calling MovingCard directly,
        ' and each refusal is read from its return value.
        ClickDepot(Game, 1)
        Assert.IsFalse(MovingCard(Game, 1, 2), "same colour")
        Assert.IsFalse(MovingCard(Game, 3, 2), "two grades below")
        Assert.IsFalse(MovingCard(Game, 1, 5), "onto a face-down card")
        ' An empty foundation takes only grade 1.
        Assert.IsFalse(MovingCard(Game, 1, 14), "not an Ace onto an empty foundation")
        ' 2 is the next grade after the Ace, but the suits differ.
        Assert.IsFalse(MovingCard(Game, 4, 15), "next grade of another suit")
        ' Depot 6 is empty, and MovingCard refuses that before any other check.
        Assert.IsFalse(MovingCard(Game, 6, 1), "from an empty pile")
        ' Every depot still holds what was laid, so no refused move changed anything.
        Assert.AreEqual(New Integer() {1, 1, 1, 1, 1, 0}, New Integer() {Count(1), Count(2), Count(3), Count(4), Count(5), Count(14)})
    End Sub

    <Test>
    Public Sub RunIsRefusedByAFoundation()
        Put(Game, 1, True, Card(2, Piq), Card(1, Piq))
        ClickDepot(Game, 1)
        ' Picking pane card 0 selects 2 Piq, which lies under 1 Piq, so the move starts below the
        ' top card and the foundation's one-card rule refuses it.
        ClickPane(Game, 0)
        Assert.IsFalse(MovingCard(Game, 1, 14))
        Assert.AreEqual(2, Count(1))
    End Sub

    <Test>
    Public Sub DoublePressSendsTheCardToTheFirstFoundationThatTakesIt()
        Put(Game, 14, True, Card(1, Piq))
        Put(Game, 1, True, Card(1, Caro))
        ' Two presses at the same moment on one card send it to a foundation: 14 is taken by the
        ' Piq Ace and would need a 2 Piq next, so the empty 15 receives the Caro Ace.
        ClickDepot(Game, 1)
        ClickDepot(Game, 1)
        Assert.AreEqual(0, Count(1))
        Assert.AreEqual(1, Count(14))
        Assert.AreSame(Card(1, Caro), Top(15))
    End Sub

    <Test>
    Public Sub LastCardHomeEndsTheGame()
        ' Foundation 13 + suit is built from the Ace upward for its suit, Piq on 14 through Caro
        ' on 17, with the Caro King held back.
        For suit As Integer = Piq To Caro
            For grade As Integer = 1 To If(suit = Caro, 12, 13)
                Put(Game, 13 + suit, True, Card(grade, suit))
            Next
        Next
        Put(Game, 1, True, Card(13, Caro))
        ' With GameEnd set, a tick of GameTimer asks for a name in a modal box, as the score tests
        ' show; stopping the timer keeps such a box from blocking this test.
        Form.GameTimer.Enabled = False
        Assert.IsFalse(Game.GameEnd)
        ClickDepot(Game, 1)
        ' The double press carries the King to 17, the only foundation whose top card is a Caro
        ' Queen.
        ClickDepot(Game, 1)
        Assert.AreEqual(13, Count(17))
        Assert.IsTrue(Game.GameEnd)
    End Sub
End Class
