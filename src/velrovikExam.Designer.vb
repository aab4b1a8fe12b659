<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class velrovikExam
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
        Me.components = New System.ComponentModel.Container()
        Me.pnlExam = New System.Windows.Forms.Panel()
        Me.lblProject = New System.Windows.Forms.Label()
        Me.lblTask = New System.Windows.Forms.Label()
        Me.lblMark = New System.Windows.Forms.Label()
        Me.lblTime = New System.Windows.Forms.Label()
        Me.txtQuest = New System.Windows.Forms.TextBox()
        Me.btnPrevTask = New System.Windows.Forms.Button()
        Me.btnNextTask = New System.Windows.Forms.Button()
        Me.btnPrevProject = New System.Windows.Forms.Button()
        Me.btnNextProject = New System.Windows.Forms.Button()
        Me.btnSize = New System.Windows.Forms.Button()
        Me.btnSuspend = New System.Windows.Forms.Button()
        Me.btnEnd = New System.Windows.Forms.Button()
        Me.lnkAnswer = New System.Windows.Forms.LinkLabel()
        Me.pnlReview = New System.Windows.Forms.Panel()
        Me.lblReview = New System.Windows.Forms.Label()
        Me.lstResult = New System.Windows.Forms.ListBox()
        Me.btnRetryTask = New System.Windows.Forms.Button()
        Me.btnRetryProject = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.tmrExam = New System.Windows.Forms.Timer(Me.components)
        Me.pnlExam.SuspendLayout()
        Me.pnlReview.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlExam
        '
        Me.pnlExam.Controls.Add(Me.lblProject)
        Me.pnlExam.Controls.Add(Me.lblTask)
        Me.pnlExam.Controls.Add(Me.lblMark)
        Me.pnlExam.Controls.Add(Me.lblTime)
        Me.pnlExam.Controls.Add(Me.txtQuest)
        Me.pnlExam.Controls.Add(Me.btnPrevTask)
        Me.pnlExam.Controls.Add(Me.btnNextTask)
        Me.pnlExam.Controls.Add(Me.btnPrevProject)
        Me.pnlExam.Controls.Add(Me.btnNextProject)
        Me.pnlExam.Controls.Add(Me.btnSize)
        Me.pnlExam.Controls.Add(Me.btnSuspend)
        Me.pnlExam.Controls.Add(Me.btnEnd)
        Me.pnlExam.Controls.Add(Me.lnkAnswer)
        Me.pnlExam.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlExam.Name = "pnlExam"
        Me.pnlExam.TabIndex = 0
        '
        'lblProject
        '
        Me.lblProject.Location = New System.Drawing.Point(12, 10)
        Me.lblProject.Name = "lblProject"
        Me.lblProject.Size = New System.Drawing.Size(560, 24)
        Me.lblProject.TabIndex = 0
        '
        'lblTask
        '
        Me.lblTask.Location = New System.Drawing.Point(12, 40)
        Me.lblTask.Name = "lblTask"
        Me.lblTask.Size = New System.Drawing.Size(200, 24)
        Me.lblTask.TabIndex = 1
        '
        'lblMark
        '
        Me.lblMark.Location = New System.Drawing.Point(220, 40)
        Me.lblMark.Name = "lblMark"
        Me.lblMark.Size = New System.Drawing.Size(60, 24)
        Me.lblMark.TabIndex = 2
        '
        'lblTime
        '
        Me.lblTime.Location = New System.Drawing.Point(760, 10)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.Size = New System.Drawing.Size(120, 24)
        Me.lblTime.TabIndex = 3
        Me.lblTime.Text = "--:--:--"
        '
        'txtQuest
        '
        Me.txtQuest.Location = New System.Drawing.Point(12, 70)
        Me.txtQuest.Multiline = True
        Me.txtQuest.Name = "txtQuest"
        Me.txtQuest.ReadOnly = True
        Me.txtQuest.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtQuest.Size = New System.Drawing.Size(868, 150)
        Me.txtQuest.TabIndex = 4
        Me.txtQuest.TabStop = False
        '
        'btnPrevTask
        '
        Me.btnPrevTask.Location = New System.Drawing.Point(12, 230)
        Me.btnPrevTask.Name = "btnPrevTask"
        Me.btnPrevTask.Size = New System.Drawing.Size(110, 30)
        Me.btnPrevTask.TabIndex = 5
        Me.btnPrevTask.Text = "前のタスク"
        '
        'btnNextTask
        '
        Me.btnNextTask.Location = New System.Drawing.Point(128, 230)
        Me.btnNextTask.Name = "btnNextTask"
        Me.btnNextTask.Size = New System.Drawing.Size(110, 30)
        Me.btnNextTask.TabIndex = 6
        Me.btnNextTask.Text = "次のタスク"
        '
        'btnPrevProject
        '
        Me.btnPrevProject.Location = New System.Drawing.Point(260, 230)
        Me.btnPrevProject.Name = "btnPrevProject"
        Me.btnPrevProject.Size = New System.Drawing.Size(140, 30)
        Me.btnPrevProject.TabIndex = 7
        Me.btnPrevProject.Text = "前のプロジェクト"
        '
        'btnNextProject
        '
        Me.btnNextProject.Location = New System.Drawing.Point(406, 230)
        Me.btnNextProject.Name = "btnNextProject"
        Me.btnNextProject.Size = New System.Drawing.Size(140, 30)
        Me.btnNextProject.TabIndex = 8
        Me.btnNextProject.Text = "次のプロジェクト"
        '
        'btnSize
        '
        Me.btnSize.Location = New System.Drawing.Point(570, 230)
        Me.btnSize.Name = "btnSize"
        Me.btnSize.Size = New System.Drawing.Size(90, 30)
        Me.btnSize.TabIndex = 9
        Me.btnSize.Text = "文字サイズ"
        '
        'btnSuspend
        '
        Me.btnSuspend.Location = New System.Drawing.Point(670, 230)
        Me.btnSuspend.Name = "btnSuspend"
        Me.btnSuspend.Size = New System.Drawing.Size(90, 30)
        Me.btnSuspend.TabIndex = 10
        Me.btnSuspend.Text = "中断"
        '
        'btnEnd
        '
        Me.btnEnd.Location = New System.Drawing.Point(770, 230)
        Me.btnEnd.Name = "btnEnd"
        Me.btnEnd.Size = New System.Drawing.Size(110, 30)
        Me.btnEnd.TabIndex = 11
        Me.btnEnd.Text = "試験終了"
        '
        'lnkAnswer
        '
        Me.lnkAnswer.Location = New System.Drawing.Point(600, 40)
        Me.lnkAnswer.Name = "lnkAnswer"
        Me.lnkAnswer.Size = New System.Drawing.Size(120, 24)
        Me.lnkAnswer.TabIndex = 12
        Me.lnkAnswer.TabStop = True
        Me.lnkAnswer.Text = "解答動画"
        '
        'pnlReview
        '
        Me.pnlReview.Controls.Add(Me.lblReview)
        Me.pnlReview.Controls.Add(Me.lstResult)
        Me.pnlReview.Controls.Add(Me.btnRetryTask)
        Me.pnlReview.Controls.Add(Me.btnRetryProject)
        Me.pnlReview.Controls.Add(Me.btnClose)
        Me.pnlReview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlReview.Name = "pnlReview"
        Me.pnlReview.TabIndex = 1
        Me.pnlReview.Visible = False
        '
        'lblReview
        '
        Me.lblReview.Location = New System.Drawing.Point(12, 10)
        Me.lblReview.Name = "lblReview"
        Me.lblReview.Size = New System.Drawing.Size(560, 24)
        Me.lblReview.TabIndex = 0
        '
        'lstResult
        '
        Me.lstResult.Location = New System.Drawing.Point(12, 40)
        Me.lstResult.Name = "lstResult"
        Me.lstResult.Size = New System.Drawing.Size(868, 180)
        Me.lstResult.TabIndex = 1
        '
        'btnRetryTask
        '
        Me.btnRetryTask.Location = New System.Drawing.Point(12, 230)
        Me.btnRetryTask.Name = "btnRetryTask"
        Me.btnRetryTask.Size = New System.Drawing.Size(200, 30)
        Me.btnRetryTask.TabIndex = 2
        Me.btnRetryTask.Text = "タスクに再挑戦"
        '
        'btnRetryProject
        '
        Me.btnRetryProject.Location = New System.Drawing.Point(220, 230)
        Me.btnRetryProject.Name = "btnRetryProject"
        Me.btnRetryProject.Size = New System.Drawing.Size(200, 30)
        Me.btnRetryProject.TabIndex = 3
        Me.btnRetryProject.Text = "プロジェクトに再挑戦"
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(770, 230)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(110, 30)
        Me.btnClose.TabIndex = 4
        Me.btnClose.Text = "終了"
        '
        'tmrExam
        '
        Me.tmrExam.Interval = 1000
        '
        'velrovikExam
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(892, 272)
        Me.Controls.Add(Me.pnlExam)
        Me.Controls.Add(Me.pnlReview)
        Me.Font = New System.Drawing.Font("メイリオ", 9.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "velrovikExam"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.TopMost = True
        Me.pnlExam.ResumeLayout(False)
        Me.pnlExam.PerformLayout()
        Me.pnlReview.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlExam As Panel
    Friend WithEvents lblProject As Label
    Friend WithEvents lblTask As Label
    Friend WithEvents lblMark As Label
    Friend WithEvents lblTime As Label
    Friend WithEvents txtQuest As TextBox
    Friend WithEvents btnPrevTask As Button
    Friend WithEvents btnNextTask As Button
    Friend WithEvents btnPrevProject As Button
    Friend WithEvents btnNextProject As Button
    Friend WithEvents btnSize As Button
    Friend WithEvents btnSuspend As Button
    Friend WithEvents btnEnd As Button
    Friend WithEvents lnkAnswer As LinkLabel
    Friend WithEvents pnlReview As Panel
    Friend WithEvents lblReview As Label
    Friend WithEvents lstResult As ListBox
    Friend WithEvents btnRetryTask As Button
    Friend WithEvents btnRetryProject As Button
    Friend WithEvents btnClose As Button
    Friend WithEvents tmrExam As System.Windows.Forms.Timer
End Class
