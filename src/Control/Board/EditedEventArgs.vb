' Event data that holds one Board.Te value in MovingValue.
Namespace Control.Board
    Public Class EditedEventArgs
        Public Property MovingValue As Global.ShogiNextMove.Board.Te
    End Class
End Namespace
