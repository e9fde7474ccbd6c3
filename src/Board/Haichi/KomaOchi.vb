Namespace Board.Haichi
    ''' <summary>
    ''' 駒落ち: 平手から指定の駒を取り除いた配置
    ''' </summary>
    Public Class KomaOchi
        Inherits Hirate

        ''' <summary>
        ''' Clears the square only when KomaUtil.KomaKind of its piece equals komaKind; any other
        ''' square is left unchanged, without error.
        ''' </summary>
        Public Sub AppendKoma(col As Integer, row As Integer, komaKind As Byte)
            If KomaUtil.KomaKind(Me(col, row)) = komaKind Then
                Me(col, row) = 0
            End If
        End Sub
    End Class
End Namespace
