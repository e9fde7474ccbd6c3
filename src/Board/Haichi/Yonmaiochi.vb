Namespace Board.Haichi
    ''' <summary>
    ''' 四枚落ち
    ''' </summary>
    Public Class Yonmaiochi
        Inherits Nimaiochi

        ''' <summary>
        ''' Extends Nimaiochi by lifting both of gote's lances, on 9-1 and 1-1.
        ''' </summary>
        Public Sub New()
            AppendKoma(9, 1, Koma.C_KYO)
            AppendKoma(1, 1, Koma.C_KYO)
        End Sub
    End Class
End Namespace
