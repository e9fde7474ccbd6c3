Namespace Board.Haichi
    ''' <summary>
    ''' 二枚落ち
    ''' </summary>
    Public Class Nimaiochi
        Inherits Hisyaochi

        ''' <summary>
        ''' Runs after Hisyaochi's rook removal and lifts gote's bishop as well.
        ''' </summary>
        Public Sub New()
            AppendKoma(2, 2, Koma.C_KAKU)
        End Sub
    End Class
End Namespace
