Namespace Board.Kifu
    ''' <summary>
    ''' 棋譜形式に依らない共通処理
    ''' </summary>
    Public Class CommonKifuUtil
        ''' <summary>
        ''' 指し手の駒が、移動元の成っていない駒の成り駒か？
        ''' </summary>
        Public Shared Function IsPromoteKoma(komaValue As Byte, preKomaValue As Byte) As Boolean
            ' True only when the earlier piece can promote and its promoted value equals
            ' komaValue; an already promoted or unpromotable earlier piece gives False.
            Return KomaUtil.CanPromote(preKomaValue) AndAlso KomaUtil.PromoteKomaValue(preKomaValue) = komaValue
        End Function
    End Class
End Namespace
