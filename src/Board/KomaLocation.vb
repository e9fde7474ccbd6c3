' Represents a position on a 9-by-9 board as a column and row pair, with two sentinel pairs: (0,
' 0) for a piece in hand and (-1, -1) for the piece box. ParseLocation turns two-digit text into a
' location. IsMochigoma, IsKomaBako and IsMasu let callers branch on which of the three kinds a
' location is. Locations have no setters, so they do not change after construction.
Namespace Board
    Public Class KomaLocation
        Private _row As Integer
        Private _col As Integer

        ''' <summary>
        ''' Compares by value, so separately built instances for the same square are equal.
        ''' </summary>
        Public Overloads Function Equals(org As KomaLocation) As Boolean
            Return Me.Row = org.Row AndAlso Me.Col = org.Col
        End Function

        ''' <summary>
        ''' Reads the first character as the column and the second as the row, so "76" gives column
        ''' 7, row 6. Text "00" yields the in-hand location; any other pair needs both digits in 1
        ''' to 9. A non-digit or out-of-range pair returns Nothing after a debug assertion. The
        ''' piece-box pair cannot be parsed, since each part is a single digit.
        ''' </summary>
        Public Shared Function ParseLocation(text As String) As KomaLocation
            System.Diagnostics.Debug.Assert(text.Length = 2)
            Dim col As Integer
            If Not Integer.TryParse(text.Substring(0, 1), col) Then
                System.Diagnostics.Debug.Assert(False)
                Return Nothing
            End If
            System.Diagnostics.Debug.Assert(0 <= col AndAlso col <= 9)
            Dim row As Integer
            If Not Integer.TryParse(text.Substring(1, 1), row) Then
                System.Diagnostics.Debug.Assert(False)
                Return Nothing
            End If
            System.Diagnostics.Debug.Assert(0 <= row AndAlso row <= 9)
            If ((col < 1 OrElse 9 < col) OrElse (row < 1 OrElse 9 < row)) AndAlso Not (0 = col AndAlso 0 = row) Then
                System.Diagnostics.Debug.Assert(False)
                Return Nothing
            End If
            Return New KomaLocation(col, row)
        End Function

        Public ReadOnly Property Row As Integer
            Get
                Return Me._row
            End Get
        End Property

        Public ReadOnly Property Col As Integer
            Get
                Return Me._col
            End Get
        End Property

        Public ReadOnly Property IsMochigoma As Boolean
            Get
                Return Me._col = 0 AndAlso Me._row = 0
            End Get
        End Property

        Public ReadOnly Property IsKomaBako As Boolean
            Get
                Return Me._col = -1 AndAlso Me._row = -1
            End Get
        End Property

        ''' <summary>
        ''' True for every location that is neither sentinel; the constructor asserts that such
        ''' locations lie in 1 to 9 on both axes.
        ''' </summary>
        Public ReadOnly Property IsMasu As Boolean
            Get
                Return (Not Me.IsMochigoma) AndAlso (Not Me.IsKomaBako)
            End Get
        End Property

        Public Sub New(col As Integer, row As Integer)
            System.Diagnostics.Debug.Assert(0 = col AndAlso 0 = row _
                OrElse -1 = col AndAlso -1 = row _
                OrElse ((1 <= col AndAlso col <= 9) AndAlso (1 <= row AndAlso row <= 9)))
            Me._col = col
            Me._row = row
        End Sub

        Public Shared Function KomaBako() As KomaLocation
            Return New KomaLocation(-1, -1)
        End Function

        Public Shared Function Mochigoma() As KomaLocation
            Return New KomaLocation(0, 0)
        End Function

        Public Sub New(original As KomaLocation)
            Me._col = original.Col
            Me._row = original.Row
        End Sub
    End Class
End Namespace
