' Builds a printable result page for the exam held by the start menu's Exam object and shows it in
' a print preview. On Load the form fills three areas in turn: one row per standard, question rows
' with category headers split across two columns, and the exam name, dates, times and answer rate.
' It then draws a radar chart of the per-standard right rates and fits label fonts. PrintResult
' needs the form already loaded, because it paints the filled pnlPrint into a bitmap that the
' PrintDocument scales onto one page.
Imports System.Drawing.Printing

Public Class velrovikPrintResult

#Region "プロパティ"

    Private _StartMenu As velrovikStartMenu
    ''' <summary>
    ''' proCase and the counts below are written by the first loop of _MakeQuest when a question's
    ''' project number plus its 1-based position comes to 15 or 16; in every branch rightTaskCount
    ''' works out to 25 minus leftTaskCount.
    ''' </summary>
    Public proCase As Integer = 0
    Public leftTaskCount As Integer = 0
    Public rightTaskCount As Integer = 0
    Public leftLastRowExists As Boolean = False
    Public rightLastRowExists As Boolean = False

#End Region

#Region "プロシージャ"

    Public Sub New()

        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Me.Text = clsMos.AppConstName
        Me.lblAppName.Text = clsMos.PrintTitleName
        Me.lblTextName.Text = clsMos.CourseName
        Me.lblLevelName.Text = clsMos.LevelName
        Me.pnlQuestListHeader.BackColor = Color.FromArgb(37, 94, 188)
        Me.pnlQuestListHeader2.BackColor = Color.FromArgb(37, 94, 188)
    End Sub

    Private Sub velrovikPrintResult_Load(sender As Object, e As EventArgs) _
        Handles Me.Load
        ' This is the default instance of velrovikStartMenu. Every section below reads its Exam, so
        ' this must be set before the _Make calls.
        _StartMenu = velrovikStartMenu
        ' Rates are taken in list order, so element i of the chart data matches the i-th standard
        ' row that _MakeStandard builds from the same list.
        Dim parByStandardList = _StartMenu.Exam.GetStandardCountList()
        Dim parByStandardRate(parByStandardList.Count - 1) As Integer
        For cntByStandardRate As Integer = 0 To parByStandardRate.Length - 1
            parByStandardRate(cntByStandardRate) = parByStandardList(cntByStandardRate).GetRightRate()
        Next

        Call _MakeStandard()
        Call _MakeQuest()
        Call _MakeExam()

        '出題範囲グラフを描画します
        Dim objClsRadarChart As New clsRadarChart(picRadar)
        objClsRadarChart.IsLargeThumbnail = False
        objClsRadarChart.Radius = 80
        objClsRadarChart.WriteChart(parByStandardRate)

        'ラベルの文字列をパネルサイズに合わせて調整する
        Dim parFontControlList As New List(Of String)
        parFontControlList.Add("pnlStandardList")
        ' Runs after _MakeStandard, so the standard rows are already inside the panel named in the
        ' list when fonts are fitted.
        Call clsCommon.AdjustFont(Me, parFontControlList)

    End Sub

    Private Sub _MakeExam()

        '試験名を設定
        If (_StartMenu.Exam.IsRandom) Then
            lblSelectExam.Text = "ランダム試験"
        Else
            ' Numbered exams show their ExamNo in the title, for example ExamNo 3 gives 第3回模擬試験.
            lblSelectExam.Text = String.Format("第{0}回模擬試験", _StartMenu.Exam.ExamNo)
        End If

        '試験時間を設定
        Dim objClsExamTimer As New clsExamTimer(True)
        lblStartDate.Text = _StartMenu.Exam.StartDate.ToString("yyyy.MM.dd")

        If (_StartMenu.Exam.NoUseTimeCount) Then
            lblExamTime.Text = "--:--:--"
        Else
            objClsExamTimer.UseTime = _StartMenu.Exam.ExamTime
            lblExamTime.Text = objClsExamTimer.GetResultTimeString
        End If

        ' The review time also shows the placeholder when it equals Nothing, that is, the default
        ' value of its type.
        If (_StartMenu.Exam.NoUseTimeCount) Or (_StartMenu.Exam.ReviewTime = Nothing) Then
            lblReviewTime.Text = "--:--:--"
        Else
            objClsExamTimer.UseTime = _StartMenu.Exam.ReviewTime
            lblReviewTime.Text = objClsExamTimer.GetResultTimeString
        End If

        chkNoUseTimeCount.Checked = _StartMenu.Exam.NoUseTimeCount
        chkUseResult.Checked = _StartMenu.Exam.UseResult
        chkUseAnswer.Checked = _StartMenu.Exam.UseAnswer
        ' CInt turns the answer rate into a whole number before it is shown.
        lblExamRate.Text = CStr(CInt(_StartMenu.Exam.GetAnswerRate))
    End Sub

    Private Sub _MakeStandard()

        ' One row per entry of clsMos.StandardList; parByStandardList is read with the same
        ' counter, so it must have at least as many entries.
        Dim arrucS(clsMos.StandardList.Length - 1) As ucPrintResultStandard
        Dim startTop As Integer = 0
        Dim parByStandardList = _StartMenu.Exam.GetStandardCountList()

        For cnt As Integer = 0 To arrucS.Length - 1
            arrucS(cnt) = New ucPrintResultStandard
            arrucS(cnt).Location = New Point(0, startTop)
            arrucS(cnt).SetData(parByStandardList(cnt))
            ' Each row starts where the previous one ends, so rows of height 30 sit at tops 0, 30
            ' and 60.
            startTop += arrucS(cnt).Height
        Next

        pnlStandardList.Controls.AddRange(arrucS)

    End Sub

    Private Sub _MakeQuest()
        Dim objExamQuestCategoryList As New clsExamQuestCategoryList
        If _StartMenu.Exam.ExamNo <> clsMosBase.ExamRandomNo Then
            objExamQuestCategoryList.SetCategoryList(_StartMenu.Exam.ExamNo)
        End If
        Dim objListucResultQuest As New List(Of ucPrintResultQuest)
        Dim projectDisplayNo = 0
        Dim taskCategory As New List(Of Integer)
        Dim NoLastOnLeft As Integer = 1
        Dim projectAllCase As Integer
        ' 25 is the question count this pass works with; QuestList(24) is read as the last
        ' question.
        Dim totalTaskInLeft As Integer = 25
        Dim taskIndexToPrint As Integer
        Dim isSplitAt15 As Boolean = False
        Dim totalProjectPerDoneInLeft As Integer = 3
        Dim columnNextTop(1) As Integer
        Dim parPnlQuestList() As Panel = {pnlQuestList, pnlQuestList2}
        Dim columnIndex As Integer = 0
        Dim totalProCount As Integer = 0
        If _StartMenu.Exam.IsRandom Then
            ' projectAllCase is the project number of the last question (ProjectIndex for random
            ' exams), which is the project count when projects are numbered from 1.
            projectAllCase = _StartMenu.Exam.QuestList(24).ProjectIndex
        Else
            projectAllCase = _StartMenu.Exam.QuestList(24).ProjectNo
        End If

        For cntByQuestList As Integer = 0 To _StartMenu.Exam.QuestList.Count - 1
            Dim projectCond As Integer
            If _StartMenu.Exam.IsRandom Then
                projectCond = _StartMenu.Exam.QuestList(cntByQuestList).ProjectIndex

                If cntByQuestList < 24 Then
                    ' NoLastOnLeft holds the next question's project, so a difference between the
                    ' two marks the last question of a project, and that question's Task is
                    ' recorded in taskCategory.
                    NoLastOnLeft = _StartMenu.Exam.QuestList(cntByQuestList + 1).ProjectIndex
                Else
                    If taskCategory.Count <> projectAllCase Then
                        taskCategory.Add(_StartMenu.Exam.QuestList(24).Task)
                    End If
                End If

                If projectCond <> NoLastOnLeft Then
                    taskCategory.Add(_StartMenu.Exam.QuestList(cntByQuestList).Task)
                End If
            Else
                projectCond = _StartMenu.Exam.QuestList(cntByQuestList).ProjectNo
                If cntByQuestList < 24 Then
                    NoLastOnLeft = _StartMenu.Exam.QuestList(cntByQuestList + 1).ProjectNo
                Else
                    If taskCategory.Count <> projectAllCase Then
                        taskCategory.Add(_StartMenu.Exam.QuestList(24).Task)
                    End If
                End If

                If projectCond <> NoLastOnLeft Then
                    taskCategory.Add(_StartMenu.Exam.QuestList(cntByQuestList).Task)
                End If
            End If

            ' Either sum-of-15 branch sets isSplitAt15, so once one matches, the sum-of-16
            ' branches are skipped for the rest of the list.
            If (projectCond + (cntByQuestList + 1)) = 15 _
                AndAlso _StartMenu.Exam.QuestList(cntByQuestList).ProjectNo <> _StartMenu.Exam.QuestList(cntByQuestList + 1).ProjectNo Then
                ' Example: position 10 in project 5 sums to 15; if question 11 starts project 6,
                ' then proCase = 5, leftTaskCount = 10 and rightTaskCount = (P + 25) - 15 - (P -
                ' 5) = 15.
                proCase = NoLastOnLeft - 1
                leftTaskCount = 15 - proCase
                leftLastRowExists = False
                taskIndexToPrint = projectAllCase - proCase
                rightTaskCount = (projectAllCase + totalTaskInLeft) - (proCase + leftTaskCount) - taskIndexToPrint
                isSplitAt15 = True

            ElseIf (projectCond + (cntByQuestList + 1)) = 15 _
                    AndAlso _StartMenu.Exam.QuestList(cntByQuestList).ProjectNo = _StartMenu.Exam.QuestList(cntByQuestList + 1).ProjectNo Then
                ' Here the project continues past this question, so proCase keeps the next
                ' question's project, the left count is taken from 16, and leftLastRowExists is
                ' set.
                proCase = NoLastOnLeft
                leftTaskCount = 16 - proCase
                leftLastRowExists = True
                taskIndexToPrint = projectAllCase - proCase
                rightTaskCount = (projectAllCase + totalTaskInLeft) - (proCase + leftTaskCount) - taskIndexToPrint
                isSplitAt15 = True

            ElseIf (projectCond + (cntByQuestList + 1)) = 16 _
                    AndAlso Not isSplitAt15 _
                    AndAlso _StartMenu.Exam.QuestList(cntByQuestList).ProjectNo <> _StartMenu.Exam.QuestList(cntByQuestList + 1).ProjectNo Then
                ' Reached only while no sum of 15 has been seen earlier in the list; as in the
                ' branch below, the left count is taken from 16.
                proCase = NoLastOnLeft - 1
                leftTaskCount = 16 - proCase
                leftLastRowExists = True
                taskIndexToPrint = projectAllCase - proCase
                rightTaskCount = (projectAllCase + totalTaskInLeft) - (proCase + leftTaskCount) - taskIndexToPrint

            ElseIf (projectCond + (cntByQuestList + 1)) = 16 _
                    AndAlso Not isSplitAt15 _
                    AndAlso _StartMenu.Exam.QuestList(cntByQuestList).ProjectNo = _StartMenu.Exam.QuestList(cntByQuestList + 1).ProjectNo Then
                proCase = NoLastOnLeft
                leftTaskCount = 16 - proCase
                leftLastRowExists = True
                taskIndexToPrint = projectAllCase - proCase
                rightTaskCount = (projectAllCase + totalTaskInLeft) - (proCase + leftTaskCount) - taskIndexToPrint
            End If

        Next
        For cntByQuestList As Integer = 0 To _StartMenu.Exam.QuestList.Count - 1

            ' The category list is built from each question's own ExamNo, so a random exam that
            ' mixes questions from several exams still finds each question's header.
            Dim objExamQuestCategoryList02 As New clsExamQuestCategoryList
            objExamQuestCategoryList02.SetCategoryList(_StartMenu.Exam.QuestList(cntByQuestList).ExamNo)
            Dim objExamQuestCategory = objExamQuestCategoryList02.GetCategory(_StartMenu.Exam.QuestList(cntByQuestList).QuestNo, True)

            ' When a category is found, a header row goes in before the question row.
            ' projectDisplayNo counts headers only, and question rows keep their position number.
            If Not IsNothing(objExamQuestCategory) Then
                projectDisplayNo += 1
                Dim objucPrintResultQuest As New ucPrintResultQuest
                objucPrintResultQuest.SetCategoryData(projectDisplayNo, objExamQuestCategory.Title)
                objListucResultQuest.Add(objucPrintResultQuest)
            End If

            Dim objucResultQuest As New ucPrintResultQuest
            ' cntByQuestList + 1 is the 1-based question number shown in the row.
            objucResultQuest.SetData(cntByQuestList + 1, _StartMenu.Exam.QuestList(cntByQuestList))

            objListucResultQuest.Add(objucResultQuest)

        Next
        ' Rows go to the left panel until a fourth header appears; that header and every row after
        ' it go to the right panel, because columnIndex never returns to 0.
        For rowIndex = 0 To (objListucResultQuest.Count - 1)
            If objListucResultQuest(rowIndex).IsCategory = True Then
                totalProCount = totalProCount + 1
            End If
            If (totalProCount > totalProjectPerDoneInLeft) Then
                columnIndex = 1
            End If
            ' columnNextTop keeps the next free top for each column, so rows stack without gaps
            ' in the order they were built.
            objListucResultQuest(rowIndex).Location = New Point(0, columnNextTop(columnIndex))
            parPnlQuestList(columnIndex).Controls.Add(objListucResultQuest(rowIndex))
            columnNextTop(columnIndex) += objListucResultQuest(rowIndex).Height

        Next
        ' Label15 and Label20 are moved just below the last row of each column; a column with no
        ' rows puts its label at top 0.
        Label15.Location = New Point(0, columnNextTop(0))
        Label15.Visible = True
        Label20.Location = New Point(0, columnNextTop(1))
        Label20.Visible = True

    End Sub
#End Region

    ''' <summary>
    ''' 結果ページ(pnlPrint)を印刷する(印刷プレビューを表示する)。フォームを表示して(Load 後に)呼ぶ
    ''' </summary>
    Public Sub PrintResult()
        ' The bitmap and document stay alive until the preview closes, and the PrintPage handler
        ' relies on this because it reads bmp.
        Using bmp As New Bitmap(pnlPrint.Width, pnlPrint.Height),
              g As Graphics = Graphics.FromImage(bmp),
              doc As New PrintDocument,
              dlg As New PrintPreviewDialog
            ' Without a printer the preview cannot be made (Mono throws InvalidPrinterException).
            If Not doc.PrinterSettings.IsValid Then
                MessageBox.Show(Me, "プリンターがインストールされていないため、印刷できません。", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
            ' Mono's DrawToBitmap skips child controls, so each control is painted here,
            ' back to front, at its place in pnlPrint.
            Dim drawControl As Action(Of Control) = Nothing
            ' The lambda calls itself, so drawControl is declared first and assigned here. Save
            ' and Restore undo this control's offset and clip, so each child is offset from its
            ' parent's origin and clipped to its own bounds.
            drawControl = Sub(ctl As Control)
                              Dim state = g.Save()
                              g.TranslateTransform(ctl.Left, ctl.Top)
                              g.IntersectClip(New Rectangle(0, 0, ctl.Width, ctl.Height))
                              Dim pea As New PaintEventArgs(g, ctl.ClientRectangle)
                              ' Calling InvokePaintBackground and InvokePaint through this form
                              ' runs the other control's paint code on g.
                              InvokePaintBackground(ctl, pea)
                              InvokePaint(ctl, pea)
                              ' Index 0 is the front of the z-order, so counting down paints the
                              ' rearmost control first and lets the front ones overdraw it; hidden
                              ' children and their subtrees are skipped.
                              For cnt As Integer = ctl.Controls.Count - 1 To 0 Step -1
                                  If ctl.Controls(cnt).Visible Then drawControl(ctl.Controls(cnt))
                              Next
                              g.Restore(state)
                          End Sub
            ' Cancels the offset of pnlPrint that drawControl adds, so the panel lands at the
            ' bitmap's origin.
            g.TranslateTransform(-pnlPrint.Left, -pnlPrint.Top)
            drawControl(pnlPrint)

            '余白内に縦横比を保って収める
            AddHandler doc.PrintPage,
                Sub(sender As Object, e As PrintPageEventArgs)
                    ' Example: margins of 650x900 and a 1300x1200 bitmap give ratios 0.5 and 0.75;
                    ' the smaller one, 0.5, prints the image at 650x600, so it fits both ways on a
                    ' single page.
                    Dim scale As Single = Math.Min(e.MarginBounds.Width / bmp.Width, e.MarginBounds.Height / bmp.Height)
                    e.Graphics.DrawImage(bmp, e.MarginBounds.Left, e.MarginBounds.Top, bmp.Width * scale, bmp.Height * scale)
                End Sub
            dlg.Document = doc
            ' ShowDialog is modal, so the Using block disposes bmp and doc only after the preview
            ' closes.
            dlg.ShowDialog(Me)
        End Using
    End Sub

End Class
