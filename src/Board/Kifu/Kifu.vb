' Holds a game as a list of positions, starting with the first one, plus parallel lists of moves
' and think times. Move i and time i lead from position i to position i+1. InitializeBoard must
' run before AddMove, which builds each new position from the last one. Comments go to the last
' position, or to the game comment while no position exists.
Namespace Board.Kifu
Public Class Kifu
    '初期局面を含む.
    Private _kyokumenList As New List(Of Kyokumen)()

    Public ReadOnly Property KyokumenList() As List(Of Kyokumen)
        Get
            Return Me._kyokumenList
        End Get
    End Property

    Public ReadOnly Property LastKyokumen() As Kyokumen
        Get
            Debug.Assert(Me.hasKyokumen)
            Return Me._kyokumenList(Me.KyokumenList.Count - 1)
        End Get
    End Property

    Public ReadOnly Property hasKyokumen() As Boolean
        Get
            Return 1 <= Me.KyokumenList.Count
        End Get
    End Property

    '指し手
    Private _moveList As New List(Of Te)()

    Public ReadOnly Property MoveList() As List(Of Te)
        Get
            Return Me._moveList
        End Get
    End Property

    Private _timeList As New List(Of Integer)

    Public ReadOnly Property TimeList() As List(Of Integer)
        Get
            Return Me._timeList
        End Get
    End Property

    '先手名
    Public Property SenteName() As String

    '後手名
    Public Property GoteName() As String

    Public Sub AppendComment(ByVal line As String)
        If hasKyokumen Then
            LastKyokumen.AppendComment(line)
        Else
            If String.IsNullOrEmpty(Me.Comment) Then
                Me.Comment = line
            Else
                Me.Comment &= Environment.NewLine
                Me.Comment &= line
            End If
        End If
    End Sub


    Public Property Comment() As String = String.Empty

    Public Sub AddMove(ByVal te As Te, ByVal thinkTime As Integer)
        ' An ending move is not applied to the new position, yet one entry is still added to each
        ' list so their counts stay in step.
        Dim nextKyokumen As Kyokumen = New Kyokumen(Me._kyokumenList(Me.KyokumenList.Count - 1))

        If Not te.IsNullMove Then
            nextKyokumen.Move(te)
        End If

        Me.KyokumenList.Add(nextKyokumen)
        Me.MoveList.Add(te)
        Me.TimeList.Add(thinkTime)
    End Sub

    Public Sub InitializeBoard(ByVal currentKyokumen As Kyokumen)
        ' Only the position list is cleared; a Kyokumen built from the given one becomes position
        ' 0.
        Me._kyokumenList.Clear()
        Me._kyokumenList.Add(New Kyokumen(currentKyokumen))
    End Sub

End Class
End Namespace
