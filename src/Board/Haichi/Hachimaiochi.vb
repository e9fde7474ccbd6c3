Namespace Board.Haichi
    ''' <summary>
    ''' 八枚落ち
    ''' </summary>
    Public Class Hachimaiochi
        Inherits Rokumaiochi

        ''' <summary>
        ''' After the inherited removals run, this lifts gote's silvers on 7-1 and 3-1.
        ''' </summary>
        Public Sub New()
            AppendKoma(7, 1, Koma.C_GIN)
            AppendKoma(3, 1, Koma.C_GIN)
        End Sub
    End Class
End Namespace
