''' <summary>
''' Loads the board, square, highlight and piece images from resources embedded in the executing
''' assembly and hands them out through one shared instance. Load must run before any getter returns
''' an image; until then each returns Nothing. Piece images sit in an array indexed by piece code. A
''' shared rotation flag, set by SetBoardViewRotated, switches both the square image and the piece
''' lookup, which then maps each code through Board.KomaUtil.OppositeKoma. The board and highlight
''' images do not depend on the flag.
''' </summary>
Public Class ImageLoader
    ''' <summary>
    ''' Indexed directly by Board.Koma code values, with slots 0 through 40; any slot the loader
    ''' does not assign stays Nothing, so GetKomaImage returns Nothing for that code.
    ''' </summary>
    Private _komaBitmap(40) As Bitmap
    Private _boardBitmap As Bitmap
    Private _masuBitmap As Bitmap
    Private _rotatedMasuBitmap As Bitmap
    ''' <summary>
    ''' Read on every MasuBitmap and GetKomaImage call, so a change through SetBoardViewRotated
    ''' takes effect on the next lookup without reloading any image.
    ''' </summary>
    Private _isBoardViewRotated As Boolean
    Private _highLightBitmap As Bitmap

    ''' <summary>
    ''' Created when the type is first used; the private constructor loads nothing, so callers still
    ''' have to call Load once.
    ''' </summary>
    Public Shared _instance As ImageLoader = New ImageLoader

    ''' <summary>
    ''' シングルトンインスタンスの取得
    ''' </summary>
    ''' <returns>インスタンス</returns>
    Public Shared Function GetInstance() As ImageLoader
        Return _instance
    End Function

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' 盤面のビットマップデータ
    ''' </summary>
    Public ReadOnly Property BoardBitmap() As Bitmap
        Get
            Return _boardBitmap
        End Get
    End Property

    ''' <summary>
    ''' 各マスのビットマップデータ
    ''' </summary>
    Public ReadOnly Property MasuBitmap() As Bitmap
        Get
            ' Only the square image has a rotated variant, chosen here on each read.
            If _isBoardViewRotated Then
                Return _rotatedMasuBitmap
            Else
                Return _masuBitmap
            End If
        End Get
    End Property

    ''' <summary>
    ''' ハイライト部分のビットマップデータ
    ''' </summary>
    Public ReadOnly Property HighLightBitmap() As Bitmap
        Get
            Return _highLightBitmap
        End Get
    End Property

    ''' <summary>
    ''' ビットマップデータをexeファイルに埋め込まれたリソースから取得
    ''' </summary>
    Private Sub GetResourcesFromExecutingAssembly()
        ' If a resource name is not found, GetManifestResourceStream returns Nothing and the
        ' Bitmap constructor throws; nothing here catches it, so loading stops at that image and
        ' the fields assigned after it keep their previous values.
        Dim myAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        _boardBitmap = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.ban.png"))
        _masuBitmap = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.masu.png"))
        _rotatedMasuBitmap = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.rotatedMasu.png"))
        _highLightBitmap = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.highlightRed.png"))

        ' Each piece code is used as the array index, so the Koma constants must be distinct and
        ' lie in 0 to 40, or a later line overwrites an earlier image.
        _komaBitmap(Board.Koma.SENTE_FU) = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.senteFu.png"))
        _komaBitmap(Board.Koma.SENTE_KYO) = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.senteKyo.png"))
        _komaBitmap(Board.Koma.SENTE_KEI) = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.senteKei.png"))
        _komaBitmap(Board.Koma.SENTE_GIN) = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.senteGin.png"))
        _komaBitmap(Board.Koma.SENTE_KIN) = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.senteKin.png"))
        _komaBitmap(Board.Koma.SENTE_KAKU) = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.senteKaku.png"))
        _komaBitmap(Board.Koma.SENTE_HISYA) = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.senteHisha.png"))
        _komaBitmap(Board.Koma.SENTE_TOKIN) = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.senteTo.png"))
        _komaBitmap(Board.Koma.SENTE_NARI_KYO) = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.senteNKyo.png"))
        _komaBitmap(Board.Koma.SENTE_NARI_KEI) = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.senteNKei.png"))
        _komaBitmap(Board.Koma.SENTE_NARI_GIN) = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.senteNGin.png"))
        _komaBitmap(Board.Koma.SENTE_OU) = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.senteOu.png"))
        _komaBitmap(Board.Koma.SENTE_UMA) = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.senteUma.png"))
        _komaBitmap(Board.Koma.SENTE_RYU) = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.senteRyu.png"))
        _komaBitmap(Board.Koma.SENTE_GYOKU) = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.senteGyoku.png"))

        ' Both players' images must be loaded, because in the rotated view GetKomaImage reads the
        ' slot for the code that OppositeKoma returns.
        _komaBitmap(Board.Koma.GOTE_FU) = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.goteFu.png"))
        _komaBitmap(Board.Koma.GOTE_KYO) = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.goteKyo.png"))
        _komaBitmap(Board.Koma.GOTE_KEI) = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.goteKei.png"))
        _komaBitmap(Board.Koma.GOTE_GIN) = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.goteGin.png"))
        _komaBitmap(Board.Koma.GOTE_KIN) = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.goteKin.png"))
        _komaBitmap(Board.Koma.GOTE_KAKU) = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.goteKaku.png"))
        _komaBitmap(Board.Koma.GOTE_HISYA) = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.goteHisha.png"))
        _komaBitmap(Board.Koma.GOTE_TOKIN) = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.goteTo.png"))
        _komaBitmap(Board.Koma.GOTE_NARI_KYO) = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.goteNKyo.png"))
        _komaBitmap(Board.Koma.GOTE_NARI_KEI) = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.goteNKei.png"))
        _komaBitmap(Board.Koma.GOTE_NARI_GIN) = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.goteNGin.png"))
        _komaBitmap(Board.Koma.GOTE_GYOKU) = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.goteGyoku.png"))
        _komaBitmap(Board.Koma.GOTE_UMA) = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.goteUma.png"))
        _komaBitmap(Board.Koma.GOTE_RYU) = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.goteRyu.png"))
        _komaBitmap(Board.Koma.GOTE_OU) = New Bitmap(myAssembly.GetManifestResourceStream("ShogiNextMove.images.goteOu.png"))
    End Sub

    ''' <summary>
    ''' 画像の読み込み例外発生時は停止
    ''' </summary>
    Public Sub Load()
        ' Calling Load again reads every resource again and replaces the held bitmaps with new
        ' ones.
        GetResourcesFromExecutingAssembly()
    End Sub

    ''' <summary>
    ''' 盤面を回転するかどうか
    ''' </summary>
    Public Sub SetBoardViewRotated(ByVal isBoardViewRotated As Boolean)
        _isBoardViewRotated = isBoardViewRotated
    End Sub

    ''' <summary>
    ''' 駒のビットマップデータ
    ''' </summary>
    Public Function GetKomaImage(ByVal koma As Byte) As Bitmap
        Dim tmpBitmap As Bitmap

        ' The unrotated image is looked up first and replaced below only when the view is rotated;
        ' koma is passed ByVal, so reassigning it does not change the caller's variable.
        tmpBitmap = _komaBitmap(koma)

        If _isBoardViewRotated Then
            ' In the rotated view the drawn image is the one stored at the mapped code, not at the
            ' code passed in.
            koma = Board.KomaUtil.OppositeKoma(koma)
            tmpBitmap = _komaBitmap(koma)
        End If

        Return tmpBitmap
    End Function
End Class
