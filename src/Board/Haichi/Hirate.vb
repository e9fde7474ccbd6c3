Namespace Board.Haichi
    ''' <summary>
    ''' 平手の初期配置
    ''' </summary>
    Public Class Hirate
        Inherits HaichiBase

        Public Sub New()
            ' Values run from column 1 to 9; the 0 at column 5 is overwritten by the kings below.
            Dim backRank As Byte() = {Koma.C_KYO, Koma.C_KEI, Koma.C_GIN, Koma.C_KIN, 0, Koma.C_KIN, Koma.C_GIN, Koma.C_KEI, Koma.C_KYO}
            For col As Integer = 1 To 9
                ' Gote's values are the sente kinds plus Koma.GOTE; row 1 is gote's back rank and
                ' row 9 is sente's.
                Me(col, 1) = backRank(col - 1) + Koma.GOTE
                Me(col, 3) = Koma.GOTE_FU
                Me(col, 7) = Koma.SENTE_FU
                Me(col, 9) = backRank(col - 1)
            Next
            Me(5, 1) = Koma.GOTE_OU
            ' Sente's king is placed as GYOKU and gote's as OU.
            Me(5, 9) = Koma.SENTE_GYOKU
            ' Rook and bishop are mirrored: gote's rook is on 8-2 and sente's on 2-8.
            Me(8, 2) = Koma.GOTE_HISYA
            Me(2, 2) = Koma.GOTE_KAKU
            Me(8, 8) = Koma.SENTE_KAKU
            Me(2, 8) = Koma.SENTE_HISYA
        End Sub
    End Class
End Namespace
