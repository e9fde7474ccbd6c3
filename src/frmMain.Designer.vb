<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim Kyokumen1 As ShogiNextMove.Board.Kyokumen = New ShogiNextMove.Board.Kyokumen()
        Me.btnAnswer = New System.Windows.Forms.Button()
        Me.btnNextQuestion = New System.Windows.Forms.Button()
        Me.gbMode = New System.Windows.Forms.GroupBox()
        Me.rbPlay = New System.Windows.Forms.RadioButton()
        Me.rbEdit = New System.Windows.Forms.RadioButton()
        Me.lblDecision = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.gbEditMode = New System.Windows.Forms.GroupBox()
        Me.rbNextMove = New System.Windows.Forms.RadioButton()
        Me.rbFirstKyokumen = New System.Windows.Forms.RadioButton()
        Me.KifuSaveFileDialog = New System.Windows.Forms.SaveFileDialog()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FirstKyokumenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HirateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TsumeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblPoint = New System.Windows.Forms.Label()
        Me.Viewer = New ShogiNextMove.Control.Board.BoardViewer()
        Me.gbMode.SuspendLayout()
        Me.gbEditMode.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.Viewer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnAnswer
        '
        Me.btnAnswer.Location = New System.Drawing.Point(642, 62)
        Me.btnAnswer.Name = "btnAnswer"
        Me.btnAnswer.Size = New System.Drawing.Size(75, 23)
        Me.btnAnswer.TabIndex = 1
        Me.btnAnswer.Text = "解答"
        Me.btnAnswer.UseVisualStyleBackColor = True
        '
        'btnNextQuestion
        '
        Me.btnNextQuestion.Location = New System.Drawing.Point(642, 33)
        Me.btnNextQuestion.Name = "btnNextQuestion"
        Me.btnNextQuestion.Size = New System.Drawing.Size(75, 23)
        Me.btnNextQuestion.TabIndex = 2
        Me.btnNextQuestion.Text = "次の問題"
        Me.btnNextQuestion.UseVisualStyleBackColor = True
        '
        'gbMode
        '
        Me.gbMode.Controls.Add(Me.rbPlay)
        Me.gbMode.Controls.Add(Me.rbEdit)
        Me.gbMode.Location = New System.Drawing.Point(620, 237)
        Me.gbMode.Name = "gbMode"
        Me.gbMode.Size = New System.Drawing.Size(73, 71)
        Me.gbMode.TabIndex = 4
        Me.gbMode.TabStop = False
        Me.gbMode.Text = "解答モード"
        '
        'rbPlay
        '
        Me.rbPlay.AutoSize = True
        Me.rbPlay.Checked = True
        Me.rbPlay.Location = New System.Drawing.Point(6, 40)
        Me.rbPlay.Name = "rbPlay"
        Me.rbPlay.Size = New System.Drawing.Size(50, 16)
        Me.rbPlay.TabIndex = 0
        Me.rbPlay.TabStop = True
        Me.rbPlay.Text = "プレイ"
        Me.rbPlay.UseVisualStyleBackColor = True
        '
        'rbEdit
        '
        Me.rbEdit.AutoSize = True
        Me.rbEdit.Location = New System.Drawing.Point(6, 18)
        Me.rbEdit.Name = "rbEdit"
        Me.rbEdit.Size = New System.Drawing.Size(47, 16)
        Me.rbEdit.TabIndex = 0
        Me.rbEdit.Text = "編集"
        Me.rbEdit.UseVisualStyleBackColor = True
        '
        'lblDecision
        '
        Me.lblDecision.Location = New System.Drawing.Point(630, 130)
        Me.lblDecision.Name = "lblDecision"
        Me.lblDecision.Size = New System.Drawing.Size(100, 23)
        Me.lblDecision.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(630, 107)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(45, 23)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "判定"
        '
        'gbEditMode
        '
        Me.gbEditMode.Controls.Add(Me.rbNextMove)
        Me.gbEditMode.Controls.Add(Me.rbFirstKyokumen)
        Me.gbEditMode.Location = New System.Drawing.Point(620, 324)
        Me.gbEditMode.Name = "gbEditMode"
        Me.gbEditMode.Size = New System.Drawing.Size(111, 71)
        Me.gbEditMode.TabIndex = 4
        Me.gbEditMode.TabStop = False
        Me.gbEditMode.Text = "編集モード"
        '
        'rbNextMove
        '
        Me.rbNextMove.AutoSize = True
        Me.rbNextMove.Checked = True
        Me.rbNextMove.Location = New System.Drawing.Point(6, 40)
        Me.rbNextMove.Name = "rbNextMove"
        Me.rbNextMove.Size = New System.Drawing.Size(93, 16)
        Me.rbNextMove.TabIndex = 0
        Me.rbNextMove.TabStop = True
        Me.rbNextMove.Text = "次の一手入力"
        Me.rbNextMove.UseVisualStyleBackColor = True
        '
        'rbFirstKyokumen
        '
        Me.rbFirstKyokumen.AutoSize = True
        Me.rbFirstKyokumen.Location = New System.Drawing.Point(6, 18)
        Me.rbFirstKyokumen.Name = "rbFirstKyokumen"
        Me.rbFirstKyokumen.Size = New System.Drawing.Size(95, 16)
        Me.rbFirstKyokumen.TabIndex = 0
        Me.rbFirstKyokumen.Text = "初期画面編集"
        Me.rbFirstKyokumen.UseVisualStyleBackColor = True
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FirstKyokumenToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(755, 26)
        Me.MenuStrip1.TabIndex = 6
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FirstKyokumenToolStripMenuItem
        '
        Me.FirstKyokumenToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HirateToolStripMenuItem, Me.TsumeToolStripMenuItem})
        Me.FirstKyokumenToolStripMenuItem.Name = "FirstKyokumenToolStripMenuItem"
        Me.FirstKyokumenToolStripMenuItem.Size = New System.Drawing.Size(68, 22)
        Me.FirstKyokumenToolStripMenuItem.Text = "初期画面"
        '
        'HirateToolStripMenuItem
        '
        Me.HirateToolStripMenuItem.Name = "HirateToolStripMenuItem"
        Me.HirateToolStripMenuItem.Size = New System.Drawing.Size(124, 22)
        Me.HirateToolStripMenuItem.Text = "平手"
        '
        'TsumeToolStripMenuItem
        '
        Me.TsumeToolStripMenuItem.Name = "TsumeToolStripMenuItem"
        Me.TsumeToolStripMenuItem.Size = New System.Drawing.Size(124, 22)
        Me.TsumeToolStripMenuItem.Text = "詰め将棋"
        '
        'lblPoint
        '
        Me.lblPoint.Location = New System.Drawing.Point(624, 171)
        Me.lblPoint.Name = "lblPoint"
        Me.lblPoint.Size = New System.Drawing.Size(100, 23)
        Me.lblPoint.TabIndex = 7
        Me.lblPoint.Text = "得点："
        '
        'Viewer
        '
        Me.Viewer.IsBoardViewRotated = False
        Me.Viewer.KomabakoVisible = False
        Kyokumen1.Comment = Nothing
        Me.Viewer.kyokumen = Kyokumen1
        Me.Viewer.Location = New System.Drawing.Point(0, 33)
        Me.Viewer.Name = "Viewer"
        Me.Viewer.Size = New System.Drawing.Size(585, 546)
        Me.Viewer.TabIndex = 3
        Me.Viewer.TabStop = False
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(755, 589)
        Me.Controls.Add(Me.lblPoint)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblDecision)
        Me.Controls.Add(Me.gbEditMode)
        Me.Controls.Add(Me.gbMode)
        Me.Controls.Add(Me.Viewer)
        Me.Controls.Add(Me.btnNextQuestion)
        Me.Controls.Add(Me.btnAnswer)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmMain"
        Me.Text = "Form1"
        Me.gbMode.ResumeLayout(False)
        Me.gbMode.PerformLayout()
        Me.gbEditMode.ResumeLayout(False)
        Me.gbEditMode.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.Viewer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnAnswer As System.Windows.Forms.Button
    Friend WithEvents btnNextQuestion As System.Windows.Forms.Button
    Friend WithEvents Viewer As ShogiNextMove.Control.Board.BoardViewer
    Friend WithEvents gbMode As System.Windows.Forms.GroupBox
    Friend WithEvents rbPlay As System.Windows.Forms.RadioButton
    Friend WithEvents rbEdit As System.Windows.Forms.RadioButton
    Friend WithEvents lblDecision As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents gbEditMode As System.Windows.Forms.GroupBox
    Friend WithEvents rbNextMove As System.Windows.Forms.RadioButton
    Friend WithEvents rbFirstKyokumen As System.Windows.Forms.RadioButton
    Friend WithEvents KifuSaveFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FirstKyokumenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HirateToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TsumeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblPoint As System.Windows.Forms.Label

End Class
