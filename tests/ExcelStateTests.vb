Imports Excel = Microsoft.Office.Interop.Excel
Imports MOS365.Tests.GradingTests

''' <summary>
''' Tasks whose right answer leaves state the stand-in must hold as Excel does: a range of several areas, the text a
''' number format shows, and a sheet the user adds.
''' </summary>
Public Class ExcelStateTests

    ''' <summary>
    ''' Q2_03: one rule set on the two areas C4:C40,E4:E40 lands on them only, not on column D between them.
    ''' </summary>
    <Fact>
    Public Sub Exam2RuleOnTwoAreasTask()
        Dim rule = Sub(app As Excel.Application, address As String)
                       Dim condition As Excel.FormatCondition = Sheet(app, "顧客").Range(address).FormatConditions.Add(Excel.XlFormatConditionType.xlExpression, Formula1:="=$H4>500000")
                       condition.Font.Color = RGB(0, 112, 192)
                       condition.Font.Italic = True
                   End Sub
        Assert.True(Grade(2, 3, Sub(app) rule(app, "C4:C40,E4:E40")))
        Assert.False(Grade(2, 3, Sub(app) rule(app, "C4:E40")))
    End Sub

    ''' <summary>
    ''' The graders compare Range.Text, the value as its number format shows it: 0% (Q1_05, Q5_10), #,##0 (Q4_13,
    ''' Q5_10) and dates (Q2_13 mmm-yyyy, Q2_17 yyyy/m/d(aaa)); Q5_05 reads the accounting formats back.
    ''' </summary>
    <Fact>
    Public Sub NumberFormatTasksGradeTheShownText()
        Dim scenario = Sub(app As Excel.Application, shown As Double)
                           Dim ws = Sheet(app, "売上実績")
                           DirectCast(ws.Scenarios(), Excel.Scenarios).Add("115%", ws.Range("F1"), 1.15)
                           ws.Range("F1").Value = shown
                       End Sub
        Assert.True(Grade(1, 5, Sub(app) scenario(app, 1.15)))
        Assert.False(Grade(1, 5, Sub(app) scenario(app, 1)))

        Assert.True(Grade(2, 13, Sub(app) Sheet(app, "留学希望者").Range("C4:C48").NumberFormat = "mmm-yyyy"))
        Assert.False(Grade(2, 13, Sub(app) Sheet(app, "留学希望者").Range("C4:C48").NumberFormat = "mmm-yy"))

        Dim series = Sub(app As Excel.Application, days As Integer)
                         Dim ws = Sheet(app, "詳細")
                         For i = 1 To 15
                             ws.Range("C" & (4 + i)).Value = 45371 + days * i
                         Next
                         ws.Range("C4:C19").NumberFormat = "yyyy/m/d(aaa)"
                     End Sub
        Assert.True(Grade(2, 17, Sub(app) series(app, 7)))
        Assert.False(Grade(2, 17, Sub(app) series(app, 1)))

        ' Rows 6, 11 and 15 repeat the row above them.
        Dim removeDuplicates = Sub(app As Excel.Application, kept As Integer())
                                   Dim ws = Sheet(app, "商品マスター")
                                   For i = 0 To kept.Length - 1
                                       ws.Range("B" & (4 + i) & ":F" & (4 + i)).Value = ws.Range("B" & kept(i) & ":F" & kept(i)).Value
                                   Next
                                   ws.Range("B" & (4 + kept.Length) & ":F15").Value = Nothing
                               End Sub
        Assert.True(Grade(4, 13, Sub(app) removeDuplicates(app, {4, 5, 7, 8, 9, 10, 12, 13, 14})))
        Assert.False(Grade(4, 13, Sub(app) removeDuplicates(app, {4, 5, 6, 7, 8, 9, 10, 12, 13, 14})))

        Dim accounting = "_-\$* #,##0.00_ ;_-\$* -#,##0.00 ;_-\$* ""-""??_ ;_-@_ "
        Assert.True(Grade(5, 5, Sub(app) Sheet(app, "商品").Range("I4:I30").NumberFormat = accounting))
        Assert.False(Grade(5, 5, Sub(app) Sheet(app, "商品").Range("I4:I31").NumberFormat = accounting))

        ' Excel's sort keeps the order of rows with the same key.
        Dim sort = Sub(app As Excel.Application, order As String())
                       Dim ws = Sheet(app, "前期")
                       Dim rows = Enumerable.Range(4, 20).Select(Function(r) ws.Range("B" & r & ":H" & r).Value).OrderBy(Function(v) Array.IndexOf(order, v(1, 2))).ToList()
                       For i = 0 To 19
                           ws.Range("B" & (4 + i) & ":H" & (4 + i)).Value = rows(i)
                       Next
                   End Sub
        Assert.True(Grade(5, 10, Sub(app) sort(app, {"ビジネス", "教養", "料理", "趣味"})))
        Assert.False(Grade(5, 10, Sub(app) sort(app, {"教養", "ビジネス", "料理", "趣味"})))
    End Sub

    ''' <summary>
    ''' Q5_20: the scenario summary goes on a sheet the user adds and names シナリオ情報 (after 輸送コスト, which keeps
    ''' its part sheet4.xml); the grader reads the two scenarios from the saved 輸送コスト part.
    ''' </summary>
    <Fact>
    Public Sub Exam5ScenarioSummaryOnAnAddedSheetTask()
        Dim cells = Function(x As Integer, y As Integer) String.Format("<inputCells r=""D4"" val=""{0}""/><inputCells r=""D5"" val=""{1}""/><inputCells r=""D6"" val=""200""/>", x, y)
        Dim saved As String = GradingTests.Saved(5, "mogi5-project4.xlsx", ("xl/worksheets/sheet4.xml", Function(xml) xml.Replace("</sheetData>", "</sheetData><scenarios current=""1"" show=""1"" sqref=""G8"">" &
            "<scenario name=""シナリオA"" locked=""1"" count=""3"">" & cells(300, 0) & "</scenario><scenario name=""シナリオB"" locked=""1"" count=""3"">" & cells(0, 300) & "</scenario></scenarios>")))
        Dim summary = Sub(app As Excel.Application, f7 As Integer)
                          Dim ws As Excel.Worksheet = app.ActiveWorkbook.Worksheets.Add(After:=Sheet(app, "輸送コスト"))
                          ws.Name = "シナリオ情報"
                          ws.Range("E3:F3").Value = {"シナリオA", "シナリオB"}
                          ws.Range("E6:F8").Value = New Object(,) {{300, 0}, {0, f7}, {200, 200}}
                      End Sub
        Assert.True(Grade(5, 20, Sub(app) summary(app, 300), saved))
        Assert.False(Grade(5, 20, Sub(app) summary(app, 200), saved))
        Assert.False(Grade(5, 20, Sub(app) Return, saved))
    End Sub

End Class
