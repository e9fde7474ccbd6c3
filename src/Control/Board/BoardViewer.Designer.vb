Namespace Control.Board
    Partial Class BoardViewer
        Inherits PictureBox

        ''' <summary>
        ''' 必須メソッド。コンポーネントの編集は、コード エディタを使わないでください。
        ''' </summary>
        Private Sub InitializeComponent()
            DirectCast(Me, ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            DirectCast(Me, ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub

    End Class

End Namespace
