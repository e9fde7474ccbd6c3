' Kinds of move end; NotNullMove is 0, and the rest count up from 1.
Namespace Board
Public Enum NullMoveType
    NotNullMove
    CHUDAN = 1
    TSUMI  '詰み
    TORYO
    SENNICHITE
    TIME_UP
    ILLEGAL_MOVE
    JISHOGI
    ILLEGAL_ACTION
End Enum
End Namespace
