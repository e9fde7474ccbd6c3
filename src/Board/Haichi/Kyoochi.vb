Namespace Board.Haichi
    ''' <summary>
    ''' 香落ち
    ''' </summary>
    Public Class Kyoochi
        Inherits KomaOchi

        ''' <summary>
        ''' Hirate with gote's lance on 1-1 lifted; the one on 9-1 stays.
        ''' </summary>
        Public Sub New()
            AppendKoma(1, 1, Koma.C_KYO)
        End Sub
    End Class
End Namespace
