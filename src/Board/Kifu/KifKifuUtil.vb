' Singleton helper for the KIF format. It supplies KIF piece and ending names to KifuUtilBase and
' turns a move into KIF notation. It uses the previous move to spot a move to the same square.
Namespace Board.Kifu
Public Class KifKifuUtil
    Inherits KifuUtilBase
    Private Sub New()

    End Sub

    Private Shared _instance As New KifKifuUtil

    Public Shared Function GetInstance() As KifKifuUtil
        Return _instance
    End Function


    ''' <summary>
    ''' Indexed directly by column and by row, so index 0 is left empty.
    ''' </summary>
    Private sujiStrArray() As String = {"", "１", "２", "３", "４", "５", "６", "７", "８", "９"}
    Private kanjiNumberStrArray() As String = {"", "一", "二", "三", "四", "五", "六", "七", "八", "九", "十", "十一", "十二", "十三", "十四", "十五", "十六", "十七", "十八"}

    Protected Overrides ReadOnly Property komaNameArray() As String()
        Get
            Return {"", "歩", "香", "桂", "銀", "金", "角", "飛", "玉", "", "と", "成香", "成桂", "成銀", "馬", "龍"}
        End Get
    End Property

    Protected Overrides ReadOnly Property komaNameWithWhichArray() As String()
        Get
            Return {"", " 歩", " 香", " 桂", " 銀", " 金", " 角", " 飛", "", " 玉", " と", " 杏", " 圭", " 全", " 馬", " 龍", _
                   "", "v歩", "v香", "v桂", "v銀", "v金", "v角", "v飛", "v玉", "", "vと", "v杏", "v圭", "v全", "v馬", "v龍"}
        End Get
    End Property

    Protected Overrides ReadOnly Property nullMoveStrArray() As String()
        Get
            Return {"", "中断", "詰み", "投了", "千日手", "切れ負け", "反則負け", "持将棋", "反則勝ち"}
        End Get
    End Property

#Region "着手 => KIF文字列"
    Public Function MoveToString(ByVal te As Te, ByVal prevTe As Te) As String

        Dim sb As New System.Text.StringBuilder

        If te.IsNullMove Then
            Return NullMoveToString(te.NullMoveType)
        End If

        If prevTe IsNot Nothing AndAlso prevTe.ToLocation.Equals(te.ToLocation) Then
            sb.Append("同　")
        Else
            sb.Append(sujiStrArray(te.ToLocation.Col))
            sb.Append(kanjiNumberStrArray(te.ToLocation.Row))
        End If
        ' A promoting move carries the promoted piece; it is named as the piece that promotes.
        sb.Append(KomaToName(If(te.Promote, te.Piece.CapturedKomaKind(), te.Piece.Value)))
        If te.Promote Then
            sb.Append("成")
        End If
        If te.FromLocation.IsMochigoma Then
            sb.Append("打")
        Else
            sb.AppendFormat("({0}{1})", te.FromLocation.Col, te.FromLocation.Row)
        End If
        Return sb.ToString()

    End Function
#End Region

End Class
End Namespace
