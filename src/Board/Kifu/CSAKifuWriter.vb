' Serializes a Kifu to CSA text. It writes a version line and the two name lines, then the first
' position and its turn sign. The first position is a single PI line when it equals a known
' handicap layout, and otherwise nine P rows plus hand lines. Each later position is preceded by
' the move and time that led to it, and each position's comment lines follow it. The first
' position is kept in a field so the row and hand helpers can read it.
Namespace Board.Kifu
Public Class CSAKifuWriter
    Private _kifu As Kifu
    Private _firstKyokumen As Kyokumen
    Private _CSAKifuUtil As CSAKifuUtil

    Public Sub New()
        _CSAKifuUtil = CSAKifuUtil.GetInstance()
    End Sub

    ''' <summary>
    ''' CSA形式の文字列を作成。
    ''' </summary>
    ''' <param name="kifu"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' デフォルトの初期局面なら初期局面の書き込みを飛ばす。
    ''' </remarks>
    Public Function MakeKifuCSAString(ByVal kifu As Kifu) As String
        ' With no positions, only the version and name lines are written, with no turn
        ' line.
        _kifu = kifu
        ' With no position the field keeps its previous value, but the function returns before
        ' using it.
        If 0 < kifu.KyokumenList.Count Then
            _firstKyokumen = kifu.KyokumenList(0)
        End If

        Dim kifuStr As String = "V2.2" & Environment.NewLine
        kifuStr &= "N+" & _kifu.SenteName & Environment.NewLine
        kifuStr &= "N-" & _kifu.GoteName & Environment.NewLine

        If _kifu.KyokumenList.Count = 0 Then
            Return kifuStr
        End If

        Dim handicap As Teaiwari = GetTeaiwari(_kifu.KyokumenList(0))
        If handicap <> Teaiwari.Unknown Then
            kifuStr &= GetTeaiwariCSAString(handicap) & Environment.NewLine
        Else
            kifuStr &= GetCSAString()
        End If
        kifuStr &= If(_firstKyokumen.IsSente(), "+", "-") & Environment.NewLine


        ' Move index-1 and time index-1 lead to position index, so position 0 gets only its
        ' comments.
        For index As Integer = 0 To _kifu.KyokumenList.Count - 1

            If 0 < index Then
                ' 着手の書き込み
                Dim moveTe As Te = _kifu.MoveList(index - 1)
                Dim thinkTime As Integer = _kifu.TimeList(index - 1)
                kifuStr &= MoveToCSAString(moveTe, thinkTime) & Environment.NewLine
            End If

            ' コメントの書き込み
            kifuStr &= CommentToFormattedString(_kifu.KyokumenList(index).Comment)

        Next index

        Return kifuStr
    End Function

    ''' <summary>
    ''' Indexed by the Teaiwari value, so the array order must follow the enum from Hirate at 0
    ''' onward; a bare "PI" means the standard start. Unknown must not be passed.
    ''' </summary>
    Public Function GetTeaiwariCSAString(ByVal teaiwari As Teaiwari) As String
        Dim str() As String = {"PI", _
                               "PI11KY", _
                               "PI22KA", _
                               "PI82HI", _
                               "PI11KY82HI", _
                               "PI82HI22KA", _
                               "PI91KY11KY82HI22KA", _
                               "PI91KY81KE21KE11KY82HI22KA", _
                               "PI91KY81KE71GI31GI21KE11KY82HI22KA", _
                               "PI91KY81KE71GI61KI41KI31GI21KE11KY82HI22KA"}
        Return str(CInt(teaiwari))
    End Function

    ''' <summary>
    ''' Compares the position with a freshly built position for each layout in turn and returns the
    ''' first match, or Unknown if none matches.
    ''' </summary>
    Public Function GetTeaiwari(ByVal kyokumen As Kyokumen) As Teaiwari
        If kyokumen.Equals(New Kyokumen()) Then
            Return Teaiwari.Hirate
        ElseIf kyokumen.Equals(New Kyokumen(New ShogiNextMove.Board.Haichi.Kyoochi())) Then
            Return Teaiwari.Kyoochi
        ElseIf kyokumen.Equals(New Kyokumen(New ShogiNextMove.Board.Haichi.Kakuochi())) Then
            Return Teaiwari.Kakuochi
        ElseIf kyokumen.Equals(New Kyokumen(New ShogiNextMove.Board.Haichi.Hisyaochi())) Then
            Return Teaiwari.Hishaochi
        ElseIf kyokumen.Equals(New Kyokumen(New ShogiNextMove.Board.Haichi.Hikyoochi())) Then
            Return Teaiwari.Hikyoochi
        ElseIf kyokumen.Equals(New Kyokumen(New ShogiNextMove.Board.Haichi.Nimaiochi())) Then
            Return Teaiwari.Nimaiochi
        ElseIf kyokumen.Equals(New Kyokumen(New ShogiNextMove.Board.Haichi.Yonmaiochi())) Then
            Return Teaiwari.Yonmaiochi
        ElseIf kyokumen.Equals(New Kyokumen(New ShogiNextMove.Board.Haichi.Rokumaiochi())) Then
            Return Teaiwari.Rokumaiochi
        ElseIf kyokumen.Equals(New Kyokumen(New ShogiNextMove.Board.Haichi.Hachimaiochi())) Then
            Return Teaiwari.Hachimaiochi
        ElseIf kyokumen.Equals(New Kyokumen(New ShogiNextMove.Board.Haichi.Jumaiochi())) Then
            Return Teaiwari.Jumaiochi
        Else
            Return Teaiwari.Unknown
        End If
    End Function

    ''' <summary>
    ''' Every line, empty ones included, becomes its own "'" line: "a", a blank line and "b" give
    ''' "'a", "'" and "'b". Null or empty input gives nothing.
    ''' </summary>
    Public Function CommentToFormattedString(ByVal commentStr As String) As String
        If String.IsNullOrEmpty(commentStr) Then
            Return String.Empty
        End If

        Dim sb As New System.Text.StringBuilder
        For Each line As String In commentStr.Split({ControlChars.CrLf, ControlChars.Lf, ControlChars.Cr}, StringSplitOptions.None)
            sb.AppendFormat("'{0}{1}", line, Environment.NewLine)
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Columns go from 9 down to 1, the same order ParseRowCSA reads.
    ''' </summary>
    Private Function GetCSADanString(ByVal dan As Integer) As String
        Dim str As String = "P"
        str &= dan.ToString()

        For index As Integer = 9 To 1 Step -1
            str &= _CSAKifuUtil.KomaToNameWithWhich(_firstKyokumen.GetMasu(index, dan).Value)
        Next

        Return str
    End Function

    '----------------------------
    ' 持ち駒文字列
    '----------------------------
    Private Function GetCSASenteMochigomaString() As String
        ' Writes one "00" group per piece held, with kinds from 7 down to 1, so higher kinds come
        ' first. Sente counts come from the position's default indexer and Gote counts from
        ' GoteHand.
        Dim sb As New System.Text.StringBuilder()
        For kind As Integer = 7 To 1 Step -1
            Dim komaValue As Byte = CByte(kind)
            For index As Integer = 1 To _firstKyokumen(komaValue)
                sb.AppendFormat("00{0}", _CSAKifuUtil.KomaToName(komaValue))
            Next index
        Next

        Return sb.ToString()
    End Function

    Private Function GetCSAGoteMochigomaString() As String
        Dim sb As New System.Text.StringBuilder()
        For kind As Integer = 7 To 1 Step -1
            Dim komaValue As Byte = CByte(kind)
            For index As Integer = 1 To _firstKyokumen.GoteHand(komaValue)
                sb.AppendFormat("00{0}", _CSAKifuUtil.KomaToName(komaValue))
            Next index
        Next

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Rows 1 to 9 are always written; a hand line follows only for a side that holds pieces.
    ''' </summary>
    Public Function GetCSAString() As String
        Dim str As String = ""

        For dan As Integer = 1 To 9
            str &= GetCSADanString(dan) & Environment.NewLine
        Next

        Dim sBuffer As String = GetCSASenteMochigomaString()
        If Not String.IsNullOrEmpty(sBuffer) Then
            str &= "P+" & sBuffer & Environment.NewLine
        End If

        Dim gBuffer As String = GetCSAGoteMochigomaString()
        If Not String.IsNullOrEmpty(gBuffer) Then
            str &= "P-" & gBuffer & Environment.NewLine
        End If

        Return str
    End Function

#Region "MoveToCSAString"
    ''' <summary>
    ''' A normal move becomes sign, move and ",T" time, e.g. "+7776FU,T12". An ending uses its table
    ''' name plus the ",T" time, and only ILLEGAL_ACTION also gets "%+" or "%-" for the side.
    ''' </summary>
    Public Function MoveToCSAString(ByVal te As Te, ByVal thinkTime As Integer) As String
        If Not te.IsNullMove Then
            Dim str As String = CSATebanSign(te)
            str &= MoveToCSAString(te)
            Return str & ",T" & thinkTime.ToString()
        Else
            Dim str As String = _CSAKifuUtil.NullMoveToString(te.NullMoveType)

            If te.NullMoveType = NullMoveType.ILLEGAL_ACTION Then
                If te.IsGote Then
                    str = "%-" & str
                Else
                    str = "%+" & str
                End If
            End If

            Return str & ",T" & thinkTime.ToString()
        End If
    End Function

    Public Function CSATebanSign(ByVal te As Te) As String
        Return If(te.IsSente, "+", "-")
    End Function

    ''' <summary>
    ''' Origin, destination and piece name are joined in the same order MoveStringToTe reads them.
    ''' </summary>
    Public Function MoveToCSAString(ByVal te As Te) As String
        Dim from As String = LocationToCSAString(te.FromLocation)
        Dim toLocation As String = LocationToCSAString(te.ToLocation)
        Dim pieceStr As String = _CSAKifuUtil.KomaToName(te.KomaKind)
        Return from & toLocation & pieceStr
    End Function

#End Region

    ''' <summary>
    ''' Column, then row, so square (7,6) gives "76".
    ''' </summary>
    Public Function LocationToCSAString(ByVal location As KomaLocation) As String
        Return String.Format("{0}{1}", location.Col, location.Row)
    End Function
End Class
End Namespace
