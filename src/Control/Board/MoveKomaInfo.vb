' Holds the state of one piece being moved with the mouse: progress flags, the mouse-down point,
' the origin square, the piece value and the rectangles used for redrawing.
Namespace Control.Board
Public Class MoveKomaInfo
    Public Property IsNowMove As Boolean
    Public Property IsNowDrag As Boolean
    Public Property IsMouseDown As Boolean
    Public Property IsValidPosition As Boolean
    Public Property IsMovingInvalidate As Boolean
    Public Property MouseDownPt As Point
    Public Property From As Global.ShogiNextMove.Board.KomaLocation
    Public Property MovingKoma As Byte
    Public Property MovingKomaPrevRect As Rectangle
    Public Property MovingKomaRect As Rectangle
    Public Property InvalidRect As Rectangle
    ''' <summary>
    ''' Only the flags are reset here; the point and rectangles keep their empty defaults.
    ''' </summary>
    Public Sub New()
        IsNowMove = False
        IsNowDrag = False
        IsMouseDown = False
        IsValidPosition = False
        IsMovingInvalidate = False
    End Sub
End Class
End Namespace
