Public Class ImageLoader
    ''' <summary>
    ''' Indexed by koma code, 0 to 40. Sente pieces use codes 1 to 15, and each gote piece uses
    ''' its sente code plus 16 (senteFu 1, goteFu 17). Slots 0, 16 and 32 to 40 stay Nothing.
    ''' </summary>
    Private _komaBitmap(40) As Bitmap
    Private _boardBitmap As Bitmap
    Private _masuBitmap As Bitmap
    Private _rotatedMasuBitmap As Bitmap
    Private _isBoardViewRotated As Boolean
    Private _highLightBitmap As Bitmap

    ''' <summary>
    ''' Created when the type is first used, but every bitmap stays Nothing until Load is
    ''' called.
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
            ' BoardBitmap ignores the rotation flag; only the square image has a rotated
            ' version.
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
        ' Each resource name is the default namespace, the folder and the file name. If an
        ' image file is renamed, its stream comes back as Nothing and the Bitmap constructor
        ' throws.
        Dim myAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        ' The streams are not closed, because a Bitmap made from a stream needs that stream
        ' for as long as the bitmap is used.
        _boardBitmap = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.ban.png")))
        _masuBitmap = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.masu.png")))
        _rotatedMasuBitmap = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.rotatedMasu.png")))
        _highLightBitmap = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.highlightRed.png")))

        _komaBitmap(1) = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.senteFu.png")))
        _komaBitmap(2) = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.senteKyo.png")))
        _komaBitmap(3) = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.senteKei.png")))
        _komaBitmap(4) = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.senteGin.png")))
        _komaBitmap(5) = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.senteKin.png")))
        _komaBitmap(6) = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.senteKaku.png")))
        _komaBitmap(7) = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.senteHisha.png")))
        _komaBitmap(10) = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.senteTo.png")))
        _komaBitmap(11) = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.senteNKyo.png")))
        _komaBitmap(12) = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.senteNKei.png")))
        _komaBitmap(13) = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.senteNGin.png")))
        _komaBitmap(8) = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.senteOu.png")))
        _komaBitmap(14) = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.senteUma.png")))
        _komaBitmap(15) = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.senteRyu.png")))
        _komaBitmap(9) = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.senteGyoku.png")))

        _komaBitmap(17) = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.goteFu.png")))
        _komaBitmap(18) = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.goteKyo.png")))
        _komaBitmap(19) = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.goteKei.png")))
        _komaBitmap(20) = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.goteGin.png")))
        _komaBitmap(21) = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.goteKin.png")))
        _komaBitmap(22) = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.goteKaku.png")))
        _komaBitmap(23) = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.goteHisha.png")))
        _komaBitmap(26) = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.goteTo.png")))
        _komaBitmap(27) = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.goteNKyo.png")))
        _komaBitmap(28) = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.goteNKei.png")))
        _komaBitmap(29) = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.goteNGin.png")))
        _komaBitmap(25) = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.goteGyoku.png")))
        _komaBitmap(30) = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.goteUma.png")))
        _komaBitmap(31) = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.goteRyu.png")))
        _komaBitmap(24) = New Bitmap((myAssembly.GetManifestResourceStream("ShogiNextMove.images.goteOu.png")))
    End Sub

    ''' <summary>
    ''' 画像の読み込み例外発生時は停止
    ''' </summary>
    Public Sub Load()
        ' An exception is not caught here, and any images loaded before it stay in place.
        GetResourcesFromExecutingAssembly()
    End Sub

    ''' <summary>
    ''' 盤面を回転するかどうか
    ''' </summary>
    Public Sub SetBoardBiewRotated(ByVal isBoardViewRotated As Boolean)
        ' Takes effect on the next MasuBitmap or GetKomaImage call; no images are reloaded.
        _isBoardViewRotated = isBoardViewRotated
    End Sub

    ''' <summary>
    ''' 駒のビットマップデータ
    ''' </summary>
    Public Function GetKomaImage(ByVal koma As Byte) As Bitmap
        Dim tmpBitmap As Bitmap

        ' A code above 40 throws IndexOutOfRangeException, even in the rotated view. An
        ' unfilled code returns Nothing.
        tmpBitmap = _komaBitmap(CInt(koma))

        ' In the rotated view, the image for the code from Board.KomaUtil.OppositeKoma
        ' replaces the first lookup.
        If _isBoardViewRotated Then
            koma = Board.KomaUtil.OppositeKoma(koma)
            tmpBitmap = _komaBitmap(CInt(koma))
        End If

        Return tmpBitmap
    End Function
End Class
