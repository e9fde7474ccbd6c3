Namespace Board.Kifu
Public Enum Teaiwari
    '' 手合割
    Hirate = 0 '平手

#Region "駒落ち"
    Kyoochi '香車落ち


    Kakuochi '角落ち
    Hishaochi '飛車落ち
    Hikyoochi '飛車香車落ち


    Nimaiochi '二枚落ち
    Yonmaiochi '四枚落ち

    Rokumaiochi '六枚落ち
    Hachimaiochi '八枚落ち
    Jumaiochi '十枚落ち
#End Region

    ''' <summary>
    ''' Unknown follows the handicaps, so inserting one above shifts its value.
    ''' </summary>
    Unknown



End Enum
End Namespace
