' Singleton helper for the CSA format. It supplies the CSA spellings of endings and pieces to
' KifuUtilBase. It also turns a CSA move line, read against a position, into a Te, and turns a
' move line's ",T" field into a think time.
Namespace Board.Kifu
Public Class CSAKifuUtil
    Inherits KifuUtilBase

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Created once with the class; the private constructor leaves GetInstance as the only way to
    ''' obtain it.
    ''' </summary>
    Private Shared _instance As CSAKifuUtil = New CSAKifuUtil()

    Public Shared Function GetInstance() As CSAKifuUtil
        Return _instance
    End Function

    Protected Overrides ReadOnly Property nullMoveStrArray() As String()
        Get
            Return {"", "%CHUDAN", "%TSUMI", "%TORYO", "%SENNICHITE", "%TIME_UP", "%ILLEGAL_MOVE", "%JISHOGI", "ILLEGAL_ACTION"}
        End Get
    End Property

    Protected Overrides ReadOnly Property komaNameArray() As String()
        Get
            Return {"", "FU", "KY", "KE", "GI", "KI", "KA", "HI", "OU", "", "TO", "NY", "NK", "NG", "UM", "RY"}
        End Get
    End Property

    Protected Overrides ReadOnly Property komaNameWithWhichArray() As String()
        Get
            Return {" * ", _
                    "+FU", "+KY", "+KE", "+GI", "+KI", "+KA", "+HI", "", _
                    "+OU", "+TO", "+NY", "+NK", "+NG", "+UM", "+RY", "", _
                    "-FU", "-KY", "-KE", "-GI", "-KI", "-KA", "-HI", "-OU", _
                    "", "-TO", "-NY", "-NK", "-NG", "-UM", "-RY"}
        End Get
    End Property

#Region "Location <--> CSA文字列"
    ''' <summary>
    ''' Characters 1-2 are the origin, 3-4 the destination and 5-6 the piece name, so "+7776FU"
    ''' moves from 77 to 76. The side from the sign is added to the piece's value. A drop from "00"
    ''' is never a promotion; otherwise promotion is decided by comparing the named piece with the
    ''' piece on the origin square.
    ''' </summary>
    Public Function MoveStringToTe(ByVal line As String, ByVal kyokumen As Kyokumen) As Te
        Debug.Assert(7 <= line.Length)
        If line.Length < 7 Then
            Return Nothing
        End If

        Dim currentTurn As Byte
        If line.StartsWith("+") Then
            currentTurn = Koma.SENTE

        ElseIf line.StartsWith("-") Then
            currentTurn = Koma.GOTE
        Else
            Debug.Assert(False)
        End If

        Dim fromLocation As KomaLocation = KomaLocation.ParseLocation(line.Substring(1, 2))
        Dim toLocation As KomaLocation = KomaLocation.ParseLocation(line.Substring(3, 2))

        Dim toKoma As String = line.Substring(5, 2)
        ' If the line starts with neither sign, currentTurn keeps its default of zero.
        Dim komaValue As Byte = KomaNameToValue(toKoma) + currentTurn

        Debug.Assert(komaValue <> 0)
        If komaValue = 0 Then
            Return Nothing
        End If

        If fromLocation.IsMochigoma Then
            Return New Te(fromLocation, toLocation, komaValue, False)
        End If

        Dim preKoma As Koma = kyokumen.GetMasu(fromLocation)
        Dim promote As Boolean = CommonKifuUtil.IsPromoteKoma(komaValue, preKoma.Value)


        '駒が成る場合.
        If komaValue = Koma.C_OU Then
            '盤面の駒をセット.
            komaValue = preKoma.Value
        End If

        Return New Te(fromLocation, toLocation, komaValue, promote)
    End Function

    ''' <summary>
    ''' Takes the second comma field and parses what follows its "T", so "+7776FU,T12" gives 12.
    ''' Returns 0 when there is no second field, no "T" or no integer.
    ''' </summary>
    Public Function CSAParseThinkTime(ByVal line As String) As Integer
        Debug.Assert(7 < line.Length)

        Dim split() As String = line.Split({","}, StringSplitOptions.RemoveEmptyEntries)
        If 1 < split.Length Then
            Dim field As String = split(1)
            Dim i As Integer = field.IndexOf("T")
            If i <> -1 Then
                Dim thinkTimeSum As Integer
                Integer.TryParse(field.Substring(i + 1), thinkTimeSum)
                Return thinkTimeSum
            End If
        End If

        Return 0
    End Function
#End Region

End Class
End Namespace
