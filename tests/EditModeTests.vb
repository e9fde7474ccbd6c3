''' <summary>
''' Edit mode: a position set up freely, checked, and its next move saved as a CSA record.
''' </summary>
Public Class EditModeTests
    ''' <summary>
    ''' The Te is built unpromoted and applied with Edit; the same Kyokumen is returned so steps can
    ''' be chained.
    ''' </summary>
    Private Shared Function Place(k As Kyokumen, from As KomaLocation, [to] As KomaLocation, komaValue As Byte) As Kyokumen
        k.Edit(New Te(from, [to], komaValue, False))
        Return k
    End Function

    <Fact>
    Public Sub PositionSetUpIsSavedWithItsNextMove()
        ' Tsume leaves only gote's king on the board, so the pawn and the gold come from the piece
        ' box.
        Dim k As New Kyokumen(New Haichi.Tsume())
        Place(k, KomaLocation.KomaBako, Loc(5, 3), Koma.SENTE_FU)
        ' Moving to Mochigoma with a sente value puts the gold into sente's hand.
        Place(k, KomaLocation.KomaBako, KomaLocation.Mochigoma, Koma.SENTE_KIN)
        ' These are the two position checks edit mode applies: a side holding both kings, and two
        ' unpromoted pawns of one side in one column.
        Assert.False(KyokumenUtil.IsOuGyokuInSamePlayer(k) OrElse KyokumenUtil.IsNifu(k))
        Dim kifu As New Kifu()
        kifu.InitializeBoard(k)
        ' A drop of the gold to 5-2, just below gote's king on 5-1.
        Dim te As New Te(KomaLocation.Mochigoma, Loc(5, 2), Koma.SENTE_KIN, False)
        Assert.True(KomaMoveValidater.GetInstance().IsValidate(k, te))
        ' Drops are written with 打 and no origin; passing Nothing as the previous move rules out
        ' the 同 form.
        Assert.Equal("５二金打", KifKifuUtil.GetInstance().MoveToString(te, Nothing))
        kifu.AddMove(te, 0)

        ' The saved record must read back with the same starting position and move.
        Dim saved = ReadCsa(New CSAKifuWriter().MakeKifuCSAString(kifu))
        Assert.True(saved.KyokumenList(0).Equals(k))
        Assert.True(saved.MoveList(0).Equals(te))
    End Sub

    <Fact>
    Public Sub KingsOfOneSideAreFound()
        ' Hirate has one king per side, so it is not flagged.
        Assert.False(KyokumenUtil.IsOuGyokuInSamePlayer(New Kyokumen()))
        Assert.True(KyokumenUtil.IsOuGyokuInSamePlayer(Position("P+59OU51OU")))
        Assert.True(KyokumenUtil.IsOuGyokuInSamePlayer(Position("P-59OU51OU")))
        Assert.False(KyokumenUtil.IsOuGyokuInSamePlayer(Position("P+59OU", "P-51OU")))
    End Sub

    <Fact>
    Public Sub TwoPawnsOfOneSideInAColumnAreNifu()
        Assert.False(KyokumenUtil.IsNifu(New Kyokumen()))
        Assert.True(KyokumenUtil.IsNifu(Position("P+57FU53FU")))
        Assert.True(KyokumenUtil.IsNifu(Position("P-13FU17FU")))
        ' A tokin is not a pawn, and pawns of different sides never form nifu.
        Assert.False(KyokumenUtil.IsNifu(Position("P+57FU53TO")))
        Assert.False(KyokumenUtil.IsNifu(Position("P+57FU", "P-53FU")))
    End Sub

    <Fact>
    Public Sub PiecesMoveBetweenBoardHandsAndPieceBox()
        Dim k As New Kyokumen(New Haichi.Tsume())
        ' All 18 pawns start in Tsume's piece box.
        Assert.Equal(18, k.KomabakoCounts()(Koma.C_FU))
        Place(k, KomaLocation.KomaBako, Loc(5, 5), Koma.SENTE_GIN)
        ' The destination hand is chosen by the value given: GOTE_GIN sends the board piece to
        ' gote's hand.
        Place(k, Loc(5, 5), KomaLocation.Mochigoma, Koma.GOTE_GIN)
        Assert.Equal(1, k.GoteHand(Koma.C_GIN))
        ' Hand-to-hand with a sente value moves the silver from gote's hand to sente's.
        Place(k, KomaLocation.Mochigoma, KomaLocation.Mochigoma, Koma.SENTE_GIN)
        Assert.Equal(0, k.GoteHand(Koma.C_GIN))
        ' The default indexer reads sente's hand count.
        Assert.Equal(1, k(Koma.C_GIN))
        ' Four silvers in all: one in sente's hand, three in the box.
        Assert.Equal(3, k.KomabakoCounts()(Koma.C_GIN))
        Place(k, KomaLocation.Mochigoma, KomaLocation.KomaBako, Koma.SENTE_GIN)
        Assert.Equal(0, k(Koma.C_GIN))
        Assert.Equal(4, k.KomabakoCounts()(Koma.C_GIN))
        ' A piece taken on the board goes to the hand of the side that moved.
        Place(k, KomaLocation.KomaBako, Loc(5, 2), Koma.GOTE_HISYA)
        Place(k, KomaLocation.KomaBako, Loc(5, 5), Koma.SENTE_HISYA)
        ' Sente's rook takes gote's rook on 5-2; with one rook on the board and one in hand, the
        ' box holds none.
        Place(k, Loc(5, 5), Loc(5, 2), Koma.SENTE_HISYA)
        Assert.Equal(1, k(Koma.C_HISYA))
        Assert.Equal(0, k.KomabakoCounts()(Koma.C_HISYA))
        Assert.Equal(Koma.SENTE_HISYA, k.GetMasu(5, 2).Value)
        Assert.True(k.GetMasu(5, 5).IsEmpty())
        ' Tsume's king is gote's OU, so sente's GYOKU stays in the box.
        Assert.Equal(0, k.KomabakoCounts()(Koma.C_OU))
        Assert.Equal(1, k.KomabakoCounts()(Koma.C_GYOKU))
    End Sub

    ''' <summary>
    ''' The board control as 初期画面編集 uses it: no Editing handler, so every drag is a free edit.
    ''' </summary>
    Private Class MouseViewer
        Inherits Global.ShogiNextMove.Control.Board.BoardViewer

        ''' <summary>
        ''' Simulates a left-button press at one point and a release at another through the
        ''' protected mouse handlers.
        ''' </summary>
        Public Sub Drag(from As Drawing.Point, [to] As Drawing.Point)
            OnMouseDown(New Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 1, from.X, from.Y, 0))
            OnMouseUp(New Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 1, [to].X, [to].Y, 0))
        End Sub
    End Class

    <Fact>
    Public Sub PieceDroppedOnTheBoardBorderGoesToTheSquareBeside()
        ' Initialize, the position and a first draw are set before GetMasuRect is used, so square
        ' rectangles match the 585x546 size.
        Dim viewer As New MouseViewer() With {.Size = New Drawing.Size(585, 546)}
        viewer.Initialize()
        viewer.kyokumen = Position("P+55FU")
        viewer.DrawCurrentBitmap()
        ' A point 20 pixels inside a square's top-left corner, taken as inside that square.
        Dim center = Function(col As Integer, row As Integer) New Drawing.Point(viewer.GetMasuRect(Loc(col, row)).Left + 20, viewer.GetMasuRect(Loc(col, row)).Top + 20)
        ' Into the top border above column 6, then into the right border beside row 4.
        viewer.Drag(center(5, 5), New Drawing.Point(center(6, 1).X, viewer.GetMasuRect(Loc(6, 1)).Top - 5))
        Assert.Equal(Koma.SENTE_TOKIN, viewer.kyokumen.GetMasu(6, 1).Value)
        ' Five pixels right of square 1-4's right edge, at its middle height.
        viewer.Drag(center(6, 1), New Drawing.Point(viewer.GetMasuRect(Loc(1, 4)).Right + 5, center(1, 4).Y))
        Assert.Equal(Koma.SENTE_TOKIN, viewer.kyokumen.GetMasu(1, 4).Value)
        viewer.Dispose()
    End Sub

    <Fact>
    Public Sub ToggleFlipsThroughPromotionAndSide()
        ' A pawn cycles sente pawn, sente tokin, gote pawn, gote tokin, then back; pieces that
        ' cannot promote only change side.
        Dim fu As New Koma(Koma.SENTE_FU)
        Dim seen As New List(Of Byte)
        For i = 1 To 4
            fu.Toggle()
            seen.Add(fu.Value)
        Next
        Assert.Equal(New Byte() {Koma.SENTE_TOKIN, Koma.GOTE_FU, Koma.GOTE_TOKIN, Koma.SENTE_FU}, seen.ToArray())
        Dim gyoku As New Koma(Koma.SENTE_GYOKU)
        gyoku.Toggle()
        Assert.Equal(Koma.GOTE_GYOKU, gyoku.Value)
        Dim kin As New Koma(Koma.GOTE_KIN)
        kin.Toggle()
        Assert.Equal(Koma.SENTE_KIN, kin.Value)
    End Sub

    <Fact>
    Public Sub MovesAreWrittenInKifNotation()
        ' KIF notation puts a full-width column digit and a kanji row before the piece name, and
        ' the origin in parentheses.
        Dim util = KifKifuUtil.GetInstance()
        Dim pawn As New Te(Loc(7, 7), Loc(7, 6), Koma.SENTE_FU, False)
        Assert.Equal("７六歩(77)", util.MoveToString(pawn, Nothing))
        Dim promote As New Te(Loc(8, 8), Loc(2, 2), Koma.SENTE_KAKU, False)
        promote.Promote = True
        ' The Promote flag adds 成 while the piece stays the bishop.
        Assert.Equal("２二角成(88)", util.MoveToString(promote, Nothing))
        ' A destination equal to the previous move's gives 同 and a full-width space in place of
        ' the square.
        Assert.Equal("同　銀(31)", util.MoveToString(New Te(Loc(3, 1), Loc(2, 2), Koma.GOTE_GIN, False), promote))
        ' TORYO is written as 投了, whatever the previous move was.
        Assert.Equal("投了", util.MoveToString(New Te(NullMoveType.TORYO, Koma.SENTE), pawn))
    End Sub
End Class
