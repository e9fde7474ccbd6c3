' Converts piece bytes and null-move kinds to display strings and back, using three name tables
' that each subclass supplies; the #Const DEBUG = True line keeps this file's Debug.Assert calls
' compiled in every build.
#Const DEBUG = True

Namespace Board.Kifu
	Public MustInherit Class KifuUtilBase

		Protected MustOverride ReadOnly Property nullMoveStrArray() As String()
		Protected MustOverride ReadOnly Property komaNameArray() As String()
		Protected MustOverride ReadOnly Property komaNameWithWhichArray() As String()

		Public Function KomaToName(ByVal komaValueWithWhich As Byte) As String
			' Both king forms fold to OU and the side bit is stripped, so this table needs only
			' side-free kinds; for example 0x19 becomes 0x18 and then kind 8.
			komaValueWithWhich = KomaUtil.GyokuToOu(komaValueWithWhich)
			Dim kind As Byte = KomaUtil.KomaKind(komaValueWithWhich)
			System.Diagnostics.Debug.Assert(kind < komaNameArray.Length)
			Return komaNameArray(kind)
		End Function

		Public Function KomaNameToValue(ByVal komaName As String) As Byte
			For i As Integer = 0 To komaNameArray.Length - 1
				If komaName = komaNameArray(i) Then
					Return i
				End If
			Next
			' Reached only when the name is not in the table; after the assertion, 0 (an empty
			' square) is returned.
			System.Diagnostics.Debug.Assert(False)
			Return 0
		End Function

		Public Function KomaToNameWithWhich(ByVal komaValue As Byte) As String
			System.Diagnostics.Debug.Assert(komaValue < komaNameWithWhichArray.Length)
			' Indexed by the full value with its side bit, and the kings are swapped so sente's
			' king always takes the GYOKU entry and gote's the OU entry.
			If komaValue = ShogiNextMove.Board.Koma.SENTE_OU Then
				komaValue = ShogiNextMove.Board.Koma.SENTE_GYOKU
			ElseIf komaValue = ShogiNextMove.Board.Koma.GOTE_GYOKU Then
				komaValue = ShogiNextMove.Board.Koma.GOTE_OU
			End If
			Return komaNameWithWhichArray(komaValue)
		End Function

		Public Function KomaNameWithWhichToValue(ByVal komaName As String) As Byte
			For i As Integer = 0 To komaNameWithWhichArray.Length - 1
				If komaName = komaNameWithWhichArray(i) Then
					Return i
				End If
			Next
			System.Diagnostics.Debug.Assert(False)
			Return 0
		End Function

		Public Function StringToNullMove(ByVal moveStr As String, ByVal which As Byte) As Te
			Dim strArray As String() = nullMoveStrArray
			' Index 0 is skipped, the first table string found anywhere inside moveStr wins, and
			' Nothing comes back when none matches.
			For i As Integer = 1 To strArray.Length - 1
				Dim str As String = strArray(i)
				If moveStr.IndexOf(str) <> -1 Then
					Return New Te(CType(i, NullMoveType), which)
				End If
			Next
			Return Nothing

		End Function
		Public Function NullMoveToString(ByVal nullmovetype As NullMoveType) As String
			Return nullMoveStrArray(nullmovetype)
		End Function

	End Class
End Namespace
