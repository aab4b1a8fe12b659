Imports Excel = Microsoft.Office.Interop.Excel

Public Class BorderTests

    ''' <summary>
    ''' These graders check that the task's table keeps the borders it starts with (e.g. G9's left edge is F9's right
    ''' edge), so they grade right only when the workbook opens with them. The work fills each formula cell; {r} and
    ''' {c} stand for the cell's row and column.
    ''' </summary>
    <Fact>
    Public Sub TasksKeepingTheTableBordersGradeRightAfterTheWork()
        Dim tasks As Object()() = {
            New Object() {1S, 13S, "ローンプラン", "C9:F12", "=PMT($C$3/12,$B{r},{c}$8)"},
            New Object() {1S, 14S, "ポイントアップキャンペーン", "D5", "=RANDARRAY(5,3,2,5,TRUE)"},
            New Object() {1S, 16S, "結果一覧", "P6", "=AVERAGEIFS(M4:M304,B4:B304,P4,E4:E304,P5)"},
            New Object() {2S, 14S, "留学希望者", "J4:J48", "=LET(成績,AVERAGE(H{r}:I{r}),IFS(成績>250,""A"",成績>200,""B"",成績>150,""C"",TRUE,""D""))"},
            New Object() {2S, 15S, "留学費用", "C9:F12", "=NPER($C$3/12,{c}$8,$B{r},$C$4)"},
            New Object() {3S, 5S, "受注一覧（7月）", "H4:H16", "=G{r}*$K$2"},
            New Object() {4S, 3S, "2023実績合計", "F4:F12", "=IFS(E{r}>=30000,""AA"",E{r}>=15000,""A"",TRUE,"""")"},
            New Object() {4S, 5S, "利用履歴", "N7:N10", "=AVERAGEIFS(利用履歴[利用代金],利用履歴[利用区分],M{r},利用履歴[会員種別],$M$6)"},
            New Object() {4S, 20S, "住宅ローン", "C8:F10", "=NPER($C$3/12,{c}$7,$B{r},0,$C$4)"}}
        For Each t In tasks
            Assert.True(GradingTests.Grade(CShort(t(0)), CShort(t(1)), Sub(app) Fill(GradingTests.Sheet(app, CStr(t(2))).Range(t(3)), CStr(t(4)))), $"Q{t(0)}_{t(1)}")
        Next
    End Sub

    Private Shared Sub Fill(area As Excel.Range, formula As String)
        For r = 1 To area.Rows.Count
            For c = 1 To area.Columns.Count
                area(r, c).Formula = formula.Replace("{r}", CStr(area.Row + r - 1)).Replace("{c}", Chr(63 + area.Column + c))
            Next
        Next
    End Sub

    ''' <summary>
    ''' An edge is one line for the two cells beside it: F9:F12's right border is G9:G12's left one, so removing it
    ''' from F9:F12 loses the border Q1_13 keeps.
    ''' </summary>
    <Fact>
    Public Sub KeptBorderRemovedFromTheNeighbouringSideGradesWrong()
        Assert.False(GradingTests.Grade(1, 13, Sub(app)
                                                   Dim ws = GradingTests.Sheet(app, "ローンプラン")
                                                   Fill(ws.Range("C9:F12"), "=PMT($C$3/12,$B{r},{c}$8)")
                                                   ws.Range("F9:F12").Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle = Excel.XlLineStyle.xlLineStyleNone
                                               End Sub))
    End Sub

End Class
