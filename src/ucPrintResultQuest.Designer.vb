<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucPrintResultQuest
    Inherits System.Windows.Forms.UserControl

    'UserControl は Dispose をオーバーライドしてコンポーネントの一覧をクリーンアップします。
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
        Me.lblLine = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblNo = New System.Windows.Forms.Label()
        Me.lblMark = New System.Windows.Forms.Label()
        Me.lblStandard = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblLine
        '
        Me.lblLine.BackColor = System.Drawing.Color.Gainsboro
        Me.lblLine.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblLine.Location = New System.Drawing.Point(0, 0)
        Me.lblLine.Margin = New System.Windows.Forms.Padding(0)
        Me.lblLine.Name = "lblLine"
        Me.lblLine.Size = New System.Drawing.Size(400, 1)
        Me.lblLine.TabIndex = 0
        '
        'lblTitle
        '
        Me.lblTitle.Font = New System.Drawing.Font("メイリオ", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.Black
        Me.lblTitle.Location = New System.Drawing.Point(0, 1)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(400, 23)
        Me.lblTitle.TabIndex = 1
        Me.lblTitle.Text = "プロジェクト"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblTitle.UseMnemonic = False
        Me.lblTitle.Visible = False
        '
        'lblNo
        '
        Me.lblNo.Font = New System.Drawing.Font("メイリオ", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblNo.ForeColor = System.Drawing.Color.Black
        Me.lblNo.Location = New System.Drawing.Point(94, 1)
        Me.lblNo.Name = "lblNo"
        Me.lblNo.Size = New System.Drawing.Size(84, 23)
        Me.lblNo.TabIndex = 2
        Me.lblNo.Text = "1"
        Me.lblNo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblNo.Visible = False
        '
        'lblMark
        '
        Me.lblMark.Font = New System.Drawing.Font("メイリオ", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblMark.ForeColor = System.Drawing.Color.Black
        Me.lblMark.Location = New System.Drawing.Point(280, 1)
        Me.lblMark.Name = "lblMark"
        Me.lblMark.Size = New System.Drawing.Size(44, 23)
        Me.lblMark.TabIndex = 3
        Me.lblMark.Text = "○"
        Me.lblMark.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblMark.Visible = False
        '
        'lblStandard
        '
        Me.lblStandard.Font = New System.Drawing.Font("メイリオ", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblStandard.ForeColor = System.Drawing.Color.Black
        Me.lblStandard.Location = New System.Drawing.Point(324, 1)
        Me.lblStandard.Name = "lblStandard"
        Me.lblStandard.Size = New System.Drawing.Size(76, 23)
        Me.lblStandard.TabIndex = 4
        Me.lblStandard.Text = "1"
        Me.lblStandard.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblStandard.Visible = False
        '
        'ucPrintResultQuest
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.lblNo)
        Me.Controls.Add(Me.lblMark)
        Me.Controls.Add(Me.lblStandard)
        Me.Controls.Add(Me.lblLine)
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "ucPrintResultQuest"
        Me.Size = New System.Drawing.Size(400, 24)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblLine As Label
    Friend WithEvents lblTitle As Label
    Friend WithEvents lblNo As Label
    Friend WithEvents lblMark As Label
    Friend WithEvents lblStandard As Label
End Class
