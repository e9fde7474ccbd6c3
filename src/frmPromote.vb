' Small tool window asking whether a moving piece should promote. The constructor loads the board,
' highlight and both piece images from the shared ImageLoader and places the form at the given
' point. On load the form is sized to two highlight widths and the cursor is moved over the
' promoted piece. A left click on the left part sets isPromoted to True, anywhere else to False,
' and closes the form; other buttons leave it open.
Imports ShogiNextMove.Board
Public Class frmPromote
    Private _imageLoader As ImageLoader = ImageLoader.GetInstance
    Private boardBitmap As Bitmap
    Private promoteKomaBitmap As Bitmap
    Private normalKomaBitmap As Bitmap
    Private highlightBitmap As Bitmap
    ''' <summary>
    ''' Stays True if the form closes without a left click.
    ''' </summary>
    Public Property isPromoted As Boolean = True
    Public Sub New(ByVal normalKomaValue As Byte, ByVal x As Integer, ByVal y As Integer)

        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()
        Dim promoteKomaValue As Byte = KomaUtil.PromoteKomaValue(normalKomaValue)
        boardBitmap = _imageLoader.BoardBitmap
        promoteKomaBitmap = _imageLoader.GetKomaImage(promoteKomaValue)
        normalKomaBitmap = _imageLoader.GetKomaImage(normalKomaValue)
        highlightBitmap = _imageLoader.HighLightBitmap
        Me.Location = New Point(x, y)
    End Sub

    Private Sub PromoteForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '最初に大きな値を入れておけば、リサイズ時に小さい値が入る
        komaPictureBox.Size = New Size(highlightBitmap.Size.Width * 2, highlightBitmap.Height)
        ' Outer size adds both frame borders and the tool window's caption, e.g. a 43x48 highlight
        ' gives an 86x48 box.
        Dim w As Integer = komaPictureBox.Width + SystemInformation.FixedFrameBorderSize.Width * 2
        Dim h As Integer = komaPictureBox.Height + SystemInformation.ToolWindowCaptionHeight + SystemInformation.FixedFrameBorderSize.Height * 2
        Me.Size = New Size(w, h)
        'カーソルがピクチャーボックス内に入る位置になるように設定
        Dim p As New Point(komaPictureBox.Left + komaPictureBox.Width \ 4, komaPictureBox.Top + komaPictureBox.Height \ 2)
        Cursor.Position = komaPictureBox.PointToScreen(p)
    End Sub
    Private Sub komaPictureBox_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles komaPictureBox.Paint
        Dim boardRect As New Rectangle(New Point(0, 0), komaPictureBox.Size)
        Dim pPromoteRect As New Rectangle(New Point(-1, -1), promoteKomaBitmap.Size)
        ' Starts two pixels left of the promoted image's right edge, so the images overlap; a
        ' 43-wide promoted image ends at 42 and this one starts at 40.
        Dim pNormalRect As New Rectangle(New Point(pPromoteRect.Right - 2, -1), normalKomaBitmap.Size)

        e.Graphics.DrawImage(boardBitmap, boardRect, boardRect, GraphicsUnit.Pixel)
        ' Drawn before the pieces so they sit on top of it.
        e.Graphics.DrawImage(highlightBitmap, If(isPromoted, pPromoteRect, pNormalRect))
        e.Graphics.DrawImage(promoteKomaBitmap, pPromoteRect)
        e.Graphics.DrawImage(normalKomaBitmap, pNormalRect)
    End Sub

    Private Sub komaPictureBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles komaPictureBox.Click
        If DirectCast(e, System.Windows.Forms.MouseEventArgs).Button = MouseButtons.Left Then
            If DirectCast(e, System.Windows.Forms.MouseEventArgs).X < promoteKomaBitmap.Width - 2 Then
                isPromoted = True
            Else
                isPromoted = False
            End If
            Me.Close()
        End If
    End Sub
End Class
