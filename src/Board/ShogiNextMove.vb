' Encodes each shogi piece as one byte and works out where pieces may move. The low four bits give
' the kind (1–9 unpromoted, including the two king forms 8 and 9, and 10–15 promoted), and 0x10
' marks gote. KomaUtil does its work with arithmetic on that byte and a promotion table, while
' Koma wraps one byte and forwards to it. KomaMoveValidater keeps one shared direction table
' indexed by the same byte and walks each direction across the 9×9 board to judge board moves and
' drops against a Kyokumen. MoveUtil gives helpers over move lists, where a trailing null move is
' not counted as a real move.
Imports System.Linq

#Const DEBUG = True


Namespace Board

	Module MoveUtil
		''' <summary>
		''' 指し手が、可能な指し手一覧に含まれているか調べます。
		''' </summary>
		''' <param name="te"></param>
		''' <param name="possibleMoveArray"></param>
		''' <param name="possibleMoves"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function IsValidMove(ByVal te As Te, ByVal possibleMoveArray As Te(), ByVal possibleMoves As Integer) As Boolean
			' A missing move is never valid. Only the first possibleMoves entries are searched, so
			' that count must not exceed the array length, and matching goes through te.Equals.
			If te Is Nothing Then Return False

			For i As Integer = 0 To possibleMoves - 1
				Dim t As Te = possibleMoveArray(i)
				If te.Equals(t) Then
					Return True
				End If
			Next
			Return False
		End Function

		''' <summary>
		''' 指し手の最後の手を返す
		''' </summary>
		''' <param name="moveList"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function GetLastMove(ByVal moveList As List(Of Te)) As ShogiNextMove.Board.Te
			' Returns Nothing for an empty list instead of throwing.
			Dim te As Te = Nothing
			If moveList.Count > 0 Then
				te = moveList(moveList.Count - 1)
			End If
			Return te
		End Function

		Public Function IsNullMoveLast(ByVal moveList As List(Of Te)) As Boolean
			Dim ret As Boolean = False
			Dim te As Te
			te = GetLastMove(moveList)
			If te IsNot Nothing AndAlso te.IsNullMove Then
				ret = True
			End If
			Return ret
		End Function

		Public Function GetRealMoveCount(ByVal moveList As List(Of Te)) As Integer
			Dim ret As Integer
			ret = moveList.Count
			' Only a null move in the last slot is subtracted; for example, five entries ending in
			' a null move give 4, while null moves earlier in the list still count.
			If IsNullMoveLast(moveList) Then
				ret -= 1
			End If
			Return ret
		End Function
	End Module

	''' <summary>
	''' 駒を管理するクラス
	''' バイナリで値設定できます
	''' </summary>
	''' <remarks></remarks>
	Public Class Koma
		''' <summary>
		''' Side-free kind codes. A promoted code is reached through KomaUtil's table rather than a
		''' fixed offset, because TOKIN to NARI_GIN sit 9 above their base while UMA and RYU sit 8
		''' above theirs.
		''' </summary>
		Public Const C_FU As Byte = &H1
		Public Const C_KYO As Byte = &H2
		Public Const C_KEI As Byte = &H3
		Public Const C_GIN As Byte = &H4
		Public Const C_KIN As Byte = &H5
		Public Const C_KAKU As Byte = &H6
		Public Const C_HISYA As Byte = &H7
		''' <summary>
		''' 1–7 leaves out both king forms; 1–9 takes them in.
		''' </summary>
		Public Const C_MOCHIGOMA_MIN As Byte = &H1
		Public Const C_MOCHIGOMA_MAX As Byte = &H7
		Public Const C_OU As Byte = &H8
		Public Const C_GYOKU As Byte = &H9
		Public Const C_KOMABAKO_MIN As Byte = &H1
		Public Const C_KOMABAKO_MAX As Byte = &H9
		Public Const C_TOKIN As Byte = &HA
		Public Const C_NARI_KYO As Byte = &HB
		Public Const C_NARI_KEI As Byte = &HC
		Public Const C_NARI_GIN As Byte = &HD
		Public Const C_UMA As Byte = &HE
		Public Const C_RYU As Byte = &HF

		Public Const SENTE As Byte = &H0

		''' <summary>
		''' 持ち駒
		''' </summary>
		''' <remarks></remarks>
		Public Const SENTE_FU As Byte = &H1
		Public Const SENTE_KYO As Byte = &H2
		Public Const SENTE_KEI As Byte = &H3
		Public Const SENTE_GIN As Byte = &H4
		Public Const SENTE_KIN As Byte = &H5
		Public Const SENTE_KAKU As Byte = &H6
		Public Const SENTE_HISYA As Byte = &H7
		Public Const SENTE_OU As Byte = &H8
		Public Const SENTE_GYOKU As Byte = &H9

		''' <summary>
		''' 成り駒
		''' </summary>
		''' <remarks></remarks>
		Public Const SENTE_TOKIN As Byte = &HA       ' 'x1010
		Public Const SENTE_NARI_KYO As Byte = &HB    ' 'x1011
		Public Const SENTE_NARI_KEI As Byte = &HC    ' 'x1100
		Public Const SENTE_NARI_GIN As Byte = &HD    ' 'x1101
		Public Const SENTE_UMA As Byte = &HE         ' 'x1110
		Public Const SENTE_RYU As Byte = &HF         ' 'x1111

		''' <summary>
		''' Every gote value is its sente twin plus 0x10, so the side lives in the fifth bit.
		''' </summary>
		Public Const GOTE As Byte = &H10


		''' <summary>
		''' 持ち駒
		''' </summary>
		''' <remarks></remarks>
		Public Const GOTE_FU As Byte = &H11
		Public Const GOTE_KYO As Byte = &H12
		Public Const GOTE_KEI As Byte = &H13
		Public Const GOTE_GIN As Byte = &H14
		Public Const GOTE_KIN As Byte = &H15
		Public Const GOTE_KAKU As Byte = &H16
		Public Const GOTE_HISYA As Byte = &H17
		Public Const GOTE_OU As Byte = &H18
		Public Const GOTE_GYOKU As Byte = &H19


		''' <summary>
		''' 成り駒
		''' </summary>
		''' <remarks></remarks>
		Public Const GOTE_TOKIN As Byte = &H1A       ' 'x0001 1010
		Public Const GOTE_NARI_KYO As Byte = &H1B    ' 'x0001 1011
		Public Const GOTE_NARI_KEI As Byte = &H1C    ' 'x0001 1100
		Public Const GOTE_NARI_GIN As Byte = &H1D    ' 'x0001 1101
		Public Const GOTE_UMA As Byte = &H1E         ' 'x0001 1110
		Public Const GOTE_RYU As Byte = &H1F         ' 'x0001 1111

		''' <summary>
		''' The raw byte, where 0 means an empty square; every query below forwards it to KomaUtil.
		''' </summary>
		Public Property Value() As Byte
		Public Sub New(ByVal value As Byte)
			Me.Value = value
		End Sub

		''' <summary>
		''' 駒がないか？
		''' </summary>
		''' <returns>ない時True</returns>
		''' <remarks></remarks>
		Public Function IsEmpty() As Boolean
			Return 0 = Value
		End Function

		Public Shared Function Empty() As Koma
			Return New Koma(&H0)
		End Function


		''' <summary>
		''' 成り駒か？
		''' </summary>
		''' <returns>成り　ならばTrueを返します</returns>
		''' <remarks></remarks>
		Public Function IsPromoted() As Boolean
			Return KomaUtil.IsPromoted(Value)
		End Function

		''' <summary>
		''' 変身している時に元駒の種類を返す
		''' </summary>
		''' <returns></returns>
		''' <remarks>
		''' 玉は玉のまま
		''' </remarks>
		Public Function CapturedKomaKind() As Byte
			Return KomaUtil.CapturedKomaKind(Value)
		End Function

		''' <summary>
		''' 成れる駒か？
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function CanPromote() As Boolean
			Return KomaUtil.CanPromote(Value)
		End Function

		''' <summary>
		''' 成る
		''' </summary>
		''' <remarks></remarks>
		Public Sub Promote()
			Value = KomaUtil.PromoteKomaValue(Value)
		End Sub

		Public Function IsSente() As Boolean
			Return KomaUtil.IsSente(Value)
		End Function

		Public Function IsGote() As Boolean
			Return KomaUtil.IsGote(Value)
		End Function

		''' <summary>
		''' 駒の種類を返す
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function KomaKind() As Byte
			Return KomaUtil.KomaKind(Value)
		End Function

		''' <summary>
		''' 駒の種類 王/玉を区別しない
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function KomaKindGyokuToOu() As Byte
			Return KomaUtil.KomaKindGyokuToOu(Value)
		End Function

		''' <summary>
		''' 先手:0 or 後手:16 
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function Which() As Byte
			Return KomaUtil.Which(Value)
		End Function

		''' <summary>
		''' 先手・後手を反転する
		''' </summary>
		''' <remarks></remarks>
		Public Sub OppositeKoma()
			Value = KomaUtil.OppositeKoma(Value)
		End Sub

		''' <summary>
		''' 玉をを王にする
		''' </summary>
		''' <remarks></remarks>
		Public Sub GyokuToOu()
			Value = KomaUtil.GyokuToOu(Value)
		End Sub

		''' <summary>
		''' 駒を変身させる
		''' </summary>
		''' <remarks>玉は変わらない</remarks>
		Public Sub Toggle()
			' For pieces that can promote, this cycles unpromoted sente → promoted sente →
			' unpromoted gote → promoted gote → unpromoted sente. The else branch strips promotion
			' and adds the flipped side byte: sente TOKIN 0x0A gives FU 1 + 0x10 = GOTE_FU 0x11,
			' and sente KIN 5, which cannot promote, goes straight to 0x15.
			If Not IsPromoted() AndAlso CanPromote() Then
				Promote()
			Else
				Value = Me.CapturedKomaKind() + KomaUtil.OppositeKoma(Which)
			End If
		End Sub
	End Class

	Public Class KomaMoveDirection
		' default value 
		' Col   Row
		'  -1    -1
		'  -1     0
		'  -1    +1
		'   0    -1
		'   0    +1
		'  +1    -1
		'  +1     0
		'  +1    +1
		Private _col As Integer
		''' <summary>
		''' Column and row step for one move; when _line is set the step repeats, otherwise it is
		''' taken once.
		''' </summary>
		Private _row As Integer
		Private _line As Boolean
		Public ReadOnly Property Col() As Integer
			Get
				Return _col
			End Get
		End Property
		Public ReadOnly Property Row() As Integer
			Get
				Return _row
			End Get
		End Property

		''' <summary>
		''' 長い一連の駒か？
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public ReadOnly Property Line() As Boolean
			Get
				Return _line
			End Get
		End Property

		''' <summary>
		''' This form leaves Line False, so the step is taken only once.
		''' </summary>
		Public Sub New(ByVal col As Integer, ByVal row As Integer)
			Me._col = col
			Me._row = row
		End Sub
		Public Sub New(ByVal col As Integer, ByVal row As Integer, ByVal isLine As Boolean)
			Me._col = col
			Me._row = row
			_line = isLine
		End Sub
	End Class

	Public Class KomaMoveValidater

		Private Sub New()
			' Builds 32 direction lists (upper bound 31) indexed by the full piece byte. Entries 0
			' and 16 are empty. Entries 1–15 serve sente, with row -1 as forward, and 17–31 repeat
			' them for gote with every row sign flipped; for example, index 1 holds (0,-1) and
			' index 17 holds (0,1). The knight offsets (±1,-2) are single jumps, because only the
			' landing square is checked.
			direction = New KomaMoveDirection(31)() _
			{New KomaMoveDirection() {}, _
			New KomaMoveDirection() {New KomaMoveDirection(0, -1)}, _
			New KomaMoveDirection() {New KomaMoveDirection(0, -1, True)}, _
			New KomaMoveDirection() {New KomaMoveDirection(1, -2), New KomaMoveDirection(-1, -2)}, _
			New KomaMoveDirection() { _
				 New KomaMoveDirection(1, -1), _
				 New KomaMoveDirection(0, -1), _
				 New KomaMoveDirection(-1, -1), _
				 New KomaMoveDirection(1, 1), _
				 New KomaMoveDirection(-1, 1)}, _
			New KomaMoveDirection() {New KomaMoveDirection(1, -1), _
				 New KomaMoveDirection(0, -1), _
				 New KomaMoveDirection(-1, -1), _
				 New KomaMoveDirection(1, 0), _
				 New KomaMoveDirection(-1, 0), _
				 New KomaMoveDirection(0, 1)}, _
			New KomaMoveDirection() {New KomaMoveDirection(1, -1, True), _
				 New KomaMoveDirection(1, 1, True), _
				 New KomaMoveDirection(-1, -1, True), _
				 New KomaMoveDirection(-1, 1, True)}, _
			New KomaMoveDirection() {New KomaMoveDirection(0, 1, True), _
				 New KomaMoveDirection(0, -1, True), _
				 New KomaMoveDirection(1, 0, True), _
				 New KomaMoveDirection(-1, 0, True)}, _
			New KomaMoveDirection() {New KomaMoveDirection(1, -1), _
				 New KomaMoveDirection(0, -1), _
				 New KomaMoveDirection(-1, -1), _
				 New KomaMoveDirection(1, 0), _
				 New KomaMoveDirection(-1, 0), _
				 New KomaMoveDirection(1, 1), _
				 New KomaMoveDirection(0, 1), _
				 New KomaMoveDirection(-1, 1)}, _
			New KomaMoveDirection() {New KomaMoveDirection(1, -1), _
				 New KomaMoveDirection(0, -1), _
				 New KomaMoveDirection(-1, -1), _
				 New KomaMoveDirection(1, 0), _
				 New KomaMoveDirection(-1, 0), _
				 New KomaMoveDirection(1, 1), _
				 New KomaMoveDirection(0, 1), _
				 New KomaMoveDirection(-1, 1)}, _
			New KomaMoveDirection() {New KomaMoveDirection(1, -1), _
				 New KomaMoveDirection(0, -1), _
				 New KomaMoveDirection(-1, -1), _
				 New KomaMoveDirection(1, 0), _
				 New KomaMoveDirection(-1, 0), _
				 New KomaMoveDirection(0, 1)}, _
			New KomaMoveDirection() {New KomaMoveDirection(1, -1), _
				 New KomaMoveDirection(0, -1), _
				 New KomaMoveDirection(-1, -1), _
				 New KomaMoveDirection(1, 0), _
				 New KomaMoveDirection(-1, 0), _
				 New KomaMoveDirection(0, 1)}, _
			New KomaMoveDirection() {New KomaMoveDirection(1, -1), _
				 New KomaMoveDirection(0, -1), _
				 New KomaMoveDirection(-1, -1), _
				 New KomaMoveDirection(1, 0), _
				 New KomaMoveDirection(-1, 0), _
				 New KomaMoveDirection(0, 1)}, _
			New KomaMoveDirection() {New KomaMoveDirection(1, -1), _
				 New KomaMoveDirection(0, -1), _
				 New KomaMoveDirection(-1, -1), _
				 New KomaMoveDirection(1, 0), _
				 New KomaMoveDirection(-1, 0), _
				 New KomaMoveDirection(0, 1)}, _
			New KomaMoveDirection() {New KomaMoveDirection(1, -1, True), _
				 New KomaMoveDirection(1, 1, True), _
				 New KomaMoveDirection(-1, -1, True), _
				 New KomaMoveDirection(-1, 1, True), _
				 New KomaMoveDirection(0, -1), _
				 New KomaMoveDirection(1, 0), _
				 New KomaMoveDirection(-1, 0), _
				 New KomaMoveDirection(0, 1)}, _
			New KomaMoveDirection() {New KomaMoveDirection(0, 1, True), _
				 New KomaMoveDirection(0, -1, True), _
				 New KomaMoveDirection(1, 0, True), _
				 New KomaMoveDirection(-1, 0, True), _
				 New KomaMoveDirection(1, -1), _
				 New KomaMoveDirection(-1, -1), _
				 New KomaMoveDirection(1, 1), _
				 New KomaMoveDirection(-1, 1)}, _
			New KomaMoveDirection() {}, _
			New KomaMoveDirection() {New KomaMoveDirection(0, 1)}, _
			New KomaMoveDirection() {New KomaMoveDirection(0, 1, True)}, _
			New KomaMoveDirection() {New KomaMoveDirection(1, 2), _
				New KomaMoveDirection(-1, 2)}, _
			New KomaMoveDirection() {New KomaMoveDirection(1, 1), _
				New KomaMoveDirection(0, 1), _
				New KomaMoveDirection(-1, 1), _
				New KomaMoveDirection(1, -1), _
				New KomaMoveDirection(-1, -1)}, _
			New KomaMoveDirection() {New KomaMoveDirection(1, 1), _
				New KomaMoveDirection(0, 1), _
				New KomaMoveDirection(-1, 1), _
				New KomaMoveDirection(1, 0), _
				New KomaMoveDirection(-1, 0), _
				New KomaMoveDirection(0, -1)}, _
			New KomaMoveDirection() {New KomaMoveDirection(1, -1, True), _
				New KomaMoveDirection(1, 1, True), _
				New KomaMoveDirection(-1, -1, True), _
				New KomaMoveDirection(-1, 1, True)}, _
			New KomaMoveDirection() {New KomaMoveDirection(0, 1, True), _
				New KomaMoveDirection(0, -1, True), _
				New KomaMoveDirection(1, 0, True), _
				New KomaMoveDirection(-1, 0, True)}, _
			New KomaMoveDirection() {New KomaMoveDirection(1, 1), _
				New KomaMoveDirection(0, 1), _
				New KomaMoveDirection(-1, 1), _
				New KomaMoveDirection(1, 0), _
				New KomaMoveDirection(-1, 0), _
				New KomaMoveDirection(1, -1), _
				New KomaMoveDirection(0, -1), _
				New KomaMoveDirection(-1, -1)}, _
			New KomaMoveDirection() {New KomaMoveDirection(1, 1), _
				New KomaMoveDirection(0, 1), _
				New KomaMoveDirection(-1, 1), _
				New KomaMoveDirection(1, 0), _
				New KomaMoveDirection(-1, 0), _
				New KomaMoveDirection(1, -1), _
				New KomaMoveDirection(0, -1), _
				New KomaMoveDirection(-1, -1)}, _
			New KomaMoveDirection() {New KomaMoveDirection(1, 1), _
				New KomaMoveDirection(0, 1), _
				New KomaMoveDirection(-1, 1), _
				New KomaMoveDirection(1, 0), _
				New KomaMoveDirection(-1, 0), _
				New KomaMoveDirection(0, -1)}, _
			New KomaMoveDirection() {New KomaMoveDirection(1, 1), _
				New KomaMoveDirection(0, 1), _
				New KomaMoveDirection(-1, 1), _
				New KomaMoveDirection(1, 0), _
				New KomaMoveDirection(-1, 0), _
				New KomaMoveDirection(0, -1)}, _
			New KomaMoveDirection() {New KomaMoveDirection(1, 1), _
				New KomaMoveDirection(0, 1), _
				New KomaMoveDirection(-1, 1), _
				New KomaMoveDirection(1, 0), _
				New KomaMoveDirection(-1, 0), _
				New KomaMoveDirection(0, -1)}, _
			New KomaMoveDirection() {New KomaMoveDirection(1, 1), _
				New KomaMoveDirection(0, 1), _
				New KomaMoveDirection(-1, 1), _
				New KomaMoveDirection(1, 0), _
				New KomaMoveDirection(-1, 0), _
				New KomaMoveDirection(0, -1)}, _
			New KomaMoveDirection() {New KomaMoveDirection(1, -1, True), _
				New KomaMoveDirection(1, 1, True), _
				New KomaMoveDirection(-1, -1, True), _
				New KomaMoveDirection(-1, 1, True), _
				New KomaMoveDirection(0, -1), _
				New KomaMoveDirection(1, 0), _
				New KomaMoveDirection(-1, 0), _
				New KomaMoveDirection(0, 1)}, _
			New KomaMoveDirection() {New KomaMoveDirection(0, 1, True), _
				New KomaMoveDirection(0, -1, True), _
				New KomaMoveDirection(1, 0, True), _
				New KomaMoveDirection(-1, 0, True), _
				New KomaMoveDirection(1, -1), _
				New KomaMoveDirection(-1, -1), _
				New KomaMoveDirection(1, 1), _
				New KomaMoveDirection(-1, 1)}}
		End Sub

		Public Function IsValidate(ByVal kyokumen As Kyokumen, ByVal te As Te) As Boolean


			' Drops follow different rules, so they leave before any direction lookup.
			If te.FromLocation.IsMochigoma Then
				Return IsValidatePut(kyokumen, te)
			End If

			' The reachable squares come from the piece value carried by the move, side bit
			' included, so a gote move uses the mirrored entries 17 to 31. A promoting move
			' already carries the promoted piece, so it moves as the piece it was.
			Dim koma As Byte = te.Piece.Value
			If te.Promote Then koma = te.Piece.CapturedKomaKind() + te.Which
			' Gote example: a promoting move whose piece is 0x1D maps through CapturedKomaKind to
			' kind 4, and adding a te.Which of 0x10 gives 0x14, so the gote silver's directions
			' are used.
			Dim locations() As KomaLocation = GetToLocation(kyokumen, te.FromLocation, koma)
			For Each location As KomaLocation In locations
				' GetToLocation includes the first occupied square on each path whatever its side,
				' so a match passes only when that square is empty or holds the other side's
				' piece; reachability and this check alone decide the result.
				If location.Col = te.ToLocation.Col AndAlso location.Row = te.ToLocation.Row Then
					' 同じ場所にある場合、局面のその場所の味方駒では無いこと
					If Not kyokumen.GetMasu(location).IsEmpty() AndAlso kyokumen.GetMasu(location).Which = te.Which Then
						Return False
					Else
						Return True
					End If
				End If
			Next
			Return False

		End Function

		''' <summary>
		''' Is To location valid?
		''' </summary>
		''' <param name="tocol"></param>
		''' <param name="torow"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Private Function IsValidToLocation(ByVal tocol As Integer, ByVal torow As Integer) As Boolean
			' Board squares run 1 to 9 in both column and row.
			Return 1 <= tocol AndAlso tocol <= 9 AndAlso 1 <= torow AndAlso torow <= 9
		End Function

		''' <summary>
		''' For all Masu
		''' </summary>
		''' <param name="kyokumen"></param>
		''' <param name="fromLocation"></param>
		''' <param name="komaValue"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function GetToLocation(ByVal kyokumen As Kyokumen, ByVal fromLocation As KomaLocation, ByVal komaValue As Byte) As KomaLocation()
			' komaValue must be within 0–31 or the index fails. Values 0 and 16 yield no squares,
			' and results follow the direction table's order.
			Dim d() As KomaMoveDirection = direction(komaValue)
			Dim locationlist As New List(Of KomaLocation)

			For Each di As KomaMoveDirection In d
				locationlist.AddRange(GetToLocationsLine(kyokumen, fromLocation, di))
			Next
			Return locationlist.ToArray()
		End Function

		Public Function GetToLocationsLine(ByVal kyokumen As Kyokumen, ByVal fromLocation As KomaLocation, ByVal d As KomaMoveDirection) As KomaLocation()
			' col row への駒の候補
			Dim locationlist As New List(Of KomaLocation)
			Dim col As Integer = fromLocation.Col
			Dim row As Integer = fromLocation.Row
			Dim i As Integer = 1
			' The first step is always taken. Further steps need Line and stop after 8, the
			' longest run along a 9-square side.
			While (i = 1) OrElse (i < 9 AndAlso d.Line)
				col += d.Col
				row += d.Row
				If IsValidToLocation(col, row) Then
					locationlist.Add(New KomaLocation(col, row))
				Else
					' Stepping off the board ends the walk without adding that square.
					Exit While
				End If


				' 障害物があるか。味方駒の可能性もある。
				If Not kyokumen.GetMasu(New KomaLocation(col, row)).IsEmpty Then
					Exit While
				End If
				i += 1
			End While
			Return locationlist.ToArray()
		End Function


		Private Function IsValidatePut(ByVal kyokumen As Kyokumen, ByVal te As Te) As Boolean
			Dim location As KomaLocation = te.ToLocation
			' Checks run in order and the first failure returns False: an occupied target,
			' te.MustPromote, te.Promote, and, for a pawn drop, any pawn already counted in that
			' column by KyokumenUtil.CountFuInCol for the same piece value.
			If Not kyokumen.GetMasu(location).IsEmpty Then
				' 駒がある場所には置けない
				Return False
			ElseIf te.MustPromote Then
				Return False
			ElseIf te.Promote Then
				' 成駒は打てない
				Return False
			ElseIf te.KomaKind = ShogiNextMove.Board.Koma.C_FU Then
				' 二歩は禁止
				If KyokumenUtil.CountFuInCol(kyokumen, location.Col, te.Piece.Value) >= 1 Then
					Return False
				End If
			End If
			Return True
		End Function

		''' <summary>
		''' Built once when the class is first used. The constructor is private, so GetInstance is
		''' the only way to reach the shared direction table.
		''' </summary>
		Private Shared _instance As New KomaMoveValidater
		Public Shared Function GetInstance() As KomaMoveValidater
			Return _instance
		End Function

		Private direction()() As KomaMoveDirection
	End Class

	Public Class KomaUtil

		''' <summary>
		''' Indexed by piece value from 0 to 23 (up to GOTE_HISYA). Each entry is the promoted value
		''' with the side bit kept, or 0 where the piece cannot promote, such as KIN, both kings and
		''' values that are already promoted.
		''' </summary>
		Private Shared promoteKoma As Byte() = New Byte() {0, 10, 11, 12, 13, 0, 14, 15, 0, 0, 0, 0, 0, 0, 0, 0, 0, 26, 27, 28, 29, 0, 30, 31}
		''' <summary>
		''' promotedKoma?
		''' </summary>
		''' <returns>True or False</returns>
		''' <remarks></remarks>
		Public Shared Function IsPromoted(ByVal komaValue As Byte) As Boolean
			' 0 is excluded first because the table itself holds zeros. Otherwise a value counts
			' as promoted when it appears as an entry: 0x1A is found at index 17, so it is True,
			' while 5 is not found.
			If komaValue = &H0 Then
				Return False
			End If
			Return promoteKoma.Contains(komaValue)
		End Function
		Public Shared Function CapturedKomaKind(ByVal komaValue As Byte) As Byte
			' Maps the side-free value back to its unpromoted kind, leaving kings unchanged and 0
			' as 0; the result carries no side bit. Example: gote UMA 0x1E minus 0x10 is 14, which
			' maps to C_KAKU 6. Values must stay below 0x20 to fit the 16 entries.
			Dim normalKoma As Byte() = New Byte() {Koma.SENTE, Koma.C_FU, Koma.C_KYO, Koma.C_KEI, Koma.C_GIN, Koma.C_KIN, Koma.C_KAKU, Koma.C_HISYA, Koma.C_OU, Koma.C_GYOKU, Koma.C_FU, Koma.C_KYO, Koma.C_KEI, Koma.C_GIN, Koma.C_KAKU, Koma.C_HISYA}
			Dim komaWhich As Byte = Which(komaValue)
			Return normalKoma(komaValue - komaWhich)
		End Function

		''' <summary>
		''' 引数の駒は成れるか？
		''' </summary>
		''' <param name="KomaValue"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Shared Function CanPromote(ByVal KomaValue As Byte) As Boolean
			' True only for values 1–23 whose table entry is nonzero. GOTE_GIN 0x14 maps to 29 and
			' is True, KIN 5 maps to 0 and is False, and promoted 0x1D lies past the table's end
			' and is also False.
			If _
			 ( _
				 (Not (KomaValue < Koma.C_FU OrElse promoteKoma.Length <= KomaValue)) AndAlso _
				 (Not (promoteKoma(KomaValue) = 0)) _
			 ) Then
				Return True
			Else
				Return False
			End If

		End Function

		''' <summary>
		''' 成れる駒を成る
		''' </summary>
		''' <param name="komaValue"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Shared Function PromoteKomaValue(ByVal komaValue As Byte) As Byte
			Dim ret As Byte
			System.Diagnostics.Debug.Assert(1 <= komaValue AndAlso komaValue <= promoteKoma.Length - 1)
			' The gote half of the table already holds gote results (0x17 gives 0x1F), so no side
			' adjustment is needed; callers should check CanPromote first so the asserts hold.
			ret = promoteKoma(komaValue)
			System.Diagnostics.Debug.Assert(0 <> ret)
			Return ret
		End Function

		''' <summary>
		''' 先手の駒かどうかを返します。
		''' </summary>
		''' <param name="komaValue"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Shared Function IsSente(ByVal komaValue As Byte) As Boolean
			' An empty 0 counts as sente, since the only test is against 0x10.
			Return komaValue < Koma.GOTE
		End Function

		''' <summary>
		''' 後手の駒かどうか
		''' </summary>
		''' <param name="komaValue"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Shared Function IsGote(ByVal komaValue As Byte) As Boolean
			Return komaValue >= Koma.GOTE
		End Function

		''' <summary>
		''' 駒の種類を返します。
		''' </summary>
		''' <param name="komaValue"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Shared Function KomaKind(ByVal komaValue As Byte) As Byte

			If IsGote(komaValue) Then
				' Only the side bit is removed and promoted values stay promoted, unlike
				' CapturedKomaKind; GOTE_TOKIN 0x1A gives 10.
				Return komaValue - Koma.GOTE
			End If
			Return komaValue

		End Function

		''' <summary>
		''' 玉将、王将を区別しない駒の種類を返します。
		''' </summary>
		''' <param name="komaValue"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Shared Function KomaKindGyokuToOu(ByVal komaValue As Byte) As Byte
			' Example: GOTE_GYOKU 0x19 becomes 0x18, and then kind 8.
			Return KomaKind(GyokuToOu(komaValue))
		End Function

		''' <summary>
		''' 先手
		''' </summary>
		''' <param name="komaValue"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Shared Function Which(ByVal komaValue As Byte) As Byte
			' Returns the side byte itself, so callers can add it to a side-free kind to rebuild a
			' full value, as Toggle and IsValidate do.
			If IsGote(komaValue) Then
				Return Koma.GOTE
			End If
			Return Koma.SENTE
		End Function

		''' <summary>
		''' 先手・後手を反転する
		''' </summary>
		''' <param name="komaValue"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Shared Function OppositeKoma(ByVal komaValue As Byte) As Byte
			' Also applied to the side byte from Which, turning 0 into 0x10 and back; this means
			' an empty 0 becomes 0x10.
			If komaValue >= Koma.GOTE Then
				Return komaValue - Koma.GOTE
			End If
			Return komaValue + Koma.GOTE
		End Function

		''' <summary>
		''' 玉を王に変換する
		''' </summary>
		''' <param name="komaValue"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Shared Function GyokuToOu(ByVal komaValue As Byte) As Byte
			' Only 0x09 and 0x19 change; every other value, including both OU forms, passes
			' through unchanged.
			If komaValue = Koma.GOTE_GYOKU Then
				Return Koma.GOTE_OU
			ElseIf komaValue = Koma.C_GYOKU Then
				Return Koma.C_OU
			End If
			Return komaValue
		End Function

	End Class

End Namespace
