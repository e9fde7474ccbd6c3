Namespace Board.Haichi
    ''' <summary>
    ''' 飛香落ち
    ''' </summary>
    Public Class Hikyoochi
        Inherits Hisyaochi

        ''' <summary>
        ''' After Hisyaochi lifts the rook, this also lifts gote's lance on 1-1.
        ''' </summary>
        Public Sub New()
            AppendKoma(1, 1, Koma.C_KYO)
        End Sub
    End Class
End Namespace
