Partial Public Class ClassGame

    ''' <summary>
    ''' Moves cards from depot srcDepot to depot dstDepot by the rules. A card highlighted in the
    ''' pane moves with every card above it; without one, the top card moves alone. A move the
    ''' rules refuse changes nothing and returns False.
    ''' </summary>
    Private Function MovingCard(ByVal srcDepot As Integer, ByVal dstDepot As Integer) As Boolean
        Dim wSrc As ClassDepot = Depots.Item(srcDepot)
        Dim wDst As ClassDepot = Depots.Item(dstDepot)
        Dim c, wTop As ClassCard
        Dim I As Integer
        Dim first As Integer

        If wSrc.Cards.Count = 0 Then Return False
        first = wSrc.Cards.Count
        CardSelection()
        If Not SmCard Is Nothing Then
            ' The pane holds copies, so the card is found again by grade and suit.
            first = 0
            For I = 1 To wSrc.Cards.Count
                c = wSrc.Cards.Item(I)
                If c.Status = ClassCard.State.Opened And c.Grade = SmCard.Grade And c.Suit Is SmCard.Suit Then first = I
            Next
            If first = 0 Then Return False
        End If
        c = wSrc.Cards.Item(first)

        If dstDepot > 13 Then
            ' A foundation takes one card: an Ace when empty, then the next grade of its suit.
            If first <> wSrc.Cards.Count Then Return False
            If wDst.Cards.Count = 0 Then
                If c.Grade <> 1 Then Return False
            Else
                wTop = wDst.Cards.Item(wDst.Cards.Count)
                If Not (wTop.Suit Is c.Suit) Or c.Grade <> wTop.Grade + 1 Then Return False
            End If
        ElseIf wDst.Cards.Count > 0 Then
            ' A pile takes a card one grade below its face-up top card, of the other colour.
            wTop = wDst.Cards.Item(wDst.Cards.Count)
            If wTop.Status <> ClassCard.State.Opened Or c.Grade <> wTop.Grade - 1 Or c.Suit.Coloris = wTop.Suit.Coloris Then Return False
        End If

        Do While wSrc.Cards.Count >= first
            c = wSrc.Cards.Item(first)
            c.SubStatus = ClassCard.SubState.NotActive
            wSrc.Cards.Remove(first)
            wDst.Cards.Add(c)
        Loop
        RedrawDepots()
        WinCheck()
        Return True
    End Function

    ''' <summary>
    ''' Draws the whole board again from the depots, each card 1 pixel right and down from the one
    ''' under it, as InitialDraw lays them.
    ''' </summary>
    Private Sub RedrawDepots()
        Dim wDepot As ClassDepot
        Dim wCard As ClassCard
        Dim wPen As Pen
        Dim I As Integer
        Try
            Dim wGraphics As System.Drawing.Graphics = Graphics.FromImage(_RectAll)

            wGraphics.FillRectangle(New SolidBrush(Color.Green), New Rectangle(0, 0, Width, Height))
            wGraphics.Dispose()
            For Each wDepot In Depots
                If wDepot.Cards.Count = 0 Then
                    Me.PaintCard(New SolidBrush(Color.Green), New Pen(Color.Silver), wDepot.LeftTop, wDepot.Height, wDepot.Width, Nothing, Nothing, "", New SolidBrush(Color.Green), ClassCard.State.Closed, True, Nothing, Nothing)
                End If
                I = 0
                For Each wCard In wDepot.Cards
                    If wCard.Status = ClassCard.State.Opened Then
                        wPen = OpenedPen
                    Else
                        wPen = ClosedPen
                    End If
                    Me.PaintCard(New SolidBrush(Color.White), wPen, New Point(wDepot.LeftTop.X + I, wDepot.LeftTop.Y + I), wDepot.Height, wDepot.Width, wCard.Suit.Icon, wCard.Suit.Icon_r, wCard.Name, New SolidBrush(wCard.Suit.Color), wCard.Status, False, wCard.Pic, wCard.Pic_r)
                    I += 1
                Next
            Next
        Catch ex As Exception
            MessageBox.Show("RedrawDepots - " & ex.Message)
        End Try
    End Sub

End Class
