''' <summary>
''' Play mode: the move dragged on the board is checked and compared with the record's move.
''' </summary>
Public Class PlayModeTests
    ''' <summary>
    ''' What BoardViewer and frmMain do with a dragged move: forced promotion, the validator, then the
    ''' promotion choice of frmPromote. Nothing is returned for a refused move.
    ''' </summary>
    Private Function Drag(kyokumen As Kyokumen, from As KomaLocation, [to] As KomaLocation, komaValue As Byte, Optional choosePromote As Boolean = False) As Te
        Dim te As New Te(from, [to], komaValue, False)
        If te.MustPromote Then te.Promote = True
        If Not KomaMoveValidater.GetInstance().IsValidate(kyokumen, te) Then Return Nothing
        If te.CanPromote() AndAlso choosePromote Then te.Promote = True
        Return te
    End Function

    <Theory>
    <InlineData("01_move.csa", 4, 2, Koma.SENTE_KIN, False, True)>
    <InlineData("02_drop.csa", 0, 0, Koma.SENTE_KIN, False, True)>
    <InlineData("03_promote.csa", 5, 5, Koma.SENTE_HISYA, True, True)>
    <InlineData("03_promote.csa", 5, 5, Koma.SENTE_HISYA, False, False)>
    Public Sub KifuDataProblemIsAnsweredByItsMove(file As String, fromCol As Integer, fromRow As Integer, komaValue As Byte, choosePromote As Boolean, correct As Boolean)
        Dim text = System.IO.File.ReadAllText(System.IO.Path.Combine("KifuData", file), System.Text.Encoding.GetEncoding("shift_jis"))
        Dim kifu = New CSAKifuReader().ReadCSAString(text)
        Dim te = Drag(kifu.KyokumenList(0), Loc(fromCol, fromRow), Loc(5, 2), komaValue, choosePromote)

        Assert.Equal(correct, te.Equals(kifu.MoveList(0)))
        ' 解答 shows the record's next position: the board after the right answer.
        Dim answered As New Kyokumen(kifu.KyokumenList(0))
        answered.Move(te)
        Assert.Equal(correct, answered.Equals(kifu.KyokumenList(1)))
    End Sub

    <Fact>
    Public Sub ValidaterFollowsEachPiecesLines()
        Dim k = Position("P+55HI59KI33UM95KY43KE", "P-52FU13KI")
        Dim v = KomaMoveValidater.GetInstance()
        Assert.False(v.IsValidate(k, New Te(Loc(5, 5), Loc(5, 9), Koma.SENTE_HISYA, False)))   ' onto its own gold
        Assert.True(v.IsValidate(k, New Te(Loc(5, 5), Loc(5, 2), Koma.SENTE_HISYA, False)))    ' takes the pawn
        Assert.False(v.IsValidate(k, New Te(Loc(5, 5), Loc(5, 1), Koma.SENTE_HISYA, False)))   ' behind the pawn
        Assert.False(v.IsValidate(k, New Te(Loc(5, 5), Loc(4, 4), Koma.SENTE_HISYA, False)))   ' off its lines
        Assert.True(v.IsValidate(k, New Te(Loc(3, 3), Loc(3, 4), Koma.SENTE_UMA, False)))      ' a horse's one step
        Assert.False(v.IsValidate(k, New Te(Loc(3, 3), Loc(3, 5), Koma.SENTE_UMA, False)))
        ' Gote's pieces move the other way.
        Assert.True(v.IsValidate(k, New Te(Loc(1, 3), Loc(2, 4), Koma.GOTE_KIN, False)))
        Assert.False(v.IsValidate(k, New Te(Loc(1, 3), Loc(2, 2), Koma.GOTE_KIN, False)))
    End Sub

    <Fact>
    Public Sub MoveThatMustPromoteIsPromotedAndAccepted()
        Dim k = Position("P+95KY43KE")
        Dim knight = Drag(k, Loc(4, 3), Loc(3, 1), Koma.SENTE_KEI)
        Assert.Equal(Koma.SENTE_NARI_KEI, knight.Piece.Value)
        Dim lance = Drag(k, Loc(9, 5), Loc(9, 1), Koma.SENTE_KYO)
        Assert.True(lance.Promote)
        Assert.Null(Drag(k, Loc(4, 3), Loc(4, 1), Koma.SENTE_KEI))
    End Sub

    <Fact>
    Public Sub DropsKeepTheRules()
        Dim k = Position("P+55FU66TO00FU00KE00KA", "P-13FU")
        Assert.Null(Drag(k, KomaLocation.Mochigoma, Loc(5, 5), Koma.SENTE_KAKU))   ' onto a piece
        Assert.Null(Drag(k, KomaLocation.Mochigoma, Loc(5, 4), Koma.SENTE_FU))     ' 二歩
        Assert.NotNull(Drag(k, KomaLocation.Mochigoma, Loc(6, 4), Koma.SENTE_FU))  ' a tokin is no pawn
        Assert.NotNull(Drag(k, KomaLocation.Mochigoma, Loc(1, 4), Koma.SENTE_FU))  ' gote's pawn does not count
        Assert.Null(Drag(k, KomaLocation.Mochigoma, Loc(8, 1), Koma.SENTE_FU))     ' would have to promote
        Assert.Null(Drag(k, KomaLocation.Mochigoma, Loc(8, 2), Koma.SENTE_KEI))
        Assert.NotNull(Drag(k, KomaLocation.Mochigoma, Loc(1, 1), Koma.SENTE_KAKU))
    End Sub

    <Fact>
    Public Sub MovesAreEqualOnlyWithTheSamePromotion()
        Dim plain As New Te(Loc(2, 8), Loc(2, 3), Koma.SENTE_HISYA, False)
        Dim promoted As New Te(Loc(2, 8), Loc(2, 3), Koma.SENTE_HISYA, False)
        promoted.Promote = True
        Assert.True(plain.Equals(New Te(Loc(2, 8), Loc(2, 3), Koma.SENTE_HISYA, False)))
        Assert.False(plain.Equals(promoted))
        Assert.True(promoted.Equals(New Te(Loc(2, 8), Loc(2, 3), Koma.SENTE_RYU, True)))
        Assert.True(New Te(NullMoveType.TORYO, Koma.SENTE).Equals(New Te(NullMoveType.TORYO, Koma.GOTE)))
        Assert.False(New Te(NullMoveType.TORYO, Koma.SENTE).Equals(New Te(NullMoveType.CHUDAN, Koma.SENTE)))
        Assert.False(plain.Equals(New Te(NullMoveType.TORYO, Koma.SENTE)))
        ' A copy keeps the piece as it was given, promoted or not.
        Dim flagged As New Te(Loc(2, 8), Loc(2, 3), Koma.SENTE_HISYA, True)
        Assert.True(New Te(flagged).Equals(flagged))
    End Sub

    <Fact>
    Public Sub PromotionZoneIsTheEnemyCamp()
        Assert.True(New Te(Loc(4, 4), Loc(3, 3), Koma.SENTE_GIN, False).CanPromote())    ' into it
        Assert.True(New Te(Loc(3, 3), Loc(4, 4), Koma.SENTE_GIN, False).CanPromote())    ' out of it
        Assert.False(New Te(Loc(5, 5), Loc(4, 4), Koma.SENTE_GIN, False).CanPromote())
        Assert.False(New Te(Loc(6, 6), Loc(7, 7), Koma.SENTE_GIN, False).CanPromote())   ' gote's zone is its own
        Assert.True(New Te(Loc(6, 6), Loc(7, 7), Koma.GOTE_GIN, False).CanPromote())
        Assert.False(New Te(Loc(4, 4), Loc(3, 3), Koma.SENTE_KIN, False).CanPromote())
        Assert.False(New Te(KomaLocation.Mochigoma, Loc(3, 3), Koma.SENTE_GIN, False).CanPromote())
    End Sub

    <Fact>
    Public Sub MustPromoteWhereThePieceCouldNotMoveAgain()
        Assert.True(New Te(Loc(5, 2), Loc(5, 1), Koma.SENTE_FU, False).MustPromote())
        Assert.False(New Te(Loc(5, 3), Loc(5, 2), Koma.SENTE_FU, False).MustPromote())
        Assert.True(New Te(Loc(5, 4), Loc(4, 2), Koma.SENTE_KEI, False).MustPromote())
        Assert.False(New Te(Loc(5, 5), Loc(4, 3), Koma.SENTE_KEI, False).MustPromote())
        Assert.False(New Te(Loc(5, 2), Loc(5, 1), Koma.SENTE_GIN, False).MustPromote())
        Assert.True(New Te(Loc(5, 5), Loc(5, 9), Koma.GOTE_KYO, False).MustPromote())
        Assert.False(New Te(Loc(5, 5), Loc(5, 8), Koma.GOTE_KYO, False).MustPromote())
        Assert.True(New Te(Loc(5, 6), Loc(4, 8), Koma.GOTE_KEI, False).MustPromote())
    End Sub

    <Fact>
    Public Sub CsaMoveIsReadAsTheViewerMakesIt()
        Dim util = CSAKifuUtil.GetInstance()
        Dim hirate As New Kyokumen()
        ' The record names both kings OU; sente's king stands as GYOKU on the board.
        Assert.True(util.MoveStringToTe("+5958OU", hirate).Equals(New Te(Loc(5, 9), Loc(5, 8), Koma.SENTE_GYOKU, False)))
        Assert.Equal(Koma.GOTE_OU, util.MoveStringToTe("-5152OU", hirate).Piece.Value)
        Dim promote = util.MoveStringToTe("+8822UM", hirate)
        Assert.Equal(Koma.SENTE_UMA, promote.Piece.Value)
        Assert.True(promote.Promote)
        Assert.False(util.MoveStringToTe("+8822KA", hirate).Promote)
        Assert.False(util.MoveStringToTe("+2233UM", Position("P+22UM")).Promote)   ' already a horse
        Dim drop = util.MoveStringToTe("-0055KA", hirate)
        Assert.True(drop.FromLocation.IsMochigoma)
        Assert.Equal(Koma.GOTE_KAKU, drop.Piece.Value)
    End Sub
End Class
