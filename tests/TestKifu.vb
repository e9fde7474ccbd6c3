''' <summary>
''' Reads positions and records through the program's own CSA reader, as play mode does.
''' </summary>
Friend Module TestKifu
    ''' <summary>
    ''' An empty board, then the given CSA lines: "P+55KA" style pieces, hands, the turn and moves.
    ''' </summary>
    Friend Function ReadOnEmptyBoard(ParamArray lines As String()) As Kifu
        Dim rows = Enumerable.Range(1, 9).Select(Function(r) "P" & r & String.Concat(Enumerable.Repeat(" * ", 9)))
        Return ReadCsa(rows.Concat(lines).ToArray())
    End Function

    Friend Function ReadCsa(ParamArray lines As String()) As Kifu
        Return New CSAKifuReader().ReadCSAString(String.Join(vbCrLf, lines))
    End Function

    Friend Function Position(ParamArray lines As String()) As Kyokumen
        Return ReadOnEmptyBoard(lines.Concat({"+"}).ToArray()).KyokumenList(0)
    End Function

    Friend Function Loc(col As Integer, row As Integer) As KomaLocation
        Return New KomaLocation(col, row)
    End Function
End Module
