' Describes one move: a from and a to KomaLocation, the moved Koma, a promotion flag, and a
' NullMoveType for moves that are not piece moves. Direction properties such as IsFromRight and
' IsUp read column and row changes from the mover's side, with the comparison reversed for gote.
' CanPromote and MustPromote test the rows involved. Kyokumen.Edit consumes FromLocation,
' ToLocation and Piece, so the Piece stored here is what lands on the board.
Namespace Board
    Public Class Te
        Public Property FromLocation As KomaLocation
        Public Property ToLocation As KomaLocation
        Public Property Piece As Koma
        Private _promote As Boolean = False

        ''' <summary>
        ''' Setting True also promotes Piece if it is not yet promoted. Setting False leaves Piece
        ''' unchanged, so the flag and the piece can disagree after a reset.
        ''' </summary>
        Public Property Promote As Boolean
            Get
                Return Me._promote
            End Get
            Set(value As Boolean)
                Me._promote = value
                If value AndAlso (Not Me.Piece.IsPromoted) Then
                    Me.Piece.Promote()
                End If
            End Set
        End Property

        Public Property NullMoveType As NullMoveType

        Public ReadOnly Property IsNullMove As Boolean
            Get
                Return Me.NullMoveType <> NullMoveType.NotNullMove
            End Get
        End Property

        ''' <summary>
        ''' Both ends must be board squares; drops and piece-box moves make the direction and
        ''' promotion checks below return False.
        ''' </summary>
        Public ReadOnly Property IsMasu As Boolean
            Get
                Return Me.FromLocation.IsMasu() AndAlso Me.ToLocation.IsMasu()
            End Get
        End Property

        Public ReadOnly Property IsSente As Boolean
            Get
                Return Me.Piece.IsSente
            End Get
        End Property

        Public ReadOnly Property IsGote As Boolean
            Get
                Return Me.Piece.IsGote
            End Get
        End Property

        Public ReadOnly Property Which As Byte
            Get
                Return Me.Piece.Which()
            End Get
        End Property

        Public ReadOnly Property KomaKind As Byte
            Get
                Return Me.Piece.KomaKind()
            End Get
        End Property

        Public ReadOnly Property IsVertical As Boolean
            Get
                Return Me.FromLocation.Col = Me.ToLocation.Col
            End Get
        End Property

        Public ReadOnly Property IsHorizontal As Boolean
            Get
                Return Me.FromLocation.Row = Me.ToLocation.Row
            End Get
        End Property

        '以下 升/降 共通
        Public ReadOnly Property IsFromRight As Boolean
            Get
                If Not Me.IsMasu Then
                    Return False
                End If
                If Me.IsSente AndAlso (Me.FromLocation.Col < Me.ToLocation.Col) Then
                    Return True
                End If
                If Me.IsGote AndAlso (Me.FromLocation.Col > Me.ToLocation.Col) Then
                    Return True
                End If
                Return False
            End Get
        End Property

        Public ReadOnly Property IsFromLeft As Boolean
            Get
                If Not Me.IsMasu Then
                    Return False
                End If
                If Me.IsSente AndAlso (Me.FromLocation.Col > Me.ToLocation.Col) Then
                    Return True
                ElseIf Me.IsGote AndAlso (Me.FromLocation.Col < Me.ToLocation.Col) Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Sente moves up when the row number falls, gote when it rises: sente from row 7 to row 6
        ''' gives True, while the same move by gote gives False.
        ''' </summary>
        Public ReadOnly Property IsUp As Boolean
            Get
                If Not Me.IsMasu Then
                    Return False
                End If
                If Me.IsSente AndAlso (Me.FromLocation.Row > Me.ToLocation.Row) Then
                    Return True
                ElseIf Me.IsGote AndAlso (Me.FromLocation.Row < Me.ToLocation.Row) Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        Public ReadOnly Property IsDown As Boolean
            Get
                If Not Me.IsMasu Then
                    Return False
                End If
                If Me.IsSente AndAlso (Me.FromLocation.Row < Me.ToLocation.Row) Then
                    Return True
                ElseIf Me.IsGote AndAlso (Me.FromLocation.Row > Me.ToLocation.Row) Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property


        ''' <summary>
        ''' Both ends default to the in-hand location and the Koma to value 0; Promote goes through
        ''' its setter, which does nothing for False.
        ''' </summary>
        Public Sub New()
            Me.FromLocation = New KomaLocation(0, 0)
            Me.ToLocation = New KomaLocation(0, 0)
            Me.Piece = New Koma(0)
            Me.Promote = False
            Me.NullMoveType = NullMoveType.NotNullMove
        End Sub

        ''' <summary>
        ''' Writes _promote directly, so the Koma keeps komaValue as given even when isPromote is
        ''' True.
        ''' </summary>
        Public Sub New(fromLocation As KomaLocation, tolocation As KomaLocation, komaValue As Byte, isPromote As Boolean)
            Me.FromLocation = fromLocation
            Me.ToLocation = tolocation
            Me.Piece = New Koma(komaValue)
            Me._promote = isPromote
            Me.NullMoveType = NullMoveType.NotNullMove
        End Sub

        ''' <summary>
        ''' FromLocation and ToLocation stay Nothing; only Piece, built from which, and NullMoveType
        ''' are set.
        ''' </summary>
        Public Sub New(type As NullMoveType, which As Byte)
            Me.Piece = New Koma(which)
            Me.NullMoveType = type
        End Sub

        Public Sub New(orgTe As Te)
            If Not orgTe.IsNullMove Then
                Me.FromLocation = New KomaLocation(orgTe.FromLocation)
                Me.ToLocation = New KomaLocation(orgTe.ToLocation)
                Me.Piece = New Koma(orgTe.Piece.Value)
                ' Writes the field directly, so the copy keeps the piece and the flag as they are.
                Me._promote = orgTe.Promote
                Me.NullMoveType = NullMoveType.NotNullMove
            Else
                ' A null move shares the original's Piece instance, whereas the other branch
                ' builds a new Koma.
                Me.Piece = orgTe.Piece
                Me.NullMoveType = orgTe.NullMoveType
            End If
        End Sub

        ''' <summary>
        ''' Two piece moves match on both locations, piece value and Promote, and two null moves
        ''' match on NullMoveType alone; a piece move never equals a null move.
        ''' </summary>
        Public Overloads Function Equals(comp As Te) As Boolean
            If Not comp.IsNullMove AndAlso Not Me.IsNullMove Then
                If comp.FromLocation.Col = Me.FromLocation.Col AndAlso comp.FromLocation.Row = Me.FromLocation.Row _
                    AndAlso comp.ToLocation.Row = Me.ToLocation.Row AndAlso comp.ToLocation.Col = Me.ToLocation.Col _
                    AndAlso comp.Piece.Value = Me.Piece.Value AndAlso comp.Promote = Me.Promote Then
                    Return True
                End If
            ElseIf comp.IsNullMove AndAlso Me.IsNullMove Then
                Return (comp.NullMoveType = Me.NullMoveType)
            End If
            Return False
        End Function

        ''' <summary>
        ''' Compares the two moves' starting columns according to this move's side: for sente,
        ''' starting in column 2 is righter than column 4; for gote, the reverse.
        ''' </summary>
        Public Function IsFromRighter(comp As Te) As Boolean
            Return _
                (Me.IsSente AndAlso (Me.FromLocation.Col < comp.FromLocation.Col)) _
                OrElse _
                (Me.IsGote AndAlso (Me.FromLocation.Col > comp.FromLocation.Col))
        End Function


        ''' <summary>
        ''' Requires a board move and a piece that can promote. Then, for sente, either end in rows
        ''' 1 to 3 is enough, and for gote, either end in rows 7 to 9. So sente moving from row 2 to
        ''' row 5 can promote, as can sente moving from row 4 to row 3.
        ''' </summary>
        Public Function CanPromote() As Boolean
            If Not Me.IsMasu Then
                Return False
            End If
            If Not Me.Piece.CanPromote Then
                Return False
            End If

            If Me.IsSente() AndAlso ((1 <= Me.ToLocation.Row AndAlso Me.ToLocation.Row <= 3) OrElse (1 <= Me.FromLocation.Row AndAlso Me.FromLocation.Row <= 3)) Then
                Return True
            ElseIf Me.IsGote AndAlso ((7 <= Me.ToLocation.Row AndAlso Me.ToLocation.Row <= 9) OrElse (7 <= Me.FromLocation.Row AndAlso Me.FromLocation.Row <= 9)) Then '行先か行元のいずれかが敵陣ならTrue
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Checks exact values on the last rows: SENTE_FU and SENTE_KYO on row 1, and SENTE_KEI on
        ''' rows 1 or 2. For gote, GOTE_FU and GOTE_KYO are checked on row 9, and GOTE_KEI on rows 8
        ''' or 9. ToLocation is not checked for being a square.
        ''' </summary>
        Public Function MustPromote() As Boolean
            If (Me.Piece.Value = Koma.SENTE_FU OrElse Koma.SENTE_KYO = Me.Piece.Value) AndAlso Me.ToLocation.Row = 1 Then
                Return True
            End If

            If (Koma.SENTE_KEI = Me.Piece.Value) AndAlso (Me.ToLocation.Row = 2 OrElse Me.ToLocation.Row = 1) Then
                Return True
            End If

            If (Koma.GOTE_FU = Me.Piece.Value OrElse Koma.GOTE_KYO = Me.Piece.Value) AndAlso Me.ToLocation.Row = 9 Then
                Return True
            End If

            If (Koma.GOTE_KEI = Me.Piece.Value) AndAlso (Me.ToLocation.Row = 8 OrElse ToLocation.Row = 9) Then
                Return True
            End If
            Return False
        End Function
    End Class
End Namespace
