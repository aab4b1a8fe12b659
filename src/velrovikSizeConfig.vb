''' <summary>
''' Popup for adjusting the owner's text size: the constructor seeds the track bar from
''' owner.getTextSize, scales and centers the controls, and calls FontSet_Fixed(True); button clicks
''' and scrolls pass the value to setTextSize. Losing activation closes the popup and calls
''' FontSet_Fixed(False), and closing reactivates the owner.
''' </summary>
Public Class velrovikSizeConfig

    Dim ownerFm As velrovikExam
    Public Sub New(ByRef owner As velrovikExam)

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        trbSize.Value = owner.getTextSize
        Me.Owner = owner
        ownerFm = owner

        ' Scaled by GetDpi.X / 96; at 144 this is 1.5, so the height becomes 120.
        Me.Height = 80 * (GetDpi.X / 96)
        Me.Width = Me.Width * (GetDpi.X / 96)
        trbSize.Width = trbSize.Width * (GetDpi.X / 96)

        ' Half the leftover client width, so the two buttons and the bar sit centered as one row.
        Dim cx As Integer = (Me.ClientSize.Width - (btnMinus.Width + btnPlus.Width + trbSize.Width)) / 2
        btnMinus.Left = cx
        trbSize.Left = cx + btnMinus.Width
        btnPlus.Left = cx + btnMinus.Width + trbSize.Width


        'タスクバーの上、画面左側に表示
        Me.Location = New Point(30, owner.Top + owner.Height - 30 - Me.Height)
        velrovikExam.FontSet_Fixed(True)
    End Sub

    Private Sub velrovikSizeConfig_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
        Me.Close()
        velrovikExam.FontSet_Fixed(False)
    End Sub

    Private Sub velrovikSizeConfig_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ownerFm.Activate()
    End Sub

    Private Sub btnPlus_Click(sender As Object, e As EventArgs) Handles btnPlus.Click
        ' Checking the bound first keeps Value inside the track bar's range.
        If trbSize.Maximum > trbSize.Value Then
            trbSize.Value += 1
            setSize(trbSize.Value)
        End If
    End Sub

    Private Sub btnMinus_Click(sender As Object, e As EventArgs) Handles btnMinus.Click
        If trbSize.Minimum < trbSize.Value Then
            trbSize.Value -= 1
            setSize(trbSize.Value)
        End If
    End Sub

    Private Sub trbSize_Scroll(sender As Object, e As EventArgs) Handles trbSize.Scroll
        setSize(trbSize.Value)
    End Sub

    Private Sub setSize(level As Integer)
        ownerFm.setTextSize(level)
    End Sub

End Class
