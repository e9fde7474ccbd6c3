' Cancelable event data that carries a Board.Te and two flags; both flags start false, and
' handlers can set Cancel to reject it.
Namespace Control.Board
    Public Class EditingEventArgs
        Inherits System.ComponentModel.CancelEventArgs

        Sub New()
            MouseRightClicked = False
            IsMove = False
        End Sub

        Public Property MovingValue As Global.ShogiNextMove.Board.Te
        Public Property MouseRightClicked As Boolean
        Public Property IsMove As Boolean

    End Class
End Namespace
