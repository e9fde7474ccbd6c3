' Renders a shogi position held in a Kyokumen onto a custom control, and turns left-button drags
' and right clicks into Te values that edit that position. Drawing is layered. MakeBaseBitmap
' paints the static komadai, board, grid and optional komabako into _baseBitmap. DrawCurrentBitmap
' composes pieces and counts on top of that into _currentBitmap, and Paint copies the result to
' the screen. A left MouseDown records the picked piece in moveKomaInfo and prepares
' _movingBackBitmap; MouseMove invalidates only the area the dragged piece covers; MouseUp builds
' a Te, raises Editing so a handler can cancel it, applies it to a new Kyokumen and raises Edited.
' Layout rectangles derive from komaSize and the board image size, and IsBoardViewRotated mirrors
' both square placement and hit testing.
Namespace Control.Board
    Public Class BoardViewer

        ''' <summary>
        ''' Raised before a drag or right click changes the position. Handlers may set Cancel, and
        ''' for drags IsMove selects kyokumen.Move over kyokumen.Edit.
        ''' </summary>
        Public Event Editing(ByVal sender As Object, ByVal e As EditingEventArgs)
        ''' <summary>
        ''' Raised only after a drag has been applied to the position and redrawn, carrying the Te
        ''' that was applied.
        ''' </summary>
        Public Event Edited(ByVal sender As Object, ByVal e As EditedEventArgs)

        ''' <summary>
        ''' Shared loader from ImageLoader.GetInstance. It supplies the piece, board, grid and
        ''' highlight images, and the highlight image's size sets komaSize.
        ''' </summary>
        Private imageLoader As ImageLoader
        ''' <summary>
        ''' Per-gesture drag state. It is filled on left MouseDown, read by MouseMove and Paint, and
        ''' replaced with a new instance on every MouseUp.
        ''' </summary>
        Private moveKomaInfo As MoveKomaInfo

        Public Sub New()

            MyBase.New()

            imageLoader = ImageLoader.GetInstance()
            ' Starts with a default position so the drawing code can read kyokumen before any
            ' caller assigns one.
            _kyokumen = New ShogiNextMove.Board.Kyokumen()
            moveKomaInfo = New MoveKomaInfo()

        End Sub

        ''' <summary>
        ''' The setter stores a Kyokumen constructed from value, or a default one for Nothing,
        ''' rather than value itself, so the getter does not return Nothing after a set.
        ''' </summary>
        Public Property kyokumen As ShogiNextMove.Board.Kyokumen
            Get
                Return _kyokumen
            End Get
            Set(ByVal value As ShogiNextMove.Board.Kyokumen)
                If value Is Nothing Then
                    _kyokumen = New ShogiNextMove.Board.Kyokumen
                Else
                    _kyokumen = New ShogiNextMove.Board.Kyokumen(value)
                End If
            End Set
        End Property

        Private _kyokumen As ShogiNextMove.Board.Kyokumen
        ''' <summary>
        ''' Setting this rebuilds both bitmaps at once, but only once _baseBitmap exists. Before
        ''' Initialize or the first Paint only the flag is stored, and the next MakeBaseBitmap picks
        ''' it up.
        ''' </summary>
        Public Property KomabakoVisible As Boolean
            Get
                Return _komabakoVisible
            End Get
            Set(ByVal value As Boolean)
                _komabakoVisible = value

                If _baseBitmap Is Nothing = False Then
                    MakeBaseBitmap()
                    DrawCurrentBitmap()
                End If
            End Set
        End Property
        Private _komabakoVisible As Boolean

        ''' <summary>
        ''' Images must be loaded first, because MakeBaseBitmap reads BoardBitmap and
        ''' HighLightBitmap sizes through the layout properties.
        ''' </summary>
        Public Sub Initialize()
            imageLoader.Load()

            MakeBaseBitmap()
        End Sub

        ''' <summary>
        ''' The setter only forwards the flag to imageLoader and does not redraw, so
        ''' DrawCurrentBitmap must be called for the change to show. GetMasuRect, GetMochigomaRect
        ''' and GetKomaPosition read the flag on each call.
        ''' </summary>
        Public Property IsBoardViewRotated As Boolean
            Get
                Return _isBoardViewRotated
            End Get
            Set(ByVal value As Boolean)
                _isBoardViewRotated = value
                imageLoader.SetBoardViewRotated(_isBoardViewRotated)
            End Set
        End Property
        Private _isBoardViewRotated As Boolean

        ''' <summary>
        ''' BaseBitmapを作る
        ''' </summary>
        Public Sub MakeBaseBitmap()
            ' _movingBackBitmap is recreated here at control size as well, since
            ' MakeMovingBackBitmap copies the full _currentBitmap into it.
            _movingBackBitmap = New Bitmap(Me.Width, Me.Height)
            _baseBitmap = New Bitmap(Me.Width, Me.Height)
            Dim g As Graphics = Graphics.FromImage(_baseBitmap)

            ' Both komadai share KomadaiSize, so one clipping rectangle at the board image's
            ' top-left corner supplies the background for both.
            Dim goteKomadaiClippingRect As New Rectangle(0, 0, goteKomadaiRect.Width, goteKomadaiRect.Height)
            Dim boardClippingRect As New Rectangle(0, 0, imageLoader.BoardBitmap.Width, imageLoader.BoardBitmap.Height)

            g.DrawImage(imageLoader.BoardBitmap, goteKomadaiRect, goteKomadaiClippingRect, GraphicsUnit.Pixel)
            g.DrawImage(imageLoader.BoardBitmap, senteKomadaiRect, goteKomadaiClippingRect, GraphicsUnit.Pixel)
            g.DrawImage(imageLoader.BoardBitmap, boardRect, boardClippingRect, GraphicsUnit.Pixel)
            Dim komabakoClippingRect As Rectangle
            If KomabakoVisible Then
                komabakoClippingRect = New Rectangle(0, 0, KomabakoRect.Width, KomabakoRect.Height)
                g.DrawImage(imageLoader.BoardBitmap, KomabakoRect, komabakoClippingRect, GraphicsUnit.Pixel)
            End If

            Dim masuBitmap As Bitmap = imageLoader.MasuBitmap
            ' The grid is overlaid after the board image, using the same source and destination
            ' rectangles, so its lines sit on top of the board.
            g.DrawImage(masuBitmap, boardRect, boardClippingRect, GraphicsUnit.Pixel)

            g.Dispose()
        End Sub

        ''' <summary>
        ''' CurrentBitmapを作る
        ''' </summary>
        Public Sub DrawCurrentBitmap()
            ' This method runs after every applied edit and every cancelled or empty drag, so the
            ' previous image is disposed and a fresh one is sized to the control.
            If _currentBitmap Is Nothing = False Then _currentBitmap.Dispose()
            _currentBitmap = New Bitmap(Me.Width, Me.Height)
            Dim g As Graphics = Graphics.FromImage(_currentBitmap)

            Dim all As New Rectangle(0, 0, Me.Width, Me.Height)
            ' Starting from the base image means nothing from the previous position survives, so
            ' no square needs erasing.
            g.DrawImage(_baseBitmap, all)

            ' Walks all 81 squares. GetMasuRect handles rotation, so this loop is the same for
            ' both orientations.
            For row As Byte = 1 To 9
                For col As Byte = 1 To 9
                    Dim masu As ShogiNextMove.Board.Koma = kyokumen.GetMasu(New ShogiNextMove.Board.KomaLocation(col, row))
                    If masu.IsEmpty() = False Then
                        Dim b As Bitmap = imageLoader.GetKomaImage(masu.Value)
                        Dim rect As Rectangle = GetMasuRect(col, row)
                        g.DrawImage(b, rect)
                    End If
                Next
            Next

            ' Sente counts come from the default indexer and gote counts from GoteHand. The gote
            ' piece value is the kind plus GOTE, which GetMochigomaRect uses to choose the
            ' komadai. A zero count is skipped, leaving that slot as the bare base image.
            Dim mochigoma As Int32
            For col As Byte = ShogiNextMove.Board.Koma.C_MOCHIGOMA_MIN To ShogiNextMove.Board.Koma.C_MOCHIGOMA_MAX
                mochigoma = kyokumen(col)
                If mochigoma > 0 Then
                    DrawMochigoma(g, col, mochigoma)
                End If

                mochigoma = kyokumen.GoteHand(col)
                If mochigoma > 0 Then
                    DrawMochigoma(g, col + ShogiNextMove.Board.Koma.GOTE, mochigoma)
                End If
            Next

            If KomabakoVisible Then
                Dim komabako As Int32()
                ' KomabakoCounts is indexed directly by kind, so the array must cover indexes
                ' C_KOMABAKO_MIN through C_KOMABAKO_MAX.
                komabako = kyokumen.KomabakoCounts()
                For col As Byte = ShogiNextMove.Board.Koma.C_KOMABAKO_MIN To ShogiNextMove.Board.Koma.C_KOMABAKO_MAX
                    If 0 < komabako(col) Then
                        DrawKomabako(g, col, komabako(col))
                    End If
                Next
            End If

            g.Dispose()
            ' Invalidates the whole control so Paint copies the new image out.
            Invalidate()
        End Sub
        Private Sub DrawMochigoma(ByVal g As Graphics, ByVal komaValue As Byte, ByVal komaCount As Int32)
            Debug.Assert(0 <= komaCount)
            Debug.Assert(((0 < komaValue) AndAlso (komaValue < 0 + 8)) OrElse _
                         ((16 < komaValue) AndAlso (komaValue < 16 + 8)))
            Dim mochigomaRect As Rectangle = GetMochigomaRect(komaValue)
            ' The count goes in a 28 pixel strip to the right of the piece, the same width
            ' KomadaiSize reserves beyond one piece.
            Dim stringRect As New Rectangle(mochigomaRect.Right, mochigomaRect.Top, 28, mochigomaRect.Height)
            DrawMochigomaKomabakoImage(g, mochigomaRect, stringRect, GetStringMochigomaFormat(), komaValue, komaCount)
        End Sub

        Private Sub DrawKomabako(ByVal g As Graphics, ByVal komaValue As Byte, ByVal komaCount As Int32)
            Debug.Assert(0 <= komaCount)
            Debug.Assert(0 <= komaValue)
            Dim komaRect As Rectangle = GetKomabakoRect(komaValue)
            ' The count is centred in a 24 pixel strip below the piece, matching the extra height
            ' in KomabakoRect.
            Dim stringRect As New Rectangle(komaRect.Left, komaRect.Bottom, komaRect.Width, 24)
            DrawMochigomaKomabakoImage(g, komaRect, stringRect, GetStringKomabakoFormat(), komaValue, komaCount)
        End Sub

        Private Sub DrawMochigomaKomabakoImage(ByVal g As Graphics, ByVal mochigomaRect As Rectangle, ByVal stringRect As Rectangle, ByVal strFormat As StringFormat, ByVal komaValue As Byte, ByVal KomaCount As Int32)
            Dim komaNameFont As Font = GetFont()
            Dim invalidateImageRect As Rectangle
            ' The base image is repainted over the piece and count area first, so a slot can be
            ' redrawn on an already drawn bitmap without the old count showing through.
            ' MakeMovingBackBitmap relies on this when it shows a count one lower.
            invalidateImageRect = Rectangle.Union(mochigomaRect, stringRect)
            g.DrawImage(_baseBitmap, invalidateImageRect, invalidateImageRect, GraphicsUnit.Pixel)
            Dim komaBitmap As Bitmap = imageLoader.GetKomaImage(komaValue)
            g.DrawImage(komaBitmap, mochigomaRect)
            g.DrawString(KomaCount.ToString(), komaNameFont, Brushes.Black, stringRect, strFormat)
            komaNameFont.Dispose()

        End Sub

        Private Function GetFont() As Font
            ' A new Font is returned on each call; the caller owns it and disposes it after
            ' drawing.
            Return New Font("Arial", 14.0F)
        End Function

        Private Function GetStringMochigomaFormat() As StringFormat
            Dim strf As New StringFormat()
            ' Hand counts are right-aligned in their strip and vertically centred.
            strf.Alignment = StringAlignment.Far
            strf.LineAlignment = StringAlignment.Center
            Return strf
        End Function

        Private Function GetStringKomabakoFormat() As StringFormat
            Dim strf As New StringFormat()
            strf.Alignment = StringAlignment.Center
            strf.LineAlignment = StringAlignment.Center
            Return strf
        End Function

        Private ReadOnly Property boardRect() As Rectangle
            Get
                ' The board sits 10 pixels right of the gote komadai at the top margin of 3. Its
                ' size is the board image's size, not the control's.
                Return New Rectangle(goteKomadaiRect.Right + 10, 3, imageLoader.BoardBitmap.Width, imageLoader.BoardBitmap.Height)
            End Get
        End Property

        Private ReadOnly Property goteKomadaiRect() As Rectangle
            Get
                Return New Rectangle(3, 3, KomadaiSize.Width, KomadaiSize.Height)
            End Get
        End Property

        Private ReadOnly Property senteKomadaiRect() As Rectangle
            Get
                ' Bottom-aligned with the board and placed 10 pixels to its right, so the two
                ' komadai sit at opposite corners of the board.
                Dim top As Int32 = boardRect.Bottom - KomadaiSize.Height
                Return New Rectangle(boardRect.Right + 10, _
                                     top, _
                                     KomadaiSize.Width, _
                                     KomadaiSize.Height)
            End Get
        End Property

        Private ReadOnly Property KomadaiSize() As Size
            Get
                ' The width leaves 28 pixels beside one piece for the count. The height holds
                ' seven piece rows plus an 11 pixel band, which the gote komadai places above its
                ' first row and the sente komadai leaves below its last.
                Return New Size(komaSize.Width + 28, komaSize.Height * 7 + 11)
            End Get
        End Property

        ''' <summary>
        ''' 駒を書くときのコマの大きさ
        ''' </summary>
        Public ReadOnly Property komaSize() As Drawing.Size
            Get
                ' Sized from the highlight image, so the piece slots of the board, komadai and
                ' komabako all scale with that image.
                Return New Drawing.Size(imageLoader.HighLightBitmap.Width, imageLoader.HighLightBitmap.Height)
            End Get
        End Property

        Private ReadOnly Property KomabakoRect() As Rectangle
            Get
                ' Lies 5 pixels under the board at the left margin. It is nine piece widths plus
                ' 11 pixels wide, and one piece row plus 24 pixels tall to hold the counts.
                Dim top As Int32 = boardRect.Bottom + 5
                Return New Rectangle(3, top, _
                                     komaSize.Width * 9 + 11, _
                                     komaSize.Height + 24)
            End Get
        End Property

        Private Function GetMochigomaRect(ByVal komaValueWithWhich As Byte) As Rectangle
            Dim Gote As Boolean = ShogiNextMove.Board.KomaUtil.IsGote(komaValueWithWhich)
            Dim col As Byte = ShogiNextMove.Board.KomaUtil.KomaKind(komaValueWithWhich)
            Dim rect As Rectangle = Rectangle.Empty
            ' The side is chosen by the piece's owner combined with IsBoardViewRotated. Unrotated,
            ' gote pieces go to the top-left komadai; rotated, sente pieces go there instead.
            If (Gote AndAlso IsBoardViewRotated = False) OrElse (Gote = False AndAlso IsBoardViewRotated = True) Then
                ' Kind k goes in row k - 1, shifted down 11 pixels on this komadai. For example,
                ' kind 3 gets top goteKomadaiRect.Top + 11 + 2 * komaSize.Height.
                rect = New Rectangle(goteKomadaiRect.Left, goteKomadaiRect.Top + 11 + komaSize.Height * (col - 1), _
                                         komaSize.Width, komaSize.Height)
            Else
                rect = New Rectangle(senteKomadaiRect.Left, senteKomadaiRect.Top + komaSize.Height * (col - 1), _
                                         komaSize.Width, komaSize.Height)
            End If
            Return rect
        End Function

        Private Function GetKomabakoRect(ByVal komaValue As Byte) As Rectangle
            ' Kind k sits k - 1 piece widths from the komabako's left edge and 3 pixels below its
            ' top; GetKomabakoKomaValue inverts the horizontal part.
            Return New Rectangle(KomabakoRect.Left + komaSize.Width * (komaValue - 1), KomabakoRect.Top + 3, _
                                 komaSize.Width, komaSize.Height)
        End Function

        ''' <summary>
        ''' 枡目の領域
        ''' </summary>
        Public Function GetMasuRect(ByVal l As ShogiNextMove.Board.KomaLocation) As Rectangle
            Return GetMasuRect(l.Col, l.Row)
        End Function

        Private Function GetMasuRect(ByVal col As Int32, ByVal row As Int32) As Rectangle
            Debug.Assert((1 <= row) AndAlso (row <= 9))
            Debug.Assert((1 <= col) AndAlso (col <= 9))

            Dim rect As Rectangle = Rectangle.Empty
            ' Column 1 is drawn at the right edge, inside an 11 pixel border. Unrotated, (1, 1)
            ' maps to x = boardRect.Left + 11 + 8 * width and y = boardRect.Top + 11. Rotated, it
            ' becomes (9, 9), which maps to x = boardRect.Left + 11 and y = boardRect.Top + 11 + 8
            ' * height.
            If IsBoardViewRotated Then
                row = 9 - (row - 1)
                col = 9 - (col - 1)
            End If
            rect = New Rectangle(boardRect.Left + 11 + komaSize.Width * (9 - col), boardRect.Top + 11 + komaSize.Height * (row - 1), _
                                         komaSize.Width, komaSize.Height)
            Return rect
        End Function

        ''' <summary>
        ''' MouseUp時のイベントで使う
        ''' マウスUP時の以前なら表示対象の手を表現する値を返す
        ''' </summary>
        Private Function GetToLocationAndMovingKoma(ByVal p As Point) As ShogiNextMove.Board.KomaLocation
            ' Returns Nothing when the release would not be an edit. That covers no valid pick, a
            ' release outside every target, a drop back on the source square or the same komadai
            ' or komabako, a king going into a hand, and any piece dropped on a square holding a
            ' king. On success it writes the possibly converted piece value back to
            ' moveKomaInfo.MovingKoma.
            Dim toLocation As ShogiNextMove.Board.KomaLocation
            Dim komaValue As Byte
            komaValue = moveKomaInfo.MovingKoma

            If moveKomaInfo.IsValidPosition = False Then
                Return Nothing
            End If
            Dim masu As ShogiNextMove.Board.Koma

            If boardRect.Contains(p) Then
                ' On the board the piece value is kept as picked; only the target square is
                ' computed.
                toLocation = GetKomaPosition(p)
                If toLocation.Equals(moveKomaInfo.From) Then
                    Return Nothing
                End If

            ElseIf goteKomadaiRect.Contains(p) Then
                toLocation = ShogiNextMove.Board.KomaLocation.Mochigoma()
                ' Dropping on the top-left komadai turns the piece into its CapturedKomaKind plus
                ' GOTE; the other komadai uses CapturedKomaKind alone.
                komaValue = ShogiNextMove.Board.KomaUtil.CapturedKomaKind(moveKomaInfo.MovingKoma) + ShogiNextMove.Board.Koma.GOTE
                ' A drag that started on this same komadai counts as no move.
                If goteKomadaiRect.Contains(moveKomaInfo.MouseDownPt) Then
                    Return Nothing
                End If

            ElseIf senteKomadaiRect.Contains(p) Then
                toLocation = ShogiNextMove.Board.KomaLocation.Mochigoma()
                komaValue = ShogiNextMove.Board.KomaUtil.CapturedKomaKind(moveKomaInfo.MovingKoma)
                If senteKomadaiRect.Contains(moveKomaInfo.MouseDownPt) Then
                    Return Nothing
                End If

            ElseIf KomabakoVisible AndAlso KomabakoRect.Contains(p) Then
                ' Komabako drops keep the picked value; the target location alone identifies them.
                toLocation = ShogiNextMove.Board.KomaLocation.KomaBako()
                If KomabakoRect.Contains(moveKomaInfo.MouseDownPt) Then
                    Return Nothing
                End If

            Else
                Return Nothing
            End If

            ' KomaKindGyokuToOu folds both king kinds to C_OU, so neither king can be sent to a
            ' hand.
            If toLocation.IsMochigoma AndAlso ShogiNextMove.Board.KomaUtil.KomaKindGyokuToOu(komaValue) = ShogiNextMove.Board.Koma.C_OU Then
                Return Nothing
            End If
            ' A square already holding either king cannot be a target, whichever side owns it.
            If toLocation.IsMasu Then
                masu = kyokumen.GetMasu(toLocation)
                If masu.KomaKindGyokuToOu() = ShogiNextMove.Board.Koma.C_OU Then
                    Return Nothing
                End If
            End If

            ' Stored back so GetTeWithMouseUp builds the Te with the converted value.
            moveKomaInfo.MovingKoma = komaValue
            Return toLocation

        End Function

        ''' <summary>
        ''' マウスアップでGUIとして操作されたと思われる手を返す
        ''' </summary>
        Public Function GetTeWithMouseUp(ByVal mousePt As Point) As ShogiNextMove.Board.Te

            Dim [to] As ShogiNextMove.Board.KomaLocation = GetToLocationAndMovingKoma(mousePt)
            Dim movingKoma As Byte
            ' This read must follow the call above, since that call may rewrite MovingKoma.
            movingKoma = moveKomaInfo.MovingKoma

            If [to] Is Nothing = False Then
                ' From is the pick location recorded on MouseDown. The Te starts unpromoted, and
                ' MouseUp may set Promote.
                Return New ShogiNextMove.Board.Te(moveKomaInfo.From, [to], movingKoma, False)
            End If

            Return Nothing

        End Function

        ''' <summary>
        ''' 移動中のコマの背景をつくる
        ''' マウスダウン時に一度だけ呼ばれる
        ''' </summary>
        Private Function MakeMovingBackBitmap(ByVal l As ShogiNextMove.Board.KomaLocation, ByVal komaValue As Byte) As Rectangle
            ' Starts from a copy of the current image, then removes the picked piece from its
            ' source. Paint can then restore the areas the dragged piece leaves, showing the board
            ' without that piece.
            Dim g As Graphics = Graphics.FromImage(_movingBackBitmap)
            Dim allRect As New Rectangle(0, 0, _movingBackBitmap.Width, _movingBackBitmap.Height)
            g.DrawImage(_currentBitmap, allRect)
            Dim rect As Rectangle

            If l.IsMasu Then
                rect = GetMasuRect(l)
                ' A board square is erased by copying the base image over it.
                g.DrawImage(_baseBitmap, rect, rect, GraphicsUnit.Pixel)

            ElseIf l.IsMochigoma Then
                Dim c As Int32
                c = kyokumen.Hand(komaValue)
                ' The hand slot is redrawn with its count lowered by one, so picking the last
                ' piece of a kind shows 0.
                DrawMochigoma(g, komaValue, c - 1)
                Dim komaRect As Rectangle = GetMochigomaRect(komaValue)
                Dim stringRect As New Rectangle(komaRect.Right, komaRect.Top, 28, komaRect.Height)
                ' The returned rectangle covers the redrawn slot and its count. It becomes
                ' MovingKomaPrevRect, so the first drag repaint also restores the source area from
                ' this bitmap.
                rect = Rectangle.Union(komaRect, stringRect)

            ElseIf l.IsKomaBako Then
                Dim c As Int32
                c = kyokumen.KomabakoCounts()(komaValue)
                ' The komabako slot is handled the same way, with the count read from
                ' KomabakoCounts by kind.
                DrawKomabako(g, komaValue, c - 1)
                Dim komaRect As Rectangle = GetKomabakoRect(komaValue)
                Dim stringRect As New Rectangle(komaRect.Left, komaRect.Bottom, komaRect.Width, 24)
                rect = Rectangle.Union(komaRect, stringRect)

            End If
            g.Dispose()

            Return rect

        End Function

        ''' <summary>
        ''' 盤上の座標
        ''' </summary>
        ''' <param name="mousePt">マウスの位置</param>
        Private Function GetKomaPosition(ByVal mousePt As Point) As ShogiNextMove.Board.KomaLocation
            ' Maps a point to a square by integer division of its offset from the grid's inner
            ' edges. For example, a point 13 + 2.5 piece widths left of boardRect.Right and 11 +
            ' 0.5 piece heights below its top gives column 3, row 1 unrotated, or column 7, row 9
            ' rotated.
            Dim col As Int32 = 0, row As Int32 = 0
            Dim pos As Int32 = 0

            ' Columns are counted from the right edge, matching GetMasuRect. A point in the right
            ' or top border yields a negative offset for that axis alone, which is then clamped.
            pos = boardRect.Right - 13 - mousePt.X
            row = mousePt.Y - (boardRect.Top + 11)

            If 0 <= pos Then
                col = pos \ komaSize.Width + 1
            End If
            If 0 <= row Then
                row = row \ komaSize.Height + 1
            End If
            ' Rotation is applied before clamping, so an offset left at 0 becomes 10 and is
            ' clamped to 9 rather than 1.
            If IsBoardViewRotated Then
                col = 10 - col
                row = 10 - row
            End If
            If 9 < col Then col = 9
            If 9 < row Then row = 9
            If col < 1 Then col = 1
            If row < 1 Then row = 1

            Return New ShogiNextMove.Board.KomaLocation(col, row)
        End Function

        ''' <summary>
        ''' マウスが動いたときイベント処理
        ''' </summary>
        Private Sub BoardViewer_MouseMove(ByVal sender As Object, _
                                          ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove

            Dim rect As Rectangle
            With moveKomaInfo
                ' The drag threshold is a DragSize rectangle centred on the press point. The drag
                ' starts only once the pointer leaves it, so a press without movement beyond it
                ' stays a click.
                rect = New Rectangle(.MouseDownPt.X - SystemInformation.DragSize.Width \ 2, _
                                              .MouseDownPt.Y - SystemInformation.DragSize.Height \ 2, _
                                              SystemInformation.DragSize.Width, _
                                              SystemInformation.DragSize.Height)

            End With

            ' IsValidPosition is set true in MakeMovingKomaInfo only after a piece has actually
            ' been picked.
            If moveKomaInfo.IsMouseDown _
               AndAlso moveKomaInfo.IsValidPosition _
               AndAlso moveKomaInfo.IsNowMove = False _
               AndAlso moveKomaInfo.IsNowDrag = False _
               AndAlso rect.Contains(e.Location) = False Then
                moveKomaInfo.IsNowDrag = True
            End If

            If moveKomaInfo.IsNowMove OrElse moveKomaInfo.IsNowDrag Then
                ' IsMovingInvalidate allows one pending partial repaint. Paint clears it, and any
                ' move arriving before that Paint is dropped rather than queued.
                If moveKomaInfo.IsMovingInvalidate = False Then

                    ' The piece image is centred on the pointer.
                    moveKomaInfo.MovingKomaRect = New Rectangle(e.X - komaSize.Width \ 2, _
                                                        e.Y - komaSize.Height \ 2, _
                                                        komaSize.Width, _
                                                        komaSize.Height)
                    ' The invalid area joins the old and new piece rectangles, so one Paint both
                    ' erases the old position from _movingBackBitmap and draws the new one.
                    moveKomaInfo.InvalidRect = Rectangle.Union(moveKomaInfo.MovingKomaPrevRect, moveKomaInfo.MovingKomaRect)
                    moveKomaInfo.MovingKomaPrevRect = moveKomaInfo.MovingKomaRect
                    ' If the area lies wholly outside the client, nothing is invalidated and the
                    ' flag stays clear. The previous rectangle has already advanced by then.
                    Dim visibleRect As Rectangle = Rectangle.Intersect(moveKomaInfo.InvalidRect, ClientRectangle)
                    If 0 < visibleRect.Width AndAlso 0 < visibleRect.Height Then
                        moveKomaInfo.IsMovingInvalidate = True
                        Invalidate(moveKomaInfo.InvalidRect)
                    End If

                End If

            End If

        End Sub

        Private Sub BoardViewer_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
            ' The Te must be computed before moveKomaInfo is replaced, since computing it reads
            ' the pick state.
            Dim te As ShogiNextMove.Board.Te = GetTeWithMouseUp(e.Location)

            moveKomaInfo = New MoveKomaInfo()

            Dim editedEventArgs As EditedEventArgs

            If te Is Nothing Then
                ' Redrawing from kyokumen rebuilds the full image, covering the dragged piece and
                ' the square MouseDown redrew.
                DrawCurrentBitmap()

            Else
                Dim editingEventArgs As New EditingEventArgs()
                editingEventArgs.MovingValue = te
                ' Forced promotion is set before Editing is raised, so handlers see the final Te.
                If te.MustPromote Then
                    te.Promote = True
                End If

                RaiseEvent Editing(sender, editingEventArgs)
                If editingEventArgs.Cancel Then
                    DrawCurrentBitmap()
                Else
                    ' The change is applied to a freshly constructed Kyokumen, which the setter
                    ' wraps once more before storing.
                    kyokumen = New ShogiNextMove.Board.Kyokumen(kyokumen)
                    ' When a handler sets IsMove, kyokumen.Move is used; otherwise kyokumen.Edit
                    ' applies the Te.
                    If editingEventArgs.IsMove Then
                        kyokumen.Move(te)
                    Else
                        kyokumen.Edit(te)
                    End If
                    DrawCurrentBitmap()
                    editedEventArgs = New EditedEventArgs()
                    editedEventArgs.MovingValue = te
                    RaiseEvent Edited(sender, editedEventArgs)
                End If
            End If

        End Sub

        Private Sub BoardViewer_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown

            ' The left button starts a pick for dragging; the right button edits a board piece in
            ' place.
            If e.Button = Windows.Forms.MouseButtons.Left Then
                MakeMovingKomaInfo(e.Location)
            ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                MouseRightClick(sender, e)
            End If

        End Sub
        Private Sub MouseRightClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

            ' Right click acts only on the board. It builds a Te from a square to itself carrying
            ' the toggled piece, raises Editing with MouseRightClicked set, and applies the Te
            ' with Edit unless cancelled. Only Editing is raised on this path, not Edited.
            If boardRect.Contains(e.Location) Then
                Dim l As ShogiNextMove.Board.KomaLocation = GetKomaPosition(e.Location)
                Dim masukoma As ShogiNextMove.Board.Koma = kyokumen.GetMasu(l)
                If masukoma.IsEmpty Then
                    Return
                End If
                Dim koma As New ShogiNextMove.Board.Koma(masukoma.Value)

                ' Toggle is applied to a new Koma built from the square's value. If the resulting
                ' Te reports MustPromote, its piece is toggled back and Promote follows that
                ' piece's state.
                koma.Toggle()
                Dim te As New ShogiNextMove.Board.Te(l, l, koma.Value, koma.IsPromoted)

                If te.MustPromote Then
                    te.Piece.Toggle()
                    te.Promote = te.Piece.IsPromoted
                End If

                Dim args As New EditingEventArgs()
                args.MovingValue = te
                ' If MustPromote still holds after toggling back, Promote is forced true before
                ' Editing is raised.
                If te.MustPromote Then
                    te.Promote = True
                End If
                args.MouseRightClicked = True

                RaiseEvent Editing(sender, args)
                ' Cancelling leaves both the position and the image untouched.
                If args.Cancel Then
                    Return
                End If

                kyokumen = New ShogiNextMove.Board.Kyokumen(kyokumen)
                kyokumen.Edit(te)

                DrawCurrentBitmap()

            End If

        End Sub

        ''' <summary>
        '''  マウスダウン時にイベントの処理を行う
        ''' </summary>
        Private Sub MakeMovingKomaInfo(ByVal p As Point)
            Dim masu As ShogiNextMove.Board.Koma = ShogiNextMove.Board.Koma.Empty()
            Dim l As ShogiNextMove.Board.KomaLocation = Nothing
            If boardRect.Contains(p) Then
                l = GetKomaPosition(p)
                masu = kyokumen.GetMasu(l)
                ' The pressed square is redrawn into _currentBitmap from the base image plus its
                ' piece, then invalidated. For an empty square l is still set, but masu stays
                ' empty, so no pick is recorded below.
                Dim g As Graphics = Graphics.FromImage(_currentBitmap)
                Dim r As Rectangle = GetMasuRect(l.Col, l.Row)
                g.DrawImage(_baseBitmap, r, r, GraphicsUnit.Pixel)
                If masu.IsEmpty() = False Then
                    Dim b As Bitmap = imageLoader.GetKomaImage(masu.Value)
                    g.DrawImage(b, r)
                    Invalidate(r)
                End If
                g.Dispose()

            ElseIf senteKomadaiRect.Contains(p) Then
                l = ShogiNextMove.Board.KomaLocation.Mochigoma()
                masu = New ShogiNextMove.Board.Koma(GetSenteKomadaiKomaValue(p))
                If masu.IsEmpty Then
                    Return
                End If
                ' A slot is picked only when the hand holds at least one of that kind, read
                ' through the default indexer with the captured kind.
                If _kyokumen(masu.CapturedKomaKind()) <= 0 Then
                    Return
                End If

            ElseIf goteKomadaiRect.Contains(p) Then
                l = ShogiNextMove.Board.KomaLocation.Mochigoma()
                masu = New ShogiNextMove.Board.Koma(GetGoteKomadaiKomaValue(p))
                If masu.IsEmpty Then
                    Return
                End If
                ' Gote slots are checked the same way against GoteHand.
                If _kyokumen.GoteHand(masu.CapturedKomaKind()) <= 0 Then
                    Return
                End If

            ElseIf KomabakoVisible AndAlso KomabakoRect.Contains(p) Then
                l = ShogiNextMove.Board.KomaLocation.KomaBako()
                masu = New ShogiNextMove.Board.Koma(GetKomabakoKomaValue(p))
                If masu.IsEmpty Then
                    Return
                End If

                ' Komabako values come straight from the column index, with no side offset, and
                ' are checked against KomabakoCounts.
                If kyokumen.KomabakoCounts()(masu.Value) <= 0 Then
                    Return
                End If

            End If

            ' A press on nothing pickable leaves moveKomaInfo untouched.
            If l Is Nothing = False AndAlso (masu.IsEmpty = False) Then
                moveKomaInfo.MovingKoma = masu.Value
                ' A SENTE_OU taken from the komabako is stored as GOTE_OU.
                If l.IsKomaBako AndAlso masu.Value = ShogiNextMove.Board.Koma.SENTE_OU Then
                    moveKomaInfo.MovingKoma = ShogiNextMove.Board.Koma.GOTE_OU
                End If
                moveKomaInfo.IsValidPosition = True
                ' MovingKomaPrevRect starts as the source area, so the first drag repaint also
                ' shows the source emptied. MakeMovingBackBitmap is given the original value, not
                ' the GOTE_OU substitute, so it finds the slot that was actually drawn.
                moveKomaInfo.MovingKomaPrevRect = MakeMovingBackBitmap(l, masu.Value)

                moveKomaInfo.From = l
                moveKomaInfo.MouseDownPt = p
                moveKomaInfo.IsMouseDown = True

                ' The drag image follows MovingKoma after substitution.
                _movingKomaBitmap = imageLoader.GetKomaImage(moveKomaInfo.MovingKoma)

            End If

        End Sub

        ''' <summary>
        ''' 先手の駒台用
        ''' </summary>
        ''' <param name="mousePt">マウスカーソルの位置</param>
        ''' <returns>持ち駒の種類</returns>
        Public Function GetSenteKomadaiKomaValue(ByVal mousePt As Point) As Byte
            ' Rows start at the komadai top with no 11 pixel offset, matching the sente side of
            ' GetMochigomaRect; for example, y = Top + 1.5 * komaSize.Height yields kind 2. A
            ' point outside the horizontal bounds, or at or above the top, leaves kind 0 before
            ' SENTE is added.
            Dim mochigomaKomaValue As Byte = 0
            If senteKomadaiRect.Left < mousePt.X AndAlso mousePt.X < senteKomadaiRect.Left + goteKomadaiRect.Width Then
                If senteKomadaiRect.Top < mousePt.Y Then
                    mochigomaKomaValue = (mousePt.Y - senteKomadaiRect.Top) \ (komaSize.Height) + 1
                    Debug.Assert((1 <= mochigomaKomaValue) AndAlso (mochigomaKomaValue < (0 + 7 + 1)))
                End If
            End If

            Return mochigomaKomaValue + ShogiNextMove.Board.Koma.SENTE
        End Function

        ''' <summary>
        ''' 後手の駒台用
        ''' </summary>
        ''' <param name="mousePt">マウスカーソルの位置</param>
        ''' <returns>持ち駒の種類</returns>
        Public Function GetGoteKomadaiKomaValue(ByVal mousePt As Point) As Byte
            ' Gote rows begin 11 pixels below the komadai top, as in GetMochigomaRect; for
            ' example, y = Top + 11 + 2.5 * komaSize.Height yields kind 3.
            Dim mochigomaKomaValue As Byte = 0
            If goteKomadaiRect.Left < mousePt.X AndAlso mousePt.X < goteKomadaiRect.Left + goteKomadaiRect.Width AndAlso _
               mousePt.Y < goteKomadaiRect.Bottom Then
                mochigomaKomaValue = (mousePt.Y - (goteKomadaiRect.Top + 11)) \ (komaSize.Height) + 1
                Debug.Assert((1 <= mochigomaKomaValue) AndAlso (mochigomaKomaValue < (0 + 7 + 1)))
            End If

            Return mochigomaKomaValue + ShogiNextMove.Board.Koma.GOTE
        End Function

        Public Function GetKomabakoKomaValue(ByVal mousePt As Point) As Byte
            Dim komabakoKomaValue As Byte = 0
            Debug.Assert(KomabakoRect.Contains(mousePt))
            ' Returns the column within the komabako, counted from 1; for example, x = Left + 2.5
            ' * komaSize.Width yields 3. The caller must pass a point inside KomabakoRect.
            komabakoKomaValue = (mousePt.X - KomabakoRect.Left) \ (komaSize.Width) + 1
            Debug.Assert((0 <= komabakoKomaValue) AndAlso (komabakoKomaValue < 9 + 1))

            Return komabakoKomaValue
        End Function

        Private Sub BoardViewer_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles MyBase.Paint
            ' During a drag only InvalidRect is restored from _movingBackBitmap, and the piece is
            ' drawn over it. The flag is then cleared so MouseMove may queue the next repaint.
            If moveKomaInfo.IsMovingInvalidate Then
                e.Graphics.DrawImage(_movingBackBitmap, moveKomaInfo.InvalidRect, moveKomaInfo.InvalidRect, GraphicsUnit.Pixel)
                e.Graphics.DrawImage(_movingKomaBitmap, moveKomaInfo.MovingKomaRect)
                moveKomaInfo.IsMovingInvalidate = False

            ElseIf _currentBitmap Is Nothing Then
                Initialize()
                kyokumen = New ShogiNextMove.Board.Kyokumen()
                DrawCurrentBitmap()
                e.Graphics.DrawImage(_currentBitmap, 0, 0)

            Else
                e.Graphics.DrawImage(_currentBitmap, 0, 0)

            End If

        End Sub

        ''' <summary>
        ''' 背景盤の画像
        ''' </summary>
        Private _baseBitmap As Bitmap
        ''' <summary>
        ''' 現在の盤面の画像
        ''' </summary>
        Private _currentBitmap As Bitmap
        ''' <summary>
        ''' 移動する前のコマが移動した場所
        ''' </summary>
        Private _movingBackBitmap As Bitmap
        ''' <summary>
        ''' Image of the piece being dragged, chosen on MouseDown and drawn by Paint at
        ''' MovingKomaRect.
        ''' </summary>
        Private _movingKomaBitmap As Bitmap

    End Class

End Namespace
