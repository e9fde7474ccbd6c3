' Parses CSA-format game text into a Kifu. ReadCSAString splits the text into non-empty lines and
' passes each one to ReadCSAStringLine, which acts on the line's prefix. Name, P and PI lines
' build the private first position, and a bare "+" or "-" turn line puts that position into the
' Kifu as its start. Move and "%" ending lines then extend the Kifu from its last position, so
' setup lines must come before the turn line and the moves. Both fields are replaced on every
' ReadCSAString call, so one reader parses one text at a time.
Namespace Board.Kifu
Public Class CSAKifuReader
    Private _kifu As Kifu
    Private _firstKyokumen As Kyokumen
    ''' <summary>
    ''' Shared singleton used for piece names, move lines, endings and time fields.
    ''' </summary>
    Private _CSAKifuUtil As CSAKifuUtil


    Public Sub New()
        _CSAKifuUtil = CSAKifuUtil.GetInstance()
    End Sub

    Public Function ReadCSAString(ByVal kifuStr As String) As Kifu
        _kifu = New Kifu()

        '初期局面を作成
        _firstKyokumen = New Kyokumen

        ' Passed to every line and replaced by its result; it turns True once a turn line has put
        ' the first position into the Kifu.
        Dim isPIReady As Boolean = False
        For Each aline In kifuStr.Split({ControlChars.CrLf, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
            isPIReady = ReadCSAStringLine(aline, isPIReady)
        Next

        Return _kifu
    End Function

    ''' <summary>
    ''' Branch order matters: "PI" must be tested before "P", and the bare "+" and "-" lines before
    ''' the move branch.
    ''' </summary>
    Private Function ReadCSAStringLine(ByVal text As String, ByVal flag As Boolean) As Boolean
        If text.StartsWith("N+") Then
            ' Header lines count only before the first move; later ones are ignored.
            Debug.Assert(_kifu.MoveList.Count = 0)
            If 1 <= _kifu.MoveList.Count Then
                Return flag
            End If

            _kifu.SenteName = text.Substring(2)

        ElseIf text.StartsWith("N-") Then
            Debug.Assert(_kifu.MoveList.Count = 0)
            If 1 <= _kifu.MoveList.Count Then
                Return flag
            End If

            _kifu.GoteName = text.Substring(2)

        ElseIf text.StartsWith("PI") Then
            Debug.Assert(_kifu.MoveList.Count = 0)
            If 1 <= _kifu.MoveList.Count Then
                Return flag
            End If

            ' 初期盤面作成
            ParseInitialKyokumenCSA(text)

        ElseIf text.StartsWith("P") Then
            Debug.Assert(_kifu.MoveList.Count = 0)
            If 1 <= _kifu.MoveList.Count Then
                Return flag
            End If

            If text.StartsWith("P+") OrElse text.StartsWith("P-") Then
                ParseMochigomaCSA(text)
            Else
                ParseRowCSA(text)
            End If

        ElseIf text.StartsWith("'") Then
            Dim comment As String = text.Substring(1)
            _kifu.AppendComment(comment)

        ElseIf text = "+" AndAlso _kifu.KyokumenList.Count = 0 Then
            _firstKyokumen.Turn = Koma.SENTE
            _kifu.InitializeBoard(_firstKyokumen)

            flag = True

        ElseIf text = "-" AndAlso _kifu.KyokumenList.Count = 0 Then
            _firstKyokumen.Turn = Koma.GOTE
            _kifu.InitializeBoard(_firstKyokumen)

            flag = True

        ElseIf text.StartsWith("+") OrElse text.StartsWith("-") Then
            ' Moves after a recorded ending are ignored, as is any move for which MoveStringToTe
            ' returns Nothing.
            If MoveUtil.IsNullMoveLast(_kifu.MoveList) Then
                Return flag
            End If

            ' The move is read against the last position, so a turn line must already have created
            ' the board.
            Dim moveTe As Te = _CSAKifuUtil.MoveStringToTe(text, _kifu.LastKyokumen)
            If moveTe Is Nothing Then
                Return flag
            End If

            Dim thinkTime As Integer = 0
            ' A plain move such as "+7776FU" is 7 characters long; a longer one, like
            ' "+7776FU,T12", carries a time field.
            If 7 < text.Length Then
                thinkTime = _CSAKifuUtil.CSAParseThinkTime(text)
            End If
            _kifu.AddMove(moveTe, thinkTime)

        ElseIf text.StartsWith("%") Then
            If MoveUtil.IsNullMoveLast(_kifu.MoveList) Then
                Return flag
            End If

            ' "%+ILLEGAL_ACTION" and "%-ILLEGAL_ACTION" name their side; other endings take the turn,
            ' from the first position while no turn line has created the board.
            Dim which As Byte = If(text.StartsWith("%+"), Koma.SENTE, If(text.StartsWith("%-"), Koma.GOTE, If(_kifu.hasKyokumen, _kifu.LastKyokumen, _firstKyokumen).Turn))
            Dim nullMoveTe As Te = _CSAKifuUtil.StringToNullMove(text, which)
            If nullMoveTe Is Nothing Then
                Return flag
            End If

            ' An ending may come before any turn line, and AddMove builds on the last position, so
            ' the first position is put in first.
            If _kifu.KyokumenList.Count = 0 Then
                _kifu.InitializeBoard(_firstKyokumen)
            End If

            _kifu.AddMove(nullMoveTe, If(7 < text.Length, _CSAKifuUtil.CSAParseThinkTime(text), 0))

        ElseIf text.StartsWith("T") Then
            ' A "T" line overwrites the latest move's time: "T30" after a move sets that time to
            ' 30. It is ignored before any move or when the rest is not an integer.
            Dim thinkTimeSum As Integer
            If Integer.TryParse(text.Substring(1), thinkTimeSum) AndAlso 0 < _kifu.TimeList.Count Then
                _kifu.TimeList(_kifu.TimeList.Count - 1) = thinkTimeSum
            End If
        End If

        Return flag
    End Function

    ''' <summary>
    ''' "PI" is followed by four-character groups of square and piece; in "PI82HI22KA" the groups
    ''' start at index 2 and 6. Reading stops at the end of the line or at a hand square, and the
    ''' collected KomaOchi layout initializes the first position.
    ''' </summary>
    Private Sub ParseInitialKyokumenCSA(ByVal line As String)
        Debug.Assert(line.StartsWith("PI"))
        Debug.Assert((line.Length - 2) Mod 4 = 0)

        Dim haichi As ShogiNextMove.Board.Haichi.KomaOchi = New ShogiNextMove.Board.Haichi.KomaOchi()

        Dim startIndex As Integer = 2
        Do While startIndex + 4 <= line.Length
            Dim masu As KomaLocation = KomaLocation.ParseLocation(line.Substring(startIndex, 2))
            Debug.Assert(Not masu.IsMochigoma)
            If masu.IsMochigoma Then
                Exit Do
            End If

            Dim komaName As String = line.Substring(startIndex + 2, 2)
            Dim komaValue As Byte = _CSAKifuUtil.KomaNameToValue(komaName)
            haichi.AppendKoma(masu.Col, masu.Row, komaValue)

            startIndex += 4
        Loop

        _firstKyokumen.Initialize(haichi)
    End Sub

    ''' <summary>
    ''' Handles "00AL". It adds every piece left in the komabako to hand kinds 1 to 7 of the side
    ''' given by the offset (0 or 16).
    ''' </summary>
    Private Sub ParseMochigomaAll(ByVal WhichHand As Byte)
        Dim handCounts() As Integer = _firstKyokumen.KomabakoCounts()
        Debug.Assert(7 <= handCounts.Count)
        For komaIndex As Byte = Koma.C_MOCHIGOMA_MIN To Koma.C_MOCHIGOMA_MAX
            _firstKyokumen.Hand(komaIndex + WhichHand) += handCounts(komaIndex)
        Next
    End Sub

    ''' <summary>
    ''' After "P+" or "P-", each four-character group does one of three things: "00" puts one piece
    ''' in that side's hand, a board square places the piece there, and "00AL" runs
    ''' ParseMochigomaAll. The side value is added to each piece value. A piece name whose value is
    ''' 0 ends the line early and keeps the groups already applied.
    ''' </summary>
    Private Sub ParseMochigomaCSA(ByVal line As String)
        Debug.Assert(line.StartsWith("P+") OrElse line.StartsWith("P-"))
        Debug.Assert((line.Length - 2) Mod 4 = 0)
        Dim currentMode As Byte = WhichStartWith(line)
        Dim startIndex As Integer = 2
        Do While startIndex + 4 <= line.Length
            Dim locationStr As String = line.Substring(startIndex, 2)
            Dim masu As KomaLocation = KomaLocation.ParseLocation(locationStr)
            Dim komaStr As String = line.Substring(startIndex + 2, 2)
            If komaStr = "AL" Then
                Debug.Assert(locationStr = "00")
                If Not masu.IsMochigoma() Then
                    Exit Sub
                End If

                ParseMochigomaAll(currentMode)
            Else
                Dim komaValue As Byte = _CSAKifuUtil.KomaNameToValue(komaStr)
                Debug.Assert(komaValue <> 0)
                If komaValue = 0 Then
                    Exit Sub
                End If
                If masu.IsMochigoma Then
                    _firstKyokumen.Hand(komaValue + currentMode) += 1
                Else
                    _firstKyokumen.SetMasu(masu, New Koma(komaValue + currentMode))
                End If
            End If

            startIndex += 4
        Loop
    End Sub

    Private Function WhichStartWith(ByVal text As String) As Byte
        If text.StartsWith("P+") Then
            Return Koma.SENTE
        ElseIf text.StartsWith("P-") Then
            Return Koma.GOTE
        Else
            Debug.Assert(False)
            Return Koma.SENTE
        End If
    End Function

    ''' <summary>
    ''' Character 1 is the row, and the nine three-character cells start at index 2 with column 9
    ''' first. Column 9 reads characters 2-4 and column 1 reads 26-28, so a full row needs 29
    ''' characters.
    ''' </summary>
    Private Sub ParseRowCSA(ByVal line As String)
        '列を解析する(CSA形式)
        '----+----1----+----2----+----3----+----4----+----5----+----6----+----7----+----8----+
        'P1-KY-KE-GI-KI-OU - HI-KA - KY
        '0   4         4         4         4         4         4         4         4         4
        Debug.Assert(29 <= line.Length)

        If line.Length < 29 Then
            Exit Sub
        End If

        Const CHAR_DAN As Integer = 1

        Debug.Assert(line.StartsWith("P"))
        Dim dan As Integer
        If Not Integer.TryParse(line.Substring(CHAR_DAN, 1), dan) Then
            Debug.Assert(False)
            Exit Sub
        End If
        Debug.Assert(1 <= dan AndAlso dan <= 9)
        If dan < 1 OrElse 9 < dan Then
            Exit Sub
        End If

        For index As Integer = 9 To 1 Step -1
            Dim komaName As String = line.Substring((9 - index) * 3 + 2, 3)
            Dim value As Byte = _CSAKifuUtil.KomaNameWithWhichToValue(komaName)

            _firstKyokumen.SetMasu(New KomaLocation(index, dan), New Koma(value))
        Next
    End Sub

End Class
End Namespace
