Namespace Board.Haichi
    ''' <summary>
    ''' 詰め将棋の初期配置: 後手の王だけが盤上にあり、残りは駒箱にある。
    ''' </summary>
    Public Class Tsume
        Inherits HaichiBase

        ''' <summary>
        ''' Only gote's king on 5-1 is set; every other square keeps the array's default zero.
        ''' </summary>
        Public Sub New()
            Me(5, 1) = Koma.GOTE_OU
        End Sub
    End Class
End Namespace
