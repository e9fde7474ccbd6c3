' Holds a shogi position: the board squares as Koma objects in a flat array, in-hand counts for
' each side, the side to move and a free-text comment. Edit applies a Te in two steps. It first
' takes the piece from its source (hand, square or piece box), then places it at its destination,
' sending any captured piece to the mover's hand. Move does the same and then flips Turn.
' KyokumenHaichiComp compares a position's squares with a HaichiBase layout. KyokumenUtil checks
' whether one side has two pieces of kind Koma.C_OU, or two SENTE_FU or GOTE_FU pieces in one
' column.
Option Strict On

Namespace Board
    Public Class Kyokumen
        Public Turn As Byte

        Private _masu As Koma()
        ''' <summary>
        ''' Indexed directly by kind 1 to 7; the array holds indexes 0 to 7, so index 0 is never
        ''' read by the hand accessors but is still compared by Equals.
        ''' </summary>
        Private _senteHand(7) As Integer
        Private _goteHand(7) As Integer
        Public Property Comment As String

        Public Sub New()
            Initialize(New ShogiNextMove.Board.Haichi.Hirate)
        End Sub

        Public Sub New(haichi As Board.Haichi.HaichiBase)
            Initialize(haichi)
        End Sub

        ''' <summary>
        ''' Builds fresh Koma objects and cloned hand arrays, so editing the copy leaves the
        ''' original untouched; Comment is not carried over.
        ''' </summary>
        Public Sub New(org As Kyokumen)
            Me.Turn = org.Turn
            Me._masu = CreateMasuArray(org._masu)
            Me._senteHand = CType(org._senteHand.Clone(), Integer())
            Me._goteHand = CType(org._goteHand.Clone(), Integer())
        End Sub

        ''' <summary>
        ''' Replaces only the squares from the layout; hands, Turn and Comment keep their current
        ''' values.
        ''' </summary>
        Public Sub Initialize(h As ShogiNextMove.Board.Haichi.HaichiBase)
            _masu = CreateMasuArray(h.MasuArray)
        End Sub

        ''' <summary>
        ''' Creates one Koma per byte in the layout's order, so GetMasu's index formula applies to
        ''' the layout bytes as well.
        ''' </summary>
        Private Function CreateMasuArray(masu As Byte()) As Koma()
            Dim lst As New List(Of Koma)
            For Each c In masu
                lst.Add(New Koma(c))
            Next
            Return lst.ToArray
        End Function

        ''' <summary>
        ''' Copies by value, so the new array shares no Koma with the source.
        ''' </summary>
        Private Function CreateMasuArray(orgKomaMasu As Koma()) As Koma()
            Dim lst As New List(Of Koma)
            For Each c In orgKomaMasu
                lst.Add(New Koma(c.Value))
            Next
            Return lst.ToArray
        End Function

        ''' <summary>
        ''' Any value other than Koma.SENTE becomes Koma.SENTE.
        ''' </summary>
        Public Sub ToggleTurn()
            If Me.Turn = Koma.SENTE Then
                Me.Turn = Koma.GOTE
            Else
                Me.Turn = Koma.SENTE
            End If
        End Sub

        Public Function IsSente() As Boolean
            Return Me.Turn = Koma.SENTE
        End Function

        Public Function IsGote() As Boolean
            Return Me.Turn = Koma.GOTE
        End Function

        Public Function GetMasu(col As Integer, row As Integer) As Koma
            Return GetMasu(New KomaLocation(col, row))
        End Function

        Public Function GetMasu(l As KomaLocation) As Koma
            Dim c = l.Col
            Dim r = l.Row
            System.Diagnostics.Debug.Assert(1 <= r AndAlso r <= 9)
            System.Diagnostics.Debug.Assert(1 <= c AndAlso r <= 9)
            ' Squares are stored row by row with column 9 first: column 9, row 1 is index 0;
            ' column 1, row 1 is index 8; column 1, row 9 is index 80 (8 * 9 + 0).
            Return Me._masu((r - 1) * 9 + (9 - c))
        End Function

        Friend Sub SetMasu(col As Integer, row As Integer, koma As Koma)
            SetMasu(New KomaLocation(col, row), koma)
        End Sub

        Friend Sub SetMasu(l As KomaLocation, koma As Koma)
            Dim c = l.Col
            Dim r = l.Row
            System.Diagnostics.Debug.Assert(1 <= r AndAlso r <= 9)
            System.Diagnostics.Debug.Assert(1 <= c AndAlso r <= 9)
            ' Uses the same index scheme as GetMasu; the stored Koma is the caller's instance, not
            ' a copy.
            Me._masu((r - 1) * 9 + (9 - c)) = koma
        End Sub

        ''' <summary>
        ''' Default property: kyokumen(v) reads sente's count at raw index v, without the KomaUtil
        ''' mapping that Hand applies.
        ''' </summary>
        Default Public ReadOnly Property SenteHand(komaValue As Byte) As Integer
            Get
                System.Diagnostics.Debug.Assert(1 <= komaValue AndAlso komaValue <= 7)
                Return Me._senteHand(komaValue)
            End Get
        End Property

        Public ReadOnly Property GoteHand(komaValue As Byte) As Integer
            Get
                System.Diagnostics.Debug.Assert(1 <= komaValue AndAlso komaValue <= 7)
                Return Me._goteHand(komaValue)
            End Get
        End Property


        Public Sub AppendComment(line As String)
            If String.IsNullOrEmpty(Me.Comment) Then
                Me.Comment = line
            Else
                Me.Comment += Environment.NewLine
                Me.Comment += line
            End If
        End Sub

        ''' <summary>
        ''' Keyed by a piece value that carries its side. KomaUtil.CapturedKomaKind reduces it to a
        ''' kind index 1 to 7, and KomaUtil.IsSente chooses the sente or gote array. Because getter
        ''' and setter map the key the same way, Edit and KomabakoCounts can apply -= and += to it
        ''' directly.
        ''' </summary>
        Public Property Hand(KomaValueWithWhich As Byte) As Integer
            Get
                Dim c = KomaUtil.CapturedKomaKind(KomaValueWithWhich)
                System.Diagnostics.Debug.Assert(1 <= c AndAlso c <= 7)
                If KomaUtil.IsSente(KomaValueWithWhich) Then
                    Return Me._senteHand(c)
                Else
                    Return Me._goteHand(c)
                End If
            End Get
            Set(value As Integer)
                Dim c = KomaUtil.CapturedKomaKind(KomaValueWithWhich)
                System.Diagnostics.Debug.Assert(1 <= c AndAlso c <= 7)
                If KomaUtil.IsSente(KomaValueWithWhich) Then
                    Me._senteHand(c) = value
                Else
                    Me._goteHand(c) = value
                End If
            End Set
        End Property

        Public Sub Edit(te As ShogiNextMove.Board.Te)
            Dim toLocation = te.ToLocation
            Dim fromLocation = te.FromLocation
            Dim piece = te.Piece

            ' Source step: a piece-box source removes nothing, a drop from hand to board lowers
            ' that piece's hand count, and a board source empties the square.
            If fromLocation.IsKomaBako Then
            ElseIf fromLocation.IsMochigoma AndAlso (Not toLocation.IsMochigoma) Then
                Me.Hand(piece.Value) -= 1
            ElseIf fromLocation.IsMochigoma Then
                ' A hand-to-hand move carries the value of the receiving side, so it leaves the
                ' other side's hand.
                Me.Hand(KomaUtil.OppositeKoma(piece.Value)) -= 1
            ElseIf fromLocation.IsMasu Then
                Me.SetMasu(fromLocation, Koma.Empty)
            End If

            'To
            If toLocation.IsKomaBako Then
            ElseIf toLocation.IsMochigoma Then
                Me.Hand(piece.Value) += 1
            ElseIf toLocation.IsMasu Then
                Dim cap = Me.GetMasu(toLocation)
                If Not cap.IsEmpty Then
                    Me.Hand(cap.CapturedKomaKind + te.Which) += 1
                End If
                Me.SetMasu(toLocation, piece)
            End If
        End Sub

        '手を指し,手番を登録
        Public Sub Move(te As ShogiNextMove.Board.Te)
            ' Edit never reads or changes Turn, so calling Edit directly alters the position but
            ' leaves the side to move as it was.
            Me.Edit(te)
            Me.ToggleTurn()
        End Sub

        ''' <summary>
        ''' Starts from a fixed total for each kind index 1 to 9, then subtracts the pieces in both
        ''' hands and on the board; what is left is the piece-box count. For example, index 1 starts
        ''' at 18; with two such pieces in sente's hand and five on the board, v(1) becomes 11.
        ''' Index 0 stays 0.
        ''' </summary>
        Public Function KomabakoCounts() As Integer()
            Dim v(9) As Integer
            v(0) = 0
            v(1) = 18
            v(2) = 4
            v(3) = 4
            v(4) = 4
            v(5) = 4
            v(6) = 2
            v(7) = 2
            v(8) = 1
            v(9) = 1

            ' Adding Koma.SENTE or Koma.GOTE to the kind builds side-tagged keys, so Hand reads
            ' each side's array in turn.
            For b As Byte = Koma.C_MOCHIGOMA_MIN To Koma.C_MOCHIGOMA_MAX
                v(b) -= Me.Hand(b + Koma.SENTE)
                v(b) -= Me.Hand(b + Koma.GOTE)
            Next

            '盤上の駒
            For Each m In Me._masu
                If Not m.IsEmpty Then
                    Dim k = m.CapturedKomaKind
                    v(k) -= 1
                End If
            Next

            Return v
        End Function

        ''' <summary>
        ''' Compares square values position by position, then both hand arrays entry by entry,
        ''' stopping at the first difference; Turn and Comment are not compared.
        ''' </summary>
        Public Overloads Function Equals(org As Kyokumen) As Boolean
            If Me._masu.Count <> org._masu.Count Then
                Return False
            End If
            For i = 0 To Me._masu.Count - 1
                If Me._masu(i).Value <> org._masu(i).Value Then
                    Return False
                End If
            Next

            For i = 0 To Me._senteHand.Count - 1
                If Me._senteHand(i) <> org._senteHand(i) Then
                    Return False
                End If
            Next

            For i = 0 To Me._goteHand.Count - 1
                If Me._goteHand(i) <> org._goteHand(i) Then
                    Return False
                End If
            Next

            Return True
        End Function
    End Class

    Public Class KyokumenHaichiComp

        ''' <summary>
        ''' Checks only the board: each of the 81 squares must hold the same value as the layout's
        ''' indexer at that column and row; hands are not looked at.
        ''' </summary>
        Public Shared Function HaichiIsEqual(kyokumen As Kyokumen, haichi As ShogiNextMove.Board.Haichi.HaichiBase) As Boolean
            For col As Integer = 1 To 9
                For row As Integer = 1 To 9
                    If kyokumen.GetMasu(New KomaLocation(col, row)).Value <> haichi(col, row) Then
                        Return False
                    End If
                Next
            Next
            Return True
        End Function

    End Class


    Public Class KyokumenUtil

        ''' <summary>
        ''' Counts, per side, the squares whose KomaKindGyokuToOu equals Koma.C_OU, and returns True
        ''' when either side has two or more.
        ''' </summary>
        Public Shared Function IsOuGyokuInSamePlayer(kyokumen As Kyokumen) As Boolean
            Dim senteCount As Integer = 0
            Dim goteCount As Integer = 0
            For col As Integer = 1 To 9
                For row As Integer = 1 To 9
                    Dim l = New KomaLocation(col, row)
                    Dim m = kyokumen.GetMasu(l)
                    If m.KomaKindGyokuToOu = Koma.C_OU Then
                        If m.IsSente Then
                            senteCount += 1
                        End If
                        If m.IsGote Then
                            goteCount += 1
                        End If
                    End If
                Next
            Next
            If 2 <= senteCount Then
                Return True
            ElseIf 2 <= goteCount Then
                Return True
            Else
                Return False
            End If
        End Function

        '二歩検査
        Public Shared Function IsNifu(kyokumen As Kyokumen) As Boolean
            For col As Integer = 1 To 9
                If IsNifuInCol(kyokumen, col, Koma.SENTE_FU) Then
                    Return True
                End If
                If IsNifuInCol(kyokumen, col, Koma.GOTE_FU) Then
                    Return True
                End If
            Next
            Return False
        End Function

        Private Shared Function IsNifuInCol(kyokumen As Kyokumen, col As Integer, which As Byte) As Boolean
            Return (2 <= CountFuInCol(kyokumen, col, which))
        End Function

        ''' <summary>
        ''' Matches the exact piece value passed in, so a square holding any other value is not
        ''' counted.
        ''' </summary>
        Public Shared Function CountFuInCol(kyokumen As Kyokumen, col As Integer, which As Byte) As Integer
            Dim i As Integer = 0
            For row As Integer = 1 To 9
                Dim l = New KomaLocation(col, row)
                Dim m = kyokumen.GetMasu(l)
                If m.Value = which Then
                    i += 1
                End If
            Next
            Return i
        End Function

    End Class

End Namespace
