' Names the kifu record formats, with Unknown as the first value.
Namespace Board.Kifu
Public Enum KifuType
    Unknown
    CSA
    KIF
    KI2
    PSN
    PSN2
End Enum
End Namespace
