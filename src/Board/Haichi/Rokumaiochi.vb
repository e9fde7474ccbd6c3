Namespace Board.Haichi
    ''' <summary>
    ''' 六枚落ち
    ''' </summary>
    Public Class Rokumaiochi
        Inherits Yonmaiochi

        ''' <summary>
        ''' On top of Yonmaiochi's removals, this lifts gote's knights on 8-1 and 2-1.
        ''' </summary>
        Public Sub New()
            AppendKoma(8, 1, Koma.C_KEI)
            AppendKoma(2, 1, Koma.C_KEI)
        End Sub
    End Class
End Namespace
