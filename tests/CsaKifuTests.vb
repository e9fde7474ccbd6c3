''' <summary>
''' CSA records as play mode reads them and edit mode writes them.
''' </summary>
Public Class CsaKifuTests
    ''' <summary>
    ''' Empty entries are kept, so text ending in a newline yields a final "", which the expected
    ''' arrays below include.
    ''' </summary>
    Private Shared Function Lines(text As String) As String()
        Return text.Split({vbCrLf, vbLf}, StringSplitOptions.None)
    End Function

    ''' <summary>
    ''' Compares position count, then each position with its turn, then moves by the expected
    ''' record's indices, then the time lists.
    ''' </summary>
    Private Shared Sub AssertSameRecord(expected As Kifu, actual As Kifu)
        Assert.Equal(expected.KyokumenList.Count, actual.KyokumenList.Count)
        For i = 0 To expected.KyokumenList.Count - 1
            Assert.True(expected.KyokumenList(i).Equals(actual.KyokumenList(i)), "position " & i)
            Assert.Equal(expected.KyokumenList(i).Turn, actual.KyokumenList(i).Turn)
        Next
        For i = 0 To expected.MoveList.Count - 1
            Assert.True(expected.MoveList(i).Equals(actual.MoveList(i)), "move " & i)
        Next
        Assert.Equal(expected.TimeList, actual.TimeList)
    End Sub

    ''' <summary>
    ''' Each PI line names the squares emptied from the hirate setup; handicap records start with
    ''' gote to move, hence the "-" turn line.
    ''' </summary>
    <Theory>
    <InlineData("Hirate", "PI")>
    <InlineData("Kyoochi", "PI11KY")>
    <InlineData("Kakuochi", "PI22KA")>
    <InlineData("Hisyaochi", "PI82HI")>
    <InlineData("Hikyoochi", "PI11KY82HI")>
    <InlineData("Nimaiochi", "PI82HI22KA")>
    <InlineData("Yonmaiochi", "PI91KY11KY82HI22KA")>
    <InlineData("Rokumaiochi", "PI91KY81KE21KE11KY82HI22KA")>
    <InlineData("Hachimaiochi", "PI91KY81KE71GI31GI21KE11KY82HI22KA")>
    <InlineData("Jumaiochi", "PI91KY81KE71GI61KI41KI31GI21KE11KY82HI22KA")>
    Public Sub HandicapIsReadAndWrittenAsItsPiLine(haichiName As String, piLine As String)
        Dim read = ReadCsa(piLine, "-")
        ' The class is found by its full name in the assembly holding HaichiBase, so haichiName
        ' must match a class name exactly.
        Dim haichi = CType(Activator.CreateInstance(GetType(Haichi.HaichiBase).Assembly.GetType("ShogiNextMove.Board.Haichi." & haichiName)), Haichi.HaichiBase)
        Assert.True(read.KyokumenList(0).Equals(New Kyokumen(haichi)))
        ' Writer output is the version, two empty name lines, the PI line and the turn, with a
        ' trailing empty entry from the final newline.
        Assert.Equal({"V2.2", "N+", "N-", piLine, "-", ""}, Lines(New CSAKifuWriter().MakeKifuCSAString(read)))
    End Sub

    <Fact>
    Public Sub ReaderTakesNamesHandsCommentsTimesAndEndings()
        ' Nine empty P rows come first; 00AL then hands sente every piece not on the board or in
        ' gote's hand.
        Dim kifu = ReadOnEmptyBoard("N+先手", "N-後手", "'この棋譜", "P-51OU00FU", "P+55KA00KI00AL", "+", "'初期局面",
                                    "+5544KA,T12", "-5152OU", "T7", "'終局", "%TORYO,T3", "+4433UM")
        Assert.Equal("先手", kifu.SenteName)
        Assert.Equal("後手", kifu.GoteName)
        Assert.Equal("この棋譜", kifu.Comment)
        Assert.Equal("初期局面", kifu.KyokumenList(0).Comment)
        Assert.Equal("終局", kifu.KyokumenList(2).Comment)
        Dim first = kifu.KyokumenList(0)
        Assert.Equal(Koma.SENTE_KAKU, first.GetMasu(5, 5).Value)
        Assert.Equal(1, first.GoteHand(Koma.C_FU))
        ' Index 0 is skipped; the remaining sente counts are what 00AL leaves after the two kings,
        ' the bishop on 55, and gote's pawn.
        Assert.Equal({0, 17, 4, 4, 4, 4, 1, 2}, Enumerable.Range(0, 8).Select(Function(i) If(i = 0, 0, first(CByte(i)))).ToArray())
        ' The ending closes the record: the move after it is not read.
        Assert.Equal(3, kifu.MoveList.Count)
        Assert.Equal(NullMoveType.TORYO, kifu.MoveList(2).NullMoveType)
        ' A time may follow its move after a comma or stand on its own line, as T7 does for
        ' -5152OU; the ending carries T3.
        Assert.Equal({12, 7, 3}, kifu.TimeList.ToArray())
        Assert.Equal(Koma.GOTE_OU, kifu.LastKyokumen.GetMasu(5, 2).Value)
        ' An ending before any turn line starts the record from the position read so far.
        Dim ended = ReadCsa("PI", "%TORYO")
        Assert.True(ended.KyokumenList(0).Equals(New Kyokumen()))
        Assert.Equal(NullMoveType.TORYO, ended.MoveList(0).NullMoveType)
    End Sub

    <Fact>
    Public Sub EditedBoardIsWrittenAsRowsAndHandsAndReadBack()
        Dim kifu = ReadOnEmptyBoard("P+55KA00KI00FU00FU", "P-51OU00HI", "-", "'はじめ", "-5152OU,T5", "'つぎ", "%-ILLEGAL_ACTION,T2")
        Dim text = Lines(New CSAKifuWriter().MakeKifuCSAString(kifu))
        ' After the three header lines, rows P1 to P9 follow, each square three characters wide: "
        ' * " when empty, or a sign and a piece code.
        Assert.Equal("P1 *  *  *  * -OU *  *  *  * ", text(3))
        Assert.Equal("P5 *  *  *  * +KA *  *  *  * ", text(7))
        ' Skipping the header and nine rows leaves the hands, one entry per piece, so two pawns
        ' give 00FU twice.
        Assert.Equal({"P+00KI00FU00FU", "P-00HI", "-", "'はじめ", "-5152OU,T5", "'つぎ", "%-ILLEGAL_ACTION,T2", ""}, text.Skip(12).ToArray())
        AssertSameRecord(kifu, ReadCsa(text))
    End Sub

    <Fact>
    Public Sub HirateGameIsWrittenAndReadBack()
        ' T9 stands on its own line here and belongs to -3334FU; the writer joins it to that move
        ' line.
        Dim kifu = ReadCsa("PI", "+", "+7776FU,T3", "-3334FU", "T9", "+8822UM,T1", "-3122GI,T4", "%TORYO,T6")
        Dim text = New CSAKifuWriter().MakeKifuCSAString(kifu)
        Assert.Equal({"PI", "+", "+7776FU,T3", "-3334FU,T9", "+8822UM,T1", "-3122GI,T4", "%TORYO,T6"}, Lines(text).Skip(3).Take(7).ToArray())
        AssertSameRecord(kifu, ReadCsa(Lines(text)))
        ' +8822UM takes gote's bishop, then -3122GI takes the horse, which enters gote's hand as
        ' an unpromoted bishop.
        Assert.Equal(1, kifu.LastKyokumen.GoteHand(Koma.C_KAKU))
    End Sub
End Class
