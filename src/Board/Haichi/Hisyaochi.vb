Namespace Board.Haichi
    ''' <summary>
    ''' 飛車落ち
    ''' </summary>
    Public Class Hisyaochi
        Inherits KomaOchi

        ''' <summary>
        ''' Hirate minus gote's rook on 8-2; KomaOchi adds no removals of its own.
        ''' </summary>
        Public Sub New()
            AppendKoma(8, 2, Koma.C_HISYA)
        End Sub
    End Class
End Namespace
