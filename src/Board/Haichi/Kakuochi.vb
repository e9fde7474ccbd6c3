Namespace Board.Haichi
    ''' <summary>
    ''' 角落ち
    ''' </summary>
    Public Class Kakuochi
        Inherits KomaOchi

        ''' <summary>
        ''' Hirate with only gote's bishop on 2-2 lifted.
        ''' </summary>
        Public Sub New()
            AppendKoma(2, 2, Koma.C_KAKU)
        End Sub
    End Class
End Namespace
