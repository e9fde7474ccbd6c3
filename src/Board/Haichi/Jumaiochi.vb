Namespace Board.Haichi
    ''' <summary>
    ''' 十枚落ち
    ''' </summary>
    Public Class Jumaiochi
        Inherits Hachimaiochi

        ''' <summary>
        ''' To Hachimaiochi's removals this adds gote's golds on 6-1 and 4-1, leaving gote only king
        ''' and pawns.
        ''' </summary>
        Public Sub New()
            AppendKoma(6, 1, Koma.C_KIN)
            AppendKoma(4, 1, Koma.C_KIN)
        End Sub
    End Class
End Namespace
