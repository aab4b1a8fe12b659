<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class velrovikStartMenu
    Inherits System.Windows.Forms.Form

    'Form は Dispose をオーバーライドしてコンポーネントの一覧をクリーンアップします。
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
        Me.lblAppName = New System.Windows.Forms.Label()
        Me.cmbExam = New System.Windows.Forms.ComboBox()
        Me.chkNoUseTimeCount = New System.Windows.Forms.CheckBox()
        Me.chkUseResult = New System.Windows.Forms.CheckBox()
        Me.chkUseAnswer = New System.Windows.Forms.CheckBox()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.btnResume = New System.Windows.Forms.Button()
        Me.btnDiscard = New System.Windows.Forms.Button()
        Me.btnResult = New System.Windows.Forms.Button()
        Me.btnPrint = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblAppName
        '
        Me.lblAppName.Font = New System.Drawing.Font("メイリオ", 15.75!, System.Drawing.FontStyle.Bold)
        Me.lblAppName.Location = New System.Drawing.Point(20, 15)
        Me.lblAppName.Name = "lblAppName"
        Me.lblAppName.Size = New System.Drawing.Size(440, 40)
        Me.lblAppName.TabIndex = 0
        '
        'cmbExam
        '
        Me.cmbExam.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbExam.Items.AddRange(New Object() {"第1回模擬試験", "第2回模擬試験", "第3回模擬試験", "第4回模擬試験", "第5回模擬試験", "ランダム試験"})
        Me.cmbExam.Location = New System.Drawing.Point(24, 70)
        Me.cmbExam.Name = "cmbExam"
        Me.cmbExam.Size = New System.Drawing.Size(220, 28)
        Me.cmbExam.TabIndex = 1
        '
        'chkNoUseTimeCount
        '
        Me.chkNoUseTimeCount.Location = New System.Drawing.Point(24, 110)
        Me.chkNoUseTimeCount.Name = "chkNoUseTimeCount"
        Me.chkNoUseTimeCount.Size = New System.Drawing.Size(300, 24)
        Me.chkNoUseTimeCount.TabIndex = 2
        Me.chkNoUseTimeCount.Text = "試験時間をカウントしない"
        '
        'chkUseResult
        '
        Me.chkUseResult.Location = New System.Drawing.Point(24, 140)
        Me.chkUseResult.Name = "chkUseResult"
        Me.chkUseResult.Size = New System.Drawing.Size(300, 24)
        Me.chkUseResult.TabIndex = 3
        Me.chkUseResult.Text = "試験中に採点する"
        '
        'chkUseAnswer
        '
        Me.chkUseAnswer.Location = New System.Drawing.Point(24, 170)
        Me.chkUseAnswer.Name = "chkUseAnswer"
        Me.chkUseAnswer.Size = New System.Drawing.Size(300, 24)
        Me.chkUseAnswer.TabIndex = 4
        Me.chkUseAnswer.Text = "試験中に解答動画を見る"
        '
        'btnStart
        '
        Me.btnStart.Location = New System.Drawing.Point(24, 210)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(200, 36)
        Me.btnStart.TabIndex = 5
        Me.btnStart.Text = "試験開始"
        '
        'btnResume
        '
        Me.btnResume.Location = New System.Drawing.Point(24, 260)
        Me.btnResume.Name = "btnResume"
        Me.btnResume.Size = New System.Drawing.Size(200, 36)
        Me.btnResume.TabIndex = 6
        Me.btnResume.Text = "中断した試験を再開"
        '
        'btnDiscard
        '
        Me.btnDiscard.Location = New System.Drawing.Point(240, 260)
        Me.btnDiscard.Name = "btnDiscard"
        Me.btnDiscard.Size = New System.Drawing.Size(200, 36)
        Me.btnDiscard.TabIndex = 7
        Me.btnDiscard.Text = "中断した試験を破棄"
        '
        'btnResult
        '
        Me.btnResult.Location = New System.Drawing.Point(24, 310)
        Me.btnResult.Name = "btnResult"
        Me.btnResult.Size = New System.Drawing.Size(200, 36)
        Me.btnResult.TabIndex = 8
        Me.btnResult.Text = "試験結果"
        '
        'btnPrint
        '
        Me.btnPrint.Location = New System.Drawing.Point(240, 310)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(200, 36)
        Me.btnPrint.TabIndex = 9
        Me.btnPrint.Text = "試験結果の印刷"
        '
        'velrovikStartMenu
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(480, 370)
        Me.Controls.Add(Me.lblAppName)
        Me.Controls.Add(Me.cmbExam)
        Me.Controls.Add(Me.chkNoUseTimeCount)
        Me.Controls.Add(Me.chkUseResult)
        Me.Controls.Add(Me.chkUseAnswer)
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.btnResume)
        Me.Controls.Add(Me.btnDiscard)
        Me.Controls.Add(Me.btnResult)
        Me.Controls.Add(Me.btnPrint)
        Me.Font = New System.Drawing.Font("メイリオ", 9.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "velrovikStartMenu"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblAppName As Label
    Friend WithEvents cmbExam As ComboBox
    Friend WithEvents chkNoUseTimeCount As CheckBox
    Friend WithEvents chkUseResult As CheckBox
    Friend WithEvents chkUseAnswer As CheckBox
    Friend WithEvents btnStart As Button
    Friend WithEvents btnResume As Button
    Friend WithEvents btnDiscard As Button
    Friend WithEvents btnResult As Button
    Friend WithEvents btnPrint As Button
End Class
