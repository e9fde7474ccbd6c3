' Main window for a shogi next-move quiz with two modes. In play mode, a KifuDataDirectoryReader
' supplies positions from record files, the player's move on Viewer is compared with the recorded
' move, and a score is kept. In edit mode, the user arranges a starting position on Viewer and
' switches to the next-move option, which checks the position and snapshots it into _editKifu. The
' move made after that is confirmed and saved as a csa file through the reader. The reader is
' created in Initialize during Load, so every handler that touches it depends on Load having run
' first.
Imports ShogiNextMove.Board
Imports ShogiNextMove.Control.Board
Public Class frmMain
    Private _kifuDataDirectoryReader As KifuDataDirectoryReader
    Private _editKifu As ShogiNextMove.Board.Kifu.Kifu

    ''' <summary>
    ''' Count of moves answered correctly; it is never reset, so it keeps growing across files.
    ''' </summary>
    Private score As Integer = 0
    ''' <summary>
    ''' Set only at the end of Load, so rbPlay_CheckedChanged cannot call Initialize before
    ''' Viewer.Initialize has run.
    ''' </summary>
    Private _isLoaded As Boolean = False
    Private Sub frmMain_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        Viewer.IsBoardViewRotated = False
        Viewer.Initialize()
        Me.Initialize()
        Me.EnabledControl()
        Me.VisibleControl()
        _isLoaded = True
    End Sub
    ''' <summary>
    ''' Moves the reader on to the position after the recorded move and shows it, so the player can
    ''' see the answer.
    ''' </summary>
    Private Sub btnAnswer_Click(sender As System.Object, e As System.EventArgs) Handles btnAnswer.Click

        If _kifuDataDirectoryReader.hasNextKyokumen Then
            Viewer.kyokumen = _kifuDataDirectoryReader.NextKyokumen()
            Viewer.DrawCurrentBitmap()
        End If

    End Sub
    ''' <summary>
    ''' Clears the verdict and loads the next file's position, but only if another file remains.
    ''' </summary>
    Private Sub btnNextQuestion_Click(sender As System.Object, e As System.EventArgs) Handles btnNextQuestion.Click
        lblDecision.Text = ""
        If _kifuDataDirectoryReader.hasNextFile Then
            _kifuDataDirectoryReader.readNextFile()
            Viewer.kyokumen = _kifuDataDirectoryReader.CurrentKyokumen
            Viewer.DrawCurrentBitmap()
        End If

    End Sub

    ''' <summary>
    ''' Runs only in play or next-move mode. Cancelling leaves the position unchanged; otherwise the
    ''' drag is treated as a move rather than a free edit.
    ''' </summary>
    Private Sub Viewer_Editing(sender As System.Object, e As ShogiNextMove.Control.Board.EditingEventArgs) Handles Viewer.Editing
        If Me.InPlay Then
            e.IsMove = True
            If Not KomaMoveValidater.GetInstance().IsValidate(Viewer.kyokumen, e.MovingValue) Then
                e.Cancel = True
                Return
            End If

           
            ' The promotion choice is asked for before the destination and right-click checks, so
            ' the dialog can still appear for a move that is then cancelled.
            If e.MovingValue.CanPromote() Then
                PromoteMoveValue(e.MovingValue)
            End If

            If Not e.MovingValue.ToLocation.IsMasu Then
                e.Cancel = True
            End If

            If e.MouseRightClicked Then
                e.Cancel = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Places frmPromote next to the destination square in screen coordinates and sets Promote when
    ''' the user picks promotion. For example, with form X 100, border 4, square left 200 and piece
    ''' width 40, locationX = 100 + 4 + 200 - 20 - 1 = 283.
    ''' </summary>
    Private Sub PromoteMoveValue(ByVal movingValue As ShogiNextMove.Board.Te)
        Dim masuRect As Rectangle = Viewer.GetMasuRect(movingValue.ToLocation)

        Dim locationX As Integer = _
            (Location.X + SystemInformation.HorizontalResizeBorderThickness + masuRect.Left) _
             - (Viewer.komaSize.Width \ 2) - 1
        Dim locationY As Integer
        ' Unrotated, row 3 counts as upper half and the dialog goes below the square. Row 5
        ' matches neither test, so the dialog goes above it.
        Dim isInUpperHalf As Boolean = Not Viewer.IsBoardViewRotated AndAlso movingValue.ToLocation.Row < 5 _
                                                OrElse Viewer.IsBoardViewRotated AndAlso movingValue.ToLocation.Row > 5
        If isInUpperHalf Then
            locationY = _
            Location.Y + SystemInformation.VerticalResizeBorderThickness _
             + SystemInformation.CaptionHeight + Viewer.Top + masuRect.Bottom + 1

        Else
            locationY = _
            (Location.Y + SystemInformation.VerticalResizeBorderThickness + Viewer.Top + masuRect.Top) _
             - (Viewer.komaSize.Height + (SystemInformation.FixedFrameBorderSize.Height * 2)) _
             + 1
        End If

        Dim frmpromo As New frmPromote(movingValue.Piece.Value, locationX, locationY)
        frmpromo.ShowDialog()
        If frmpromo.isPromoted Then
            movingValue.Promote = True
        End If
        frmpromo.Dispose()
    End Sub
    Private Sub rbEdit_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbEdit.CheckedChanged
        Me.VisibleControl()
        Me.EnabledControl()
        ' Entering edit mode always restarts at the first-position sub-mode.
        If rbEdit.Checked Then
            rbFirstKyokumen.Checked = True
        End If
    End Sub

    Private Sub rbPlay_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbPlay.CheckedChanged
        Me.VisibleControl()
        If rbPlay.Checked AndAlso Me._isLoaded Then
            Initialize()
        End If
    End Sub

    Private Sub Initialize()
        _kifuDataDirectoryReader = New KifuDataDirectoryReader()
        If _kifuDataDirectoryReader.hasNextFile Then
            _kifuDataDirectoryReader.readNextFile()
            Viewer.kyokumen = _kifuDataDirectoryReader.CurrentKyokumen
            Viewer.DrawCurrentBitmap()
        Else
            Viewer.kyokumen = New Kyokumen()
            Viewer.DrawCurrentBitmap()
        End If

    End Sub

    Private Sub rbFirstKyokumen_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbFirstKyokumen.CheckedChanged
        Me.VisibleControl()
        Me.EnabledControl()
    End Sub

    ''' <summary>
    ''' Leaving first-position editing is refused when either position check fails: the user is sent
    ''' back to first-position editing and no Kifu is made.
    ''' </summary>
    Private Sub rbNextMove_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbNextMove.CheckedChanged
        If rbNextMove.Checked Then
            If KyokumenUtil.IsOuGyokuInSamePlayer(Viewer.kyokumen) Then
                MessageBox.Show("王将と玉将が同じ向きです。確認して正しく編集してください。", "王将の向き違反", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                rbFirstKyokumen.Checked = True
                Return
            End If
            If KyokumenUtil.IsNifu(Viewer.kyokumen) Then
                MessageBox.Show("ニ歩です。確認して正しく編集してください。", "二歩", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                rbFirstKyokumen.Checked = True
                Return
            End If

            ' Snapshots the edited position as entry 0 of KyokumenList, which NextMoveAddAndSave
            ' restores on cancel.
            _editKifu = New ShogiNextMove.Board.Kifu.Kifu()
            '初期盤面設定。
            _editKifu.InitializeBoard(Viewer.kyokumen)
        End If


    End Sub

    Private Sub VisibleControl()
        Viewer.KomabakoVisible = Not Me.InPlay
        Me.gbEditMode.Visible = rbEdit.Checked
    End Sub
    ''' <summary>
    ''' The first-position menu is usable only while editing the starting position.
    ''' </summary>
    Private Sub EnabledControl()
        If rbFirstKyokumen.Checked AndAlso rbEdit.Checked Then
            Me.FirstKyokumenToolStripMenuItem.Enabled = True
        Else
            Me.FirstKyokumenToolStripMenuItem.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' AndAlso binds tighter than OrElse, so this is rbPlay, or rbEdit together with rbNextMove.
    ''' </summary>
    Private Function InPlay() As Boolean
        Return rbPlay.Checked OrElse rbEdit.Checked AndAlso rbNextMove.Checked
    End Function
    ''' <summary>
    ''' In play mode, a move is judged only while the reader still has a recorded move. Returning
    ''' early also skips the edit-mode branch below.
    ''' </summary>
    Private Sub Viewer_Edited(sender As System.Object, e As ShogiNextMove.Control.Board.EditedEventArgs) Handles Viewer.Edited
        If rbPlay.Checked Then
            If Not _kifuDataDirectoryReader.hasMove Then
                Return
            End If
            If e.MovingValue.Equals(_kifuDataDirectoryReader.Moving) Then
                lblDecision.Text = "正解"
                score += 1
                lblPoint.Text = String.Format("得点:{0}/{1}", score, _kifuDataDirectoryReader.Count)
                ' The displayed position is not redrawn here; only the reader's internal position
                ' advances.
                _kifuDataDirectoryReader.NextKyokumen()
            Else
                lblDecision.Text = "不正解"
            End If
        End If

        If rbEdit.Checked AndAlso rbNextMove.Checked Then
            NextMoveAddAndSave(e.MovingValue)
        End If
    End Sub
    ''' <summary>
    ''' On cancel, Viewer goes back to the snapshot taken when next-move was chosen. On OK, the move
    ''' is appended and the user may save. Closing the save dialog without saving still discards the
    ''' session by returning to first-position editing.
    ''' </summary>
    Private Sub NextMoveAddAndSave(ByVal NextMoveValue As Te)
        Dim msg As String = String.Format("次の一手は""{0}""でよいですか？", ShogiNextMove.Board.Kifu.KifKifuUtil.GetInstance().MoveToString(NextMoveValue, Nothing))
        Dim result As DialogResult = MessageBox.Show(msg, "確認", MessageBoxButtons.OKCancel)
        If result = Windows.Forms.DialogResult.Cancel Then
            Viewer.kyokumen = _editKifu.KyokumenList(0)
            Viewer.DrawCurrentBitmap()
        Else
            _editKifu.AddMove(NextMoveValue, 0)
            ' Uses the reader's directory so that saved problems land where the quiz reads them.
            KifuSaveFileDialog.InitialDirectory = _kifuDataDirectoryReader.dirName
            KifuSaveFileDialog.Filter = "csa棋譜ファイル(*.csa)|*.csa"
            If KifuSaveFileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                _kifuDataDirectoryReader.Write(_editKifu, KifuSaveFileDialog.FileName)
            End If
            rbFirstKyokumen.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Replaces the viewer's position with a fresh one built from the named arrangement; the Tsume
    ''' handler below does the same with its arrangement.
    ''' </summary>
    Private Sub HirateToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles HirateToolStripMenuItem.Click
        Me.Viewer.kyokumen = New Kyokumen(New ShogiNextMove.Board.Haichi.Hirate())
        Viewer.DrawCurrentBitmap()
    End Sub

    Private Sub TsumeToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles TsumeToolStripMenuItem.Click
        Viewer.kyokumen = New Kyokumen(New ShogiNextMove.Board.Haichi.Tsume())
        Viewer.DrawCurrentBitmap()
    End Sub
End Class
