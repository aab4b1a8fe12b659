<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucPrintResultStandard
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
        Me.lblStandardName = New System.Windows.Forms.Label()
        Me.lblCount = New System.Windows.Forms.Label()
        Me.lblRate = New System.Windows.Forms.Label()
        Me.lblLine = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblStandardName
        '
        Me.lblStandardName.Font = New System.Drawing.Font("メイリオ", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblStandardName.ForeColor = System.Drawing.Color.Black
        Me.lblStandardName.Location = New System.Drawing.Point(0, 0)
        Me.lblStandardName.Name = "lblStandardName"
        Me.lblStandardName.Size = New System.Drawing.Size(370, 44)
        Me.lblStandardName.TabIndex = 0
        Me.lblStandardName.Text = "出題範囲名"
        Me.lblStandardName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCount
        '
        Me.lblCount.Font = New System.Drawing.Font("メイリオ", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblCount.ForeColor = System.Drawing.Color.Black
        Me.lblCount.Location = New System.Drawing.Point(370, 0)
        Me.lblCount.Name = "lblCount"
        Me.lblCount.Size = New System.Drawing.Size(90, 44)
        Me.lblCount.TabIndex = 1
        Me.lblCount.Text = "0 / 0"
        Me.lblCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblRate
        '
        Me.lblRate.Font = New System.Drawing.Font("メイリオ", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblRate.ForeColor = System.Drawing.Color.Black
        Me.lblRate.Location = New System.Drawing.Point(460, 0)
        Me.lblRate.Name = "lblRate"
        Me.lblRate.Size = New System.Drawing.Size(90, 44)
        Me.lblRate.TabIndex = 2
        Me.lblRate.Text = "0%"
        Me.lblRate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblLine
        '
        Me.lblLine.BackColor = System.Drawing.Color.SteelBlue
        Me.lblLine.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblLine.Location = New System.Drawing.Point(0, 44)
        Me.lblLine.Margin = New System.Windows.Forms.Padding(0)
        Me.lblLine.Name = "lblLine"
        Me.lblLine.Size = New System.Drawing.Size(550, 1)
        Me.lblLine.TabIndex = 3
        '
        'ucPrintResultStandard
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.lblStandardName)
        Me.Controls.Add(Me.lblCount)
        Me.Controls.Add(Me.lblRate)
        Me.Controls.Add(Me.lblLine)
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "ucPrintResultStandard"
        Me.Size = New System.Drawing.Size(550, 45)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblStandardName As Label
    Friend WithEvents lblCount As Label
    Friend WithEvents lblRate As Label
    Friend WithEvents lblLine As Label
End Class
