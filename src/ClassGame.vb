' Runs a card solitaire game on a form: it loads the suit and card images from embedded resources,
' lays out thirteen play depots and four outcome depots, shuffles and deals the cards, and paints
' everything into one off-screen bitmap that Refresh copies onto the caller's Graphics at
' Left/Top. The host must add the cards through AddCard, then call NewGame, which builds the
' depots, deals and draws in that order. Clicks reach ChangingStatus: DetermineMousePosition maps
' them to a 1-based depot index, and the click either selects a depot's top card, moves a selected
' card with MovingCard, or auto-moves it to an outcome depot on a double click. Selecting a card
' also opens a pane along the bottom edge that shows small copies of that depot's face-up cards,
' and hidePane clears it again. The depot collection, the selected card's SubStatus and the shared
' bitmap are the state that ties these steps together, and WinCheck ends the game once all 52
' cards sit in the outcome depots.
Partial Public Class ClassGame
    Dim asm As System.Reflection.Assembly
    Public Suits As New Collection
    Private Cards As New Collection
    Private Depots As New Collection
    Private MyPane As ClassDepot
    Private SmCard As ClassCard

    'click handling variables used for autocard positioning
    Private DoubleClick As Boolean
    ''' <summary>
    ''' Time of the last depot click; a second click within Interval of it counts as a double click.
    ''' </summary>
    Private PrevClick As DateTime = Now
    ''' <summary>
    ''' Double-click window in milliseconds, added to PrevClick in ChangingStatus.
    ''' </summary>
    Private Interval As Integer = 1000
    Private FirstClickDepot As Integer

    'Colors
    Private ActivePen As New Pen(Color.Yellow)
    ''' <summary>
    ''' Border for face-up cards that are not selected; ActivePen marks the selected one.
    ''' </summary>
    Private OpenedPen As New Pen(Color.DarkRed)
    Private ClosedPen As New Pen(Color.Black)

    'Suit Images
    Dim Piq As Bitmap
    Dim Cross As Bitmap
    Dim Coeur As Bitmap
    Dim Caro As Bitmap

    Dim sPiq As Bitmap
    Dim sCross As Bitmap
    Dim sCoeur As Bitmap
    Dim sCaro As Bitmap

    Dim Back As Bitmap
    Dim Coeur_r As Bitmap
    Dim Piq_r As Bitmap
    Dim Cross_r As Bitmap
    Dim winner As Bitmap

    Dim imAttr As System.Drawing.Imaging.ImageAttributes

    'Properties
    Public Left As Integer
    Public Top As Integer
    Public Width As Integer
    Public Height As Integer

    Private wGameEnd As Boolean
    Public Property GameEnd() As Boolean
        Get
            Return Me.wGameEnd
        End Get
        Set(ByVal Value As Boolean)
            Me.wGameEnd = Value
        End Set
    End Property


    'buffers to store the game state
    Private _RectAll As Bitmap

    'Constructor
    Public Sub New(ByVal wWidth As Integer, ByVal wHeight As Integer, ByVal wTop As Integer, ByVal wLeft As Integer)
        ' Arguments come in the order width, height, top, left, which is not the order the fields
        ' are assigned in below.
        MyBase.New()

        asm = System.Reflection.Assembly.GetExecutingAssembly()
        ' The resource names must match the embedded manifest names exactly, or
        ' GetManifestResourceStream gives no stream and the Bitmap constructor fails.
        Piq = New Bitmap(asm.GetManifestResourceStream("spanishcastles.piq.gif"))
        Cross = New Bitmap(asm.GetManifestResourceStream("spanishcastles.cross.gif"))
        Coeur = New Bitmap(asm.GetManifestResourceStream("spanishcastles.coeur.gif"))
        Caro = New Bitmap(asm.GetManifestResourceStream("spanishcastles.caro.gif"))

        sPiq = New Bitmap(asm.GetManifestResourceStream("spanishcastles.piq_small.gif"))
        sCross = New Bitmap(asm.GetManifestResourceStream("spanishcastles.cross_small.gif"))
        sCoeur = New Bitmap(asm.GetManifestResourceStream("spanishcastles.coeur_small.gif"))
        sCaro = New Bitmap(asm.GetManifestResourceStream("spanishcastles.caro_small.gif"))

        Back = New Bitmap(asm.GetManifestResourceStream("spanishcastles.back2.gif"))
        Coeur_r = New Bitmap(asm.GetManifestResourceStream("spanishcastles.coeur_r.gif"))
        Piq_r = New Bitmap(asm.GetManifestResourceStream("spanishcastles.piq_r.gif"))
        Cross_r = New Bitmap(asm.GetManifestResourceStream("spanishcastles.cross_r.gif"))
        winner = New Bitmap(asm.GetManifestResourceStream("spanishcastles.winner.gif"))

        ' The buffer takes the full game size, so painting at Height - 30 puts the pane on its
        ' bottom 30 rows.
        _RectAll = New Bitmap(wWidth, wHeight)
        Me.Height = wHeight
        Me.Width = wWidth
        Me.Left = wLeft
        Me.Top = wTop
        ' Runs last, because the suits it builds take the small and reversed bitmaps loaded above.
        FillSuits()
    End Sub

    'Class Methods
    Private Sub FillSuits()

        ' The suits are added in a fixed order, so Suits.Item(1) to Item(4) are always this suit,
        ' then the next three below; black suits pass 1 and red suits pass 2 as the last argument.
        Dim wPiq As New ClassSuit(Color.Black, sPiq, Piq_r, sPiq, 1)
        Suits.Add(wPiq)

        Dim wCross As New ClassSuit(Color.Black, sCross, Cross_r, sCross, 1)
        Suits.Add(wCross)

        Dim wCoeur As New ClassSuit(Color.Red, sCoeur, Coeur_r, sCoeur, 2)
        Suits.Add(wCoeur)

        Dim wCaro As New ClassSuit(Color.Red, sCaro, sCaro, sCaro, 2)
        Suits.Add(wCaro)

    End Sub

    ''' <summary>
    ''' Appends one card to Cards; DispathCards later fills exactly 52 slots, so NewGame relies on
    ''' 52 cards having been added here first.
    ''' </summary>
    Public Sub AddCard(ByVal wGrade As Integer, ByVal wName As String, ByVal wSuit As ClassSuit, ByVal wPic As Bitmap, ByVal wPic_r As Bitmap)
        Dim wCard As New ClassCard(wGrade, wName, wSuit, wPic, wPic_r)
        Cards.Add(wCard)
    End Sub


    Public Sub NewGame()
        ' Order matters: dealing indexes into Depots, and drawing needs the dealt cards.
        FillDepots()
        DispathCards()
        InitialDraw()
    End Sub

    ''' <summary>
    ''' Builds 17 depots in the 1-based Depots collection, where indices 1 to 13 are the pyramid of
    ''' play depots and 14 to 17 are the outcome depots that AutoMove and WinCheck address by
    ''' number.
    ''' </summary>
    Private Sub FillDepots()
        Dim I As Integer
        Dim wDepot As New ClassDepot
        Dim x As Integer
        Dim y As Integer

        ' Rows hold 1, 3, 4 and 5 depots: index 0 starts the top row at (105,52), and indices 1, 4
        ' and 8 start new rows 47 pixels lower, each further left; for example index 4 gives
        ' (37,146), and indices 5 to 7 follow at x 82, 127 and 172.
        For I = 0 To 12
            Select Case I
                Case 0
                    x = 105
                    y = 52
                Case 1
                    x = 60
                    y += 47
                Case 4
                    x = 37
                    y += 47
                Case 8
                    x = 15
                    y += 47
            End Select

            Dim wLeftTop As New Point(x, y)
            ' Every depot is 25 wide and 35 high, the same card size that PaintCard and
            ' DetermineMousePosition work from.
            wDepot = New ClassDepot(wLeftTop, 25, 35)
            Depots.Add(wDepot)
            ' Depots are 45 pixels apart, which leaves a 20-pixel gap between neighbours.
            x += 45
        Next

        ' The four outcome depots form a row at y = 5, starting at x = 37, above the pyramid.
        x = 37
        y = 5

        'Outcome Depots 
        For I = 0 To 3
            Dim wLeftTop As New Point(x, y)
            wDepot = New ClassDepot(wLeftTop, 25, 35)
            Depots.Add(wDepot)
            x += 45
        Next
    End Sub

    Private Sub DispathCards()
        ' Seeds Rnd from the system timer, so each game deals differently.
        Randomize()

        Dim I As Integer
        Dim c As ClassCard
        Dim index As Integer

        ' Bounds of 0 to 52; only slots 1 to 52 are used, so shuffled positions line up with the
        ' 1-based Collection.
        Dim wCards(52) As ClassCard
        Dim wDepot As ClassDepot

        'fill with 2nd Collection
        For Each c In Cards
            index += 1
            Do
                ' Int(52 * Rnd() + 1) gives 1 to 52, and drawing again until it hits an empty slot
                ' places each card at a distinct random position.
                I = Int(52 * Rnd() + 1)
            Loop Until wCards(I) Is Nothing
            wCards(I) = c
            Cards.Remove(index)
            index -= 1
        Next

        'fill remaining cards bins
        For I = 1 To 52
            Cards.Add(wCards(I))
        Next

        For Each c In Cards
            Do
                ' Picks a random play depot from 1 to 13 and draws again while that depot already
                ' holds 4 cards; 13 depots times 4 cards is 52, so every card finds a place.
                I = Int(13 * Rnd() + 1)
                wDepot = Depots.Item(I)
            Loop While wDepot.Cards.Count = 4
            wDepot.Cards.Add(c)
        Next

        index = 1
        For Each c In Cards
            Cards.Remove(index)
        Next

    End Sub

    ''' <summary>
    ''' Repaints the whole buffer from scratch: a green background, then every depot as a diagonal
    ''' stack of its cards, with only the top card face up.
    ''' </summary>
    Private Sub InitialDraw()

        Dim c As ClassCard
        Dim I As Integer
        Dim wCard As ClassCard
        Dim wDepot As ClassDepot
        Try
            Dim blank As Bitmap
            Dim xInner As Integer
            Dim yInner As Integer
            Dim wGraphics As System.Drawing.Graphics

            wGraphics = Graphics.FromImage(_RectAll)

            'Clean the RectAll bin
            wGraphics.FillRectangle(New SolidBrush(Color.Green), New Rectangle(0, 0, Width, Height))
            For Each wDepot In Depots
                ' Only depots with exactly four cards are drawn as stacks; all others, including
                ' the empty outcome depots, are drawn as a silver outline with no card face.
                If wDepot.Cards.Count = 4 Then
                    I = 0
                    xInner = 0
                    yInner = 0
                    For Each c In wDepot.Cards
                        I += 1
                        ' Reads by index rather than through c; both walk the depot in the same
                        ' order, from bottom card to top.
                        wCard = wDepot.Cards.Item(I)
                        If I = wDepot.Cards.Count Then
                            'Last card will always be face-up.
                            wCard.Status = ClassCard.State.Opened
                            Me.PaintCard(New SolidBrush(Color.White), OpenedPen, New Point(wDepot.LeftTop.X + xInner, wDepot.LeftTop.Y + yInner), wDepot.Height, wDepot.Width, wCard.Suit.Icon, wCard.Suit.Icon_r, wCard.Name, New SolidBrush(wCard.Suit.Color), wCard.Status, False, wCard.Pic, wCard.Pic_r)
                        Else
                            Me.PaintCard(New SolidBrush(Color.White), ClosedPen, New Point(wDepot.LeftTop.X + xInner, wDepot.LeftTop.Y + yInner), wDepot.Height, wDepot.Width, wCard.Suit.Icon, wCard.Suit.Icon_r, wCard.Name, New SolidBrush(wCard.Suit.Color), wCard.Status, False, wCard.Pic, wCard.Pic_r)
                        End If
                        ' Each card below the top moves one pixel right and down, so four cards
                        ' sit at offsets 0 to 3; ChangingStatus and DetermineMousePosition expect
                        ' this same offset.
                        xInner += 1
                        yInner = xInner
                    Next
                Else
                    Me.PaintCard(New SolidBrush(Color.Green), New Pen(Color.Silver), wDepot.LeftTop, wDepot.Height, wDepot.Width, blank, blank, "", New SolidBrush(Color.Green), ClassCard.State.Closed, True, blank, blank)
                End If
            Next
            wGraphics.Dispose()
        Catch ex As Exception
            MessageBox.Show("InitialDraw - " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Draws one full-size card at Position: a 28-point outline with rounded corners, filled with
    ''' wBrush and traced with wPen, then the face images for a face-up card, or a single image for
    ''' a face-down one; wName and wForeBrush are not used.
    ''' </summary>
    Private Sub PaintCard(ByVal wBrush As SolidBrush, ByVal wPen As Pen, ByVal Position As Point, ByVal wHeight As Integer, ByVal wWidth As Integer, ByVal wIcon As Bitmap, ByVal wIcon_r As Bitmap, ByVal wName As String, ByVal wForeBrush As SolidBrush, ByVal wStatus As ClassCard.State, ByVal Empty As Boolean, ByVal wPic As Bitmap, ByVal wPic_r As Bitmap)

        Dim wGraphics As System.Drawing.Graphics
        ' Gets its own Graphics on the shared buffer, which the Finally block releases even when
        ' drawing fails.
        wGraphics = Graphics.FromImage(_RectAll)

        Dim h As Integer = wHeight
        Dim w As Integer = wWidth
        Dim x As Integer = Position.X
        Dim y As Integer = Position.Y

        Try
            Dim FillCard() As Point
            Dim pt_1 As Point = New Point(x + 0, y + 4)
            Dim pt_2 As Point = New Point(x + 0, y + h - 5)
            ' Point takes Integer values, so the fractional offsets are rounded; with x = 10, x +
            ' 0.1 becomes 10 and x + 0.8 becomes 11, which gives the corners their slight curve.
            Dim pt_3 As Point = New Point(x + 0.1, y + h - 4)
            Dim pt_4 As Point = New Point(x + 0.25, y + h - 3)
            Dim pt_5 As Point = New Point(x + 0.8, y + h - 1.8)
            Dim pt_6 As Point = New Point(x + 2, y + h - 1.25)
            Dim pt_7 As Point = New Point(x + 3, y + h - 1.1)
            Dim pt_8 As Point = New Point(x + 4, y + h - 1)
            Dim pt_9 As Point = New Point(x + w - 5, y + h - 1)
            Dim pt_10 As Point = New Point(x + w - 4, y + h - 1.1)
            Dim pt_11 As Point = New Point(x + w - 3, y + h - 1.25)
            Dim pt_12 As Point = New Point(x + w - 1.8, y + h - 1.8)
            Dim pt_13 As Point = New Point(x + w - 1.25, y + h - 3)
            Dim pt_14 As Point = New Point(x + w - 1.1, y + h - 4)
            Dim pt_15 As Point = New Point(x + w - 1, y + h - 5)
            Dim pt_16 As Point = New Point(x + w - 1, y + 4)
            Dim pt_17 As Point = New Point(x + w - 1.1, y + 3)
            Dim pt_18 As Point = New Point(x + w - 1.25, y + 2)
            Dim pt_19 As Point = New Point(x + w - 1.8, y + 0.8)
            Dim pt_20 As Point = New Point(x + w - 3, y + 0.25)
            Dim pt_21 As Point = New Point(x + w - 4, y + 0.1)
            Dim pt_22 As Point = New Point(x + w - 5, y + 0)
            Dim pt_23 As Point = New Point(x + 4, y + 0)
            Dim pt_24 As Point = New Point(x + 3, y + 0.25)
            Dim pt_25 As Point = New Point(x + 2, y + 0.1)
            Dim pt_26 As Point = New Point(x + 0.8, y + 0.8)
            Dim pt_27 As Point = New Point(x + 0.25, y + 2)
            Dim pt_28 As Point = New Point(x + 0.1, y + 3)

            ' The order is pt_1, then pt_28 down to pt_2, which runs the outline round the card
            ' without crossing itself.
            FillCard = New Point(27) {pt_1, pt_28, pt_27, pt_26, pt_25, pt_24, pt_23, pt_22, pt_21, pt_20, pt_19, pt_18, pt_17, pt_16, pt_15, pt_14, pt_13, pt_12, pt_11, pt_10, pt_9, pt_8, pt_7, pt_6, pt_5, pt_4, pt_3, pt_2}

            wGraphics.FillPolygon(wBrush, FillCard)
            ' The border is traced over the fill, so the pen colour alone marks a card as closed,
            ' opened or active.
            wGraphics.DrawPolygon(wPen, FillCard)

            ' Empty is True only for placeholder depots, which get the outline and no images.
            If Not Empty Then
                If wStatus = ClassCard.State.Opened Then
                    Me.imAttr = New Drawing.Imaging.ImageAttributes
                    ' The colour of the icon's top-left pixel is keyed out, so that background
                    ' colour turns transparent in all four images drawn next.
                    Me.imAttr.SetColorKey(wIcon.GetPixel(0, 0), wIcon.GetPixel(0, 0))
                    ' On a 25 by 35 card, the upright suit icon goes top right at (13,2), its
                    ' reversed copy bottom left at (3,23), the card picture top left and its
                    ' reversed picture bottom right, each 10 by 10.
                    wGraphics.DrawImage(wIcon, New Rectangle(x + 13, y + 2, 10, 10), 0, 0, 10, 10, GraphicsUnit.Pixel, imAttr)
                    wGraphics.DrawImage(wIcon_r, New Rectangle(x + 3, y + 23, 10, 10), 0, 0, 10, 10, GraphicsUnit.Pixel, imAttr)
                    wGraphics.DrawImage(wPic, New Rectangle(x + 1, y + 2, 10, 10), 0, 0, 10, 10, GraphicsUnit.Pixel, imAttr)
                    wGraphics.DrawImage(wPic_r, New Rectangle(x + 14, y + 23, 10, 10), 0, 0, 10, 10, GraphicsUnit.Pixel, imAttr)
                Else ' this is spare card till i draw it
                    Me.imAttr = New Drawing.Imaging.ImageAttributes
                    Me.imAttr.SetColorKey(wIcon.GetPixel(0, 0), wIcon.GetPixel(0, 0))
                    ' A face-down card shows the top-left 21 by 31 pixels of wIcon inside a
                    ' 2-pixel margin.
                    wGraphics.DrawImage(wIcon, New Rectangle(x + 2, y + 2, 21, 31), 0, 0, 21, 31, GraphicsUnit.Pixel, imAttr)
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("PaintCard - " & ex.Message)
        Finally
            wGraphics.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Same rounded outline as PaintCard, sized for the 20 by 27 cards of the bottom pane; a
    ''' face-up card gets a 10 by 10 suit icon at (6,9) and its name in 7-point Tahoma at the top
    ''' left.
    ''' </summary>
    Private Sub PaintSmallCard(ByVal wBrush As SolidBrush, ByVal wPen As Pen, ByVal Position As Point, ByVal wHeight As Integer, ByVal wWidth As Integer, ByVal wIcon As Bitmap, ByVal wName As String, ByVal wForeBrush As SolidBrush, ByVal wStatus As ClassCard.State)

        Dim wGraphics As System.Drawing.Graphics
        wGraphics = Graphics.FromImage(_RectAll)

        Dim h As Integer = wHeight
        Dim w As Integer = wWidth
        Dim x As Integer = Position.X
        Dim y As Integer = Position.Y

        Try
            Dim FillCard() As Point
            Dim pt_1 As Point = New Point(x + 0, y + 4)
            Dim pt_2 As Point = New Point(x + 0, y + h - 5)
            Dim pt_3 As Point = New Point(x + 0.1, y + h - 4)
            Dim pt_4 As Point = New Point(x + 0.25, y + h - 3)
            Dim pt_5 As Point = New Point(x + 0.8, y + h - 1.8)
            Dim pt_6 As Point = New Point(x + 2, y + h - 1.25)
            Dim pt_7 As Point = New Point(x + 3, y + h - 1.1)
            Dim pt_8 As Point = New Point(x + 4, y + h - 1)
            Dim pt_9 As Point = New Point(x + w - 5, y + h - 1)
            Dim pt_10 As Point = New Point(x + w - 4, y + h - 1.1)
            Dim pt_11 As Point = New Point(x + w - 3, y + h - 1.25)
            Dim pt_12 As Point = New Point(x + w - 1.8, y + h - 1.8)
            Dim pt_13 As Point = New Point(x + w - 1.25, y + h - 3)
            Dim pt_14 As Point = New Point(x + w - 1.1, y + h - 4)
            Dim pt_15 As Point = New Point(x + w - 1, y + h - 5)
            Dim pt_16 As Point = New Point(x + w - 1, y + 4)
            Dim pt_17 As Point = New Point(x + w - 1.1, y + 3)
            Dim pt_18 As Point = New Point(x + w - 1.25, y + 2)
            Dim pt_19 As Point = New Point(x + w - 1.8, y + 0.8)
            Dim pt_20 As Point = New Point(x + w - 3, y + 0.25)
            Dim pt_21 As Point = New Point(x + w - 4, y + 0.1)
            Dim pt_22 As Point = New Point(x + w - 5, y + 0)
            Dim pt_23 As Point = New Point(x + 4, y + 0)
            Dim pt_24 As Point = New Point(x + 3, y + 0.25)
            Dim pt_25 As Point = New Point(x + 2, y + 0.1)
            Dim pt_26 As Point = New Point(x + 0.8, y + 0.8)
            Dim pt_27 As Point = New Point(x + 0.25, y + 2)
            Dim pt_28 As Point = New Point(x + 0.1, y + 3)

            FillCard = New Point(27) {pt_1, pt_28, pt_27, pt_26, pt_25, pt_24, pt_23, pt_22, pt_21, pt_20, pt_19, pt_18, pt_17, pt_16, pt_15, pt_14, pt_13, pt_12, pt_11, pt_10, pt_9, pt_8, pt_7, pt_6, pt_5, pt_4, pt_3, pt_2}

            wGraphics.FillPolygon(wBrush, FillCard)
            wGraphics.DrawPolygon(wPen, FillCard)

            If wStatus = ClassCard.State.Opened Then
                Me.imAttr = New Drawing.Imaging.ImageAttributes
                Me.imAttr.SetColorKey(wIcon.GetPixel(0, 0), wIcon.GetPixel(0, 0))
                wGraphics.DrawImage(wIcon, New Rectangle(x + 6, y + 9, 10, 10), 0, 0, 10, 10, GraphicsUnit.Pixel, imAttr)
                wGraphics.DrawString(wName, New Font("Tahoma", 7, FontStyle.Regular), wForeBrush, x + 3, y)
            End If
        Catch ex As Exception
            MessageBox.Show("PaintSmallCard - " & ex.Message)
        Finally
            wGraphics.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Copies the whole buffer onto the given Graphics at (Left, Top); nothing reaches the screen
    ''' until a caller does this.
    ''' </summary>
    Public Sub Refresh(ByVal wGraphics As Graphics)
        Try
            wGraphics.DrawImage(_RectAll, Me.Left, Me.Top)
        Catch ex As Exception
            MessageBox.Show("Refresh - " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Handles one click in game coordinates; wTime is not read, since the timing uses Now.
    ''' </summary>
    Public Sub ChangingStatus(ByVal xPoint As Integer, ByVal yPoint As Integer, ByVal wTime As DateTime)
        Dim insideBrush As SolidBrush = New SolidBrush(Color.White)
        Dim c, wCard As ClassCard
        Dim wDepot As ClassDepot
        Dim wPen As Pen
        Dim pos As Integer 'position
        Dim I As Integer
        Dim indSrcPos As Integer = -1 'Index of the recent Active Depot
        Dim x As Integer
        Dim y As Integer

        ' Returns a 1-based depot index, or -1 when the click misses every depot, and such a click
        ' may still fall in the bottom pane.
        pos = DetermineMousePosition(xPoint, yPoint)

        ' Works on the pane: first it clears any highlighted small card, then it highlights
        ' whichever small card was clicked.
        If pos = -1 Then
            'Draw or Erase Pane
            If MyPane Is Nothing Then Exit Sub
            x = 3
            ' Small cards sit 2 pixels below the top of the 30-pixel pane, starting at x = 3 and
            ' every 21 pixels; a click at x = 50 misses the card at 3 to 22 and the one at 24 to
            ' 43 and hits the third, at 45 to 64.
            y = Height - 30 + 2
            For Each c In MyPane.Cards
                If c.SubStatus = ClassCard.SubState.Active Then
                    c.SubStatus = ClassCard.SubState.NotActive
                    Me.PaintSmallCard(New SolidBrush(Color.White), OpenedPen, New Point(x, y), 27, 20, c.Suit.SmallIcon, c.Name, New SolidBrush(c.Suit.Color), ClassCard.State.Opened)
                End If
                x += 21
            Next

            x = 3
            y = Height - 30 + 2
            For Each c In MyPane.Cards
                Dim rect As Rectangle = New Rectangle(x, y, 20, 27)

                Select Case True
                    Case rect.Contains(xPoint, yPoint)
                        c.SubStatus = ClassCard.SubState.Active
                        Me.PaintSmallCard(New SolidBrush(Color.White), ActivePen, New Point(x, y), 27, 20, c.Suit.SmallIcon, c.Name, New SolidBrush(c.Suit.Color), ClassCard.State.Opened)
                    Case Else
                        'Do Nothing
                End Select
                x += 21
            Next
        Else
            ' Finds which depot holds the card marked Active, which is the source of a move; while
            ' no pane object exists, indSrcPos stays -1.
            If Not MyPane Is Nothing Then
                For Each wDepot In Depots
                    I += 1
                    ' A count of zero converts to False, so empty depots are skipped.
                    If wDepot.Cards.Count Then
                        For Each c In wDepot.Cards
                            If c.SubStatus = ClassCard.SubState.Active Then
                                ' When more than one card is Active, the last depot in collection
                                ' order wins.
                                indSrcPos = I  'Built depot in activation
                            End If
                        Next
                    End If
                Next
            End If

            'Checking for Double click
            If PrevClick.AddMilliseconds(Interval) >= Now And indSrcPos = pos And Not DoubleClick Then
                ' Tries to send the top card to an outcome depot, then closes the pane whether or
                ' not the move happened.
                AutoMove(pos)
                PrevClick = Now
                hidePane()
                DoubleClick = True
            Else
                DoubleClick = False
                PrevClick = Now

                'Collect the destination depot
                Try
                    If pos <= 0 And pos < 18 Then Exit Sub
                    wDepot = Depots.Item(pos)
                Catch ex As Exception
                    MessageBox.Show("ChangingStatus - sector 1" & ex.Message)
                End Try

                ' A card is selected in another depot, so this click is taken as the move's
                ' destination.
                If indSrcPos <> -1 And indSrcPos <> pos Then
                    'Moving card
                    If Not (MovingCard(indSrcPos, pos)) Then
                        MessageBox.Show("That move is not allowed.", "Spanish Castles", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                    End If
                    Try
                        hidePane()
                    Catch ex As Exception
                        MessageBox.Show("ChangingStatus - sector 2.2" & ex.Message)
                    End Try
                Else
                    ' mouse down - show the card on click position (showing card - middle panel)
                    Try
                        ' Outcome depots, indices 14 to 17, cannot be clicked to select; only play
                        ' depots with cards reach the toggle below.
                        If wDepot.Cards.Count = 0 Or pos > 13 Then Exit Sub
                        c = wDepot.Cards.Item(wDepot.Cards.Count)
                    Catch ex As Exception
                        MessageBox.Show("ChangingStatus - sector 3" & ex.Message)
                    End Try
                    ' Clicking a face-up top card toggles its selection and opens or closes the
                    ' pane to match; a face-down top card is only turned face up.
                    If c.Status = ClassCard.State.Opened Then
                        If c.SubStatus = ClassCard.SubState.Active Then
                            c.SubStatus = ClassCard.SubState.NotActive
                            wPen = OpenedPen
                            hidePane()
                        Else
                            c.SubStatus = ClassCard.SubState.Active
                            wPen = ActivePen
                            showPane(pos)
                        End If
                    Else
                        c.Status = ClassCard.State.Opened
                        c.SubStatus = ClassCard.SubState.NotActive
                        wPen = OpenedPen
                    End If
                    'Draw
                    x = -1

                    Try
                        For Each wCard In wDepot.Cards
                            ' Only face-up cards are repainted, with the pen chosen above;
                            ' face-down cards keep their offset but are not redrawn.
                            If wCard.Status = ClassCard.State.Closed Then
                                x += 1
                            Else
                                x += 1
                                y = x
                                Me.PaintCard(insideBrush, wPen, New Point(wDepot.LeftTop.X + x, wDepot.LeftTop.Y + y), wDepot.Height, wDepot.Width, wCard.Suit.Icon, wCard.Suit.Icon_r, wCard.Name, New SolidBrush(wCard.Suit.Color), wCard.Status, False, wCard.Pic, wCard.Pic_r)
                            End If
                        Next
                    Catch ex As Exception
                        MessageBox.Show("ChangingStatus - sector 5" & ex.Message)
                    End Try
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the pane as a new ClassDepot over the bottom 30 rows and fills it with copies of
    ''' the given depot's face-up cards, so selecting in the pane never changes the cards in the
    ''' depot.
    ''' </summary>
    Private Sub showPane(ByVal Depot As Integer)

        Dim wGraphics As System.Drawing.Graphics
        Dim wCard, w2SCard As ClassCard
        Dim wDepot As ClassDepot
        Dim x As Integer
        Dim y As Integer

        Try
            wGraphics = Graphics.FromImage(_RectAll)
            MyPane = New ClassDepot(New Point(0, Height - 30), Width, 30)

            wGraphics.FillRectangle(New SolidBrush(Color.Gray), MyPane.LeftTop.X, MyPane.LeftTop.Y, MyPane.Width, MyPane.Height)

            ' Shrinking by one pixel keeps the border inside the pane, because DrawRectangle
            ' covers width + 1 by height + 1 pixels.
            MyPane.Width -= 1
            MyPane.Height -= 1

            wGraphics.DrawRectangle(New Pen(Color.Silver), MyPane.LeftTop.X, MyPane.LeftTop.Y, MyPane.Width, MyPane.Height)

            wDepot = Depots.Item(Depot)
            For Each wCard In wDepot.Cards
                If wCard.Status = ClassCard.State.Opened Then
                    ' A new ClassCard per face-up card, starting NotActive, so highlighting in the
                    ' pane starts from nothing selected.
                    w2SCard = New ClassCard(wCard.Grade, wCard.Name, wCard.Suit, wCard.Pic, wCard.Pic_r)
                    w2SCard.Status = ClassCard.State.Opened
                    w2SCard.SubStatus = ClassCard.SubState.NotActive
                    MyPane.Cards.Add(w2SCard)
                End If
            Next
            x = 3
            y = MyPane.LeftTop.Y + 2

            ' Small cards are 20 wide and 21 apart, the same grid that ChangingStatus uses for hit
            ' testing in the pane.
            For Each wCard In MyPane.Cards
                Me.PaintSmallCard(New SolidBrush(Color.White), New Pen(Color.Black), New Point(x, y), 27, 20, wCard.Suit.SmallIcon, wCard.Name, New SolidBrush(wCard.Suit.Color), ClassCard.State.Opened)
                x += 21
            Next
            wGraphics.Dispose()

        Catch ex As Exception
            MessageBox.Show("showPane - " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Empties the pane's card list and paints its strip back to the table colour; MyPane itself
    ''' stays set, so later pane clicks find no cards.
    ''' </summary>
    Private Sub hidePane()
        Dim wGraphics As System.Drawing.Graphics
        Dim rectPane As New Rectangle(0, Height - 30, Width, 30)
        Dim c As ClassCard
        Try

            For Each c In MyPane.Cards
                ' Always removes item 1, the current first entry of the 1-based Collection.
                MyPane.Cards.Remove(1)
            Next

            wGraphics = Graphics.FromImage(_RectAll)
            wGraphics.FillRectangle(New SolidBrush(Color.Green), rectPane)
            wGraphics.Dispose()
            ' Clears the card chosen from the pane along with the pane.
            SmCard = Nothing
        Catch ex As Exception
            MessageBox.Show("hidePane - " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the first pane card marked Active in SmCard, and leaves SmCard as it was when none
    ''' is.
    ''' </summary>
    Private Sub CardSelection()
        Dim c As ClassCard
        Try
            For Each c In MyPane.Cards
                If c.SubStatus = ClassCard.SubState.Active Then
                    SmCard = c
                    Exit For
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("CardSelection - " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the depots in collection order and returns the 1-based index of the first one whose
    ''' area holds the point, or -1.
    ''' </summary>
    Private Function DetermineMousePosition(ByVal xPoint As Integer, ByVal yPoint As Integer) As Integer

        Dim wDepot As ClassDepot
        Dim result As Integer = -1
        Dim i As Integer
        Dim wArea As Rectangle
        Try
            For Each wDepot In Depots
                i += 1
                ' The area grows by one pixel per card to cover the diagonal stack; a depot at
                ' (15,193) with 4 cards spans 29 by 39 pixels from its corner.
                wArea = New Rectangle(wDepot.LeftTop.X, wDepot.LeftTop.Y, wDepot.Width + wDepot.Cards.Count, wDepot.Height + wDepot.Cards.Count)
                Select Case True
                    Case wArea.Contains(xPoint, yPoint)
                        result = i
                        Exit For
                    Case Else
                        'Do Nothing
                End Select
            Next
        Catch ex As Exception
            MessageBox.Show("DetermineMousePosition - " & ex.Message)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' For a face-up top card, tries the outcome depots 14 to 17 in order and stops at the first
    ''' one MovingCard accepts; an empty depot or a face-down top card does nothing.
    ''' </summary>
    Private Sub AutoMove(ByVal srcDepot As Integer)
        Dim j As Integer
        Dim wDepot As ClassDepot
        Dim wCard As ClassCard

        wDepot = Depots.Item(srcDepot)
        If wDepot.Cards.Count = 0 Then Exit Sub

        wCard = wDepot.Cards.Item(wDepot.Cards.Count)
        If wCard.Status <> ClassCard.State.Opened Then Exit Sub

        For j = 14 To 17
            If MovingCard(srcDepot, j) Then Exit For
        Next
    End Sub

    ''' <summary>
    ''' Counts the cards in the four outcome depots; when all 52 are there, it plays the bugle sound
    ''' if General.Sound is on, sets GameEnd and draws the winner banner into the buffer.
    ''' </summary>
    Private Sub WinCheck()
        Dim i As Integer
        Dim wDepot As ClassDepot
        Dim SumCard As Integer

        For i = 14 To 17
            wDepot = Depots.Item(i)
            SumCard += wDepot.Cards.Count
        Next

        If SumCard = 52 Then
            Dim wGraphics As System.Drawing.Graphics
            If General.Sound Then
                Dim wSound As New ClassSound(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("spanishcastles.bugle2.wav"))
                wSound.Play()
            End If
            Me.GameEnd = True
            wGraphics = Graphics.FromImage(_RectAll)
            Me.imAttr = New Drawing.Imaging.ImageAttributes
            ' The banner's top-left pixel colour is made transparent, the same way card icons are
            ' keyed in PaintCard.
            Me.imAttr.SetColorKey(winner.GetPixel(0, 0), winner.GetPixel(0, 0))
            wGraphics.DrawImage(winner, New Rectangle(20, 100, 200, 40), 0, 0, 200, 40, GraphicsUnit.Pixel, imAttr)

            Me.Refresh(wGraphics)
            wGraphics.Dispose()
        End If

    End Sub


End Class
