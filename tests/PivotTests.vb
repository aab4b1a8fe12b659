Imports Excel = Microsoft.Office.Interop.Excel
Imports MOS365.Tests.GradingTests
Imports Rec = System.Collections.Generic.Dictionary(Of String, Object)

''' <summary>
''' Pivot table tasks. Excel lays a pivot table out; here the user's part does, as Excel would: it writes the cells
''' and sets the layout members (TableRange1, RowRange, DataBodyRange...) to them.
''' </summary>
Public Class PivotTests
    ''' <summary>
    ''' The SpreadsheetML main namespace. Each replacement pivot table or pivot cache part below
    ''' uses it as its default xmlns.
    ''' </summary>
    Private Const Main As String = "http://schemas.openxmlformats.org/spreadsheetml/2006/main"
    ''' <summary>
    ''' A culture-aware ja-JP comparer that does not ignore case. LayOut uses it as the last
    ''' tie-breaker when ordering string row keys.
    ''' </summary>
    Private Shared ReadOnly Ja As StringComparer = StringComparer.Create(Globalization.CultureInfo.GetCultureInfo("ja-JP"), False)

    ''' <summary>
    ''' PivotTables() returns Object and is cast before Add is called. The tests pass either a
    ''' source Range or a sheet name string as source, and an address such as "A3" as destination.
    ''' </summary>
    Private Shared Function NewPivot(ws As Excel.Worksheet, source As Object, destination As String) As Excel.PivotTable
        Return DirectCast(ws.PivotTables(), Excel.PivotTables).Add(source, destination)
    End Function

    ''' <summary>
    ''' Builds a total function that converts each record's value in the column with CDbl and adds
    ''' them up, so a non-numeric cell throws. For example, values 100 and 250 give 350. An empty
    ''' group gives 0.
    ''' </summary>
    Private Shared Function Sum(col As String) As Func(Of IEnumerable(Of Rec), Object)
        Return Function(rs) rs.Sum(Function(x) CDbl(x(col)))
    End Function

    ''' <summary>
    ''' Builds a row-key selector that returns the record's raw cell value. LayOut groups and sorts
    ''' on it, so the value's runtime type decides where it sorts.
    ''' </summary>
    Private Shared Function Field(col As String) As Func(Of Rec, Object)
        Return Function(x) x(col)
    End Function

    ''' <summary>
    ''' Lays a pivot table with row fields out as Excel does (compact form) from its TableRange1's first cell: the
    ''' header row, each row item in ascending order with its totals (nested items below), then the grand total;
    ''' sets TableRange1, RowRange and DataBodyRange to those cells.
    ''' </summary>
    Private Shared Sub LayOut(pt As Excel.PivotTable, src As Excel.Range, rows As Func(Of Rec, Object)(),
                              data As (Caption As String, Total As Func(Of IEnumerable(Of Rec), Object))(), Optional keep As Func(Of Rec, Boolean) = Nothing)
        ' A multi-cell range's Value is a 1-based 2-D array. Its row 1 holds the header texts that
        ' become the record keys.
        Dim v = DirectCast(src.Value, Object(,))
        ' Each data row from 2 down becomes a dictionary keyed by header text, so a repeated
        ' header makes ToDictionary throw. When keep is Nothing, If substitutes an accept-all
        ' predicate. For example, a three-row range gives two records before filtering.
        Dim recs = Enumerable.Range(2, v.GetLength(0) - 1).Select(Function(i) Enumerable.Range(1, v.GetLength(1)).ToDictionary(Function(c) CStr(v(1, c)), Function(c) v(i, c))).
            Where(If(keep, Function(x) True)).ToList()
        ' The layout starts at the first cell Add gave TableRange1. r is the row cursor that put
        ' and level share, and it starts on the header row.
        Dim ws = pt.TableRange1.Worksheet, r0 = pt.TableRange1.Row, c0 = pt.TableRange1.Column, r = r0
        ' put writes the label in the first column and one cell per data field to its right. When
        ' rs is Nothing it writes the captions (the header row); otherwise it writes each total
        ' computed over rs.
        Dim put = Sub(label As Object, rs As IEnumerable(Of Rec))
                      ws.Cells(r, c0).Value = label
                      For i = 0 To data.Length - 1
                          ws.Cells(r, c0 + 1 + i).Value = If(rs Is Nothing, data(i).Caption, data(i).Total(rs))
                      Next
                  End Sub
        ' level is declared as Nothing first so that the lambda assigned to it can call itself.
        Dim level As Action(Of IEnumerable(Of Rec), Integer) = Nothing
        level = Sub(rs, n)
                    ' Keys that are not strings sort first, because False orders before True.
                    ' These numbers then sort by value, and strings follow in Ja order. For
                    ' example, keys 10, 2 and "A" come out as 2, 10, "A". An empty cell's Nothing
                    ' key is not a String, and CDbl turns it into 0.
                    For Each g In rs.GroupBy(rows(n)).OrderBy(Function(x) TypeOf x.Key Is String).ThenBy(Function(x) If(TypeOf x.Key Is String, 0, CDbl(x.Key))).ThenBy(Function(x) CStr(x.Key), Ja)
                        ' The cursor moves down before each write, so every group gets its own
                        ' row, in depth-first order.
                        r += 1
                        put(g.Key, g)
                        ' Only this group's records go to the next row field. The parent's line
                        ' thus carries its subtotal, and its child items follow directly below in
                        ' the same label column.
                        If n + 1 < rows.Length Then level(g, n + 1)
                    Next
                End Sub
        ' The header row sits at the table's first row; LayOut writes the row-label caption and
        ' one data caption per field there.
        put("行ラベル", Nothing)
        level(recs, 0)
        ' The grand total goes one row below the last item and is computed over every kept record,
        ' not over the group rows.
        r += 1
        put("総計", recs)
        ' For a table at A3 with three items and two data fields, the header is A3, the items are
        ' A4:A6 and the total is A7. TableRange1 is therefore A3:C7.
        pt.TableRange1 = ws.Range(ws.Cells(r0, c0), ws.Cells(r, c0 + data.Length))
        ' RowRange includes the header row. Later code relies on this when it counts
        ' RowRange.Count - 1 lines or skips its first cell.
        pt.RowRange = ws.Range(ws.Cells(r0, c0), ws.Cells(r, c0))
        ' DataBodyRange leaves out the header row and the label column but keeps the grand total
        ' row; in the example above it is B4:C7.
        pt.DataBodyRange = ws.Range(ws.Cells(r0 + 1, c0 + 1), ws.Cells(r, c0 + data.Length))
    End Sub

    ''' <summary>
    ''' Q2_25 and Q3_22: a calculated field added through CalculatedFields becomes a data field ("合計 / 次期目標",
    ''' "合計 / 粗利率"); its cells hold what Excel computes from the sums, so Q3_22's ratios follow from 上期実績.
    ''' </summary>
    <Fact>
    Public Sub CalculatedFieldTasks()
        ' target differs between its two runs only in the number format given to the calculated
        ' data field: "#,##0" is asserted to pass and "0.0" to fail.
        Dim target = Sub(app As Excel.Application, format As String)
                         Dim src = Sheet(app, "売上明細").Range("B3:D51"), pt = NewPivot(Sheet(app, "次期目標"), src, "B3")
                         pt.AddFields("コース")
                         pt.AddDataField(pt.PivotFields("売上金額"))
                         ' The formula applies to each summed value. LayOut's second total
                         ' therefore multiplies the group's sum by 1.1, so a sum of 1000 gives
                         ' 1100.
                         pt.CalculatedFields.Add("次期目標", "=売上金額*1.1")
                         pt.AddDataField(pt.PivotFields("次期目標")).NumberFormat = format
                         ' The captions passed here match the data field names that AddDataField
                         ' is expected to produce.
                         LayOut(pt, src, {Field("コース")}, {("合計 / 売上金額", Sum("売上金額")), ("合計 / 次期目標", Function(rs) CDbl(Sum("売上金額")(rs)) * 1.1)})
                     End Sub
        Assert.True(Grade(2, 25, Sub(app) target(app, "#,##0")))
        Assert.False(Grade(2, 25, Sub(app) target(app, "0.0")))

        ' divisor names the field under the ratio: 売上金額 is asserted to pass and 注文数 to fail.
        Dim margin = Sub(app As Excel.Application, divisor As String)
                         Dim src = Sheet(app, "上期実績").Range("A3:E63"), pt = NewPivot(Sheet(app, "売上分析"), src, "A3")
                         pt.AddFields("商品名")
                         pt.AddDataField(pt.PivotFields("注文数"))
                         pt.AddDataField(pt.PivotFields("売上金額"))
                         pt.CalculatedFields.Add("粗利率", "=粗利/" & divisor)
                         pt.AddDataField(pt.PivotFields("粗利率")).NumberFormat = "0%"
                         ' The ratio divides the sum of 粗利 by the sum of the divisor per group,
                         ' not the average of row ratios. For example, 粗利 300 and 売上金額 1000 give
                         ' 0.3, shown as 30%. 粗利 is read from the source without being a data
                         ' field. A zero divisor sum yields an infinite or NaN Double.
                         LayOut(pt, src, {Field("商品名")}, {("合計 / 注文数", Sum("注文数")), ("合計 / 売上金額", Sum("売上金額")),
                                ("合計 / 粗利率", Function(rs) CDbl(Sum("粗利")(rs)) / CDbl(Sum(divisor)(rs)))})
                         ' With labels in column A and two data fields before it, column D holds
                         ' 合計 / 粗利率. The cells get the percent format as well as the field.
                         Sheet(app, "売上分析").Range("D4:D14").NumberFormat = "0%"
                     End Sub
        Assert.True(Grade(3, 22, Sub(app) margin(app, "売上金額")))
        Assert.False(Grade(3, 22, Sub(app) margin(app, "注文数")))
    End Sub

    ''' <summary>
    ''' Q3_07: the page field 月 shows 7月 only (CurrentPage), and the pivot chart keeps the axis and value buttons.
    ''' </summary>
    <Fact>
    Public Sub CurrentPageTask()
        ' The two runs differ only in ShowLegendFieldButtons: False is asserted to pass and True
        ' to fail.
        Dim july = Sub(app As Excel.Application, legendButtons As Boolean)
                       Dim ws = Sheet(app, "商品別"), src = Sheet(app, "受注データ").Range("A3:H69"), pt = NewPivot(ws, src, "A3")
                       ' The named PageFields argument puts 月 in the filter area, while 分類 becomes
                       ' the row field.
                       pt.AddFields("分類", PageFields:="月")
                       pt.AddDataField(pt.PivotFields("金額"))
                       ' One page item is selected. LayOut's keep predicate mirrors this by
                       ' counting only records whose 月 text is "7月".
                       pt.PivotFields("月").CurrentPage = "7月"
                       LayOut(pt, src, {Field("分類")}, {("合計 / 金額", Sum("金額"))}, Function(x) CStr(x("月")) = "7月")
                       ' Assigning pt to PivotLayout.PivotTable is what ties the chart object to
                       ' the pivot table.
                       Dim chart As Excel.Chart = DirectCast(ws.ChartObjects(), Excel.ChartObjects).Add().Chart
                       chart.PivotLayout.PivotTable = pt
                       chart.ShowReportFilterFieldButtons = False
                       chart.ShowLegendFieldButtons = legendButtons
                   End Sub
        Assert.True(Grade(3, 7, Sub(app) july(app, False)))
        Assert.False(Grade(3, 7, Sub(app) july(app, True)))
    End Sub

    ''' <summary>
    ''' Q1_09: the sum of 利用時間 by 会員区分 (the source's fifth field) under a 3-D pie pivot chart, with no column field;
    ''' a text box stands before the chart.
    ''' </summary>
    <Fact>
    Public Sub PieChartPivotTask()
        ' When columnField is Nothing, AddFields gets no column field, and that run is asserted to
        ' pass. Adding 施設 as a column field is asserted to fail.
        Dim usage = Sub(app As Excel.Application, columnField As Object)
                        Dim ws = Sheet(app, "会員区分別集計"), pt = NewPivot(ws, Sheet(app, "2024年度利用状況").Range("B3:J207"), "A3")
                        pt.AddFields("会員区分", columnField)
                        pt.AddDataField(pt.PivotFields("利用時間"))
                        ' The text box is added before the chart object, which gives the order the
                        ' summary requires.
                        AddTextbox(ws)
                        Dim chart As Excel.Chart = DirectCast(ws.ChartObjects(), Excel.ChartObjects).Add().Chart
                        chart.ChartType = Excel.XlChartType.xl3DPie
                        ' The series is created before the chart is linked to the pivot table,
                        ' which gives the chart one series.
                        DirectCast(chart.SeriesCollection(), Excel.SeriesCollection).NewSeries()
                        chart.PivotLayout.PivotTable = pt
                    End Sub
        Assert.True(Grade(1, 9, Sub(app) usage(app, Nothing)))
        Assert.False(Grade(1, 9, Sub(app) usage(app, "施設")))
    End Sub

    ''' <summary>
    ''' Q2_11 and Q3_08: a pivot chart of a pivot table with row and column fields. Q2_11's chart stands behind a text
    ''' box and has one series; Q3_08's shows its title, legend, axes and a data label on each customer's series.
    ''' </summary>
    <Fact>
    Public Sub PivotChartTasks()
        Dim sales = Sub(app As Excel.Application, type As Excel.XlChartType)
                        ' The source here is the name "開催状況" rather than a Range.
                        Dim ws = Sheet(app, "売上"), pt = NewPivot(ws, "開催状況", "A3")
                        ' 区分 goes to the row area and 地区 to the column area.
                        pt.AddFields("区分", "地区")
                        pt.AddDataField(pt.PivotFields("売上金額"))
                        AddTextbox(ws)
                        Dim chart As Excel.Chart = DirectCast(ws.ChartObjects(), Excel.ChartObjects).Add().Chart
                        chart.ChartType = type
                        DirectCast(chart.SeriesCollection(), Excel.SeriesCollection).NewSeries()
                        chart.PivotLayout.PivotTable = pt
                    End Sub
        ' The chart type alone separates the runs: clustered bar is asserted to pass and clustered
        ' column to fail.
        Assert.True(Grade(2, 11, Sub(app) sales(app, Excel.XlChartType.xlBarClustered)))
        Assert.False(Grade(2, 11, Sub(app) sales(app, Excel.XlChartType.xlColumnClustered)))

        Dim customers = Sub(app As Excel.Application, labels As Boolean)
                            Dim ws = Sheet(app, "顧客別"), pt = NewPivot(ws, Sheet(app, "受注データ").Range("A3:H69"), "A3")
                            pt.AddFields("四半期", "顧客名")
                            pt.AddDataField(pt.PivotFields("金額"))
                            Dim chart As Excel.Chart = DirectCast(ws.ChartObjects(), Excel.ChartObjects).Add().Chart
                            chart.PivotLayout.PivotTable = pt
                            chart.HasTitle = True
                            chart.HasLegend = True
                            chart.ChartColor = 17
                            ' Each item of the column field 顧客名 gets a series named after it, and
                            ' labels turns data labels on or off on every one of them alike.
                            For Each customer As Excel.PivotItem In pt.PivotFields("顧客名").PivotItems()
                                Dim series = DirectCast(chart.SeriesCollection(), Excel.SeriesCollection).NewSeries()
                                series.Name = customer.Name
                                series.HasDataLabels = labels
                            Next
                        End Sub
        Assert.True(Grade(3, 8, Sub(app) customers(app, True)))
        Assert.False(Grade(3, 8, Sub(app) customers(app, False)))
    End Sub

    ''' <summary>
    ''' Q2_20, Q4_06, Q4_11: a field lists its source column's values as items in ascending order; hiding some
    ''' filters the pivot. The pivot chart's and pivot table's parts are as Excel's Save writes them; a text box
    ''' stands before Q2_20's chart and after Q4_11's.
    ''' </summary>
    <Fact>
    Public Sub PivotItemsTasks()
        ' hidden names a 学年 item to hide. When it is Nothing nothing is hidden, and that run is
        ' asserted to fail.
        Dim grades = Sub(app As Excel.Application, hidden As String)
                         Dim ws = Sheet(app, "成績分析"), pt = NewPivot(ws, Sheet(app, "就活塾").Range("B3:G48"), "A3")
                         pt.AddFields("学部", "学年")
                         ' The caption "平均 / 模試得点" and xlAverage replace the default sum.
                         pt.AddDataField(pt.PivotFields("模試得点"), "平均 / 模試得点", Excel.XlConsolidationFunction.xlAverage)
                         ' PivotFields returns Object, so it is cast to reach PivotItems by name.
                         If hidden IsNot Nothing Then DirectCast(pt.PivotFields("学年"), Excel.PivotField).PivotItems(hidden).Visible = False
                         AddTextbox(ws)
                         Dim chart As Excel.Chart = DirectCast(ws.ChartObjects(), Excel.ChartObjects).Add().Chart
                         chart.PivotLayout.PivotTable = pt
                         chart.ShowReportFilterFieldButtons = False
                         chart.ShowAxisFieldButtons = False
                         chart.ShowValueFieldButtons = False
                     End Sub
        ' The lambda ignores its input x and returns a bare chartSpace element in the chart
        ' namespace for xl/charts/chart1.xml.
        Dim chartPart = Saved(2, "mogi2-project4.xlsx", ("xl/charts/chart1.xml", Function(x) "<c:chartSpace xmlns:c=""http://schemas.openxmlformats.org/drawingml/2006/chart""/>"))
        Assert.True(Grade(2, 20, Sub(app) grades(app, "2年"), chartPart))
        Assert.False(Grade(2, 20, Sub(app) grades(app, Nothing), chartPart))

        Dim members = Sub(app As Excel.Application, hidden As String)
                          Dim ws = Sheet(app, "店舗別"), pt = NewPivot(ws, "利用履歴", "A3")
                          pt.AddFields("利用店舗", PageFields:="会員種別")
                          pt.AddDataField(pt.PivotFields("税込代金"))
                          Dim kind As Excel.PivotField = pt.PivotFields("会員種別")
                          ' Multiple page items are enabled before an item is hidden, so the
                          ' remaining items stay selected together.
                          kind.EnableMultiplePageItems = True
                          kind.PivotItems(hidden).Visible = False
                          ' The filter row is written by hand as the label plus the text shown
                          ' when several items are selected, and B1 becomes the field's DataRange.
                          ws.Range("A1:B1").Value = {"会員種別", "(複数のアイテム)"}
                          kind.DataRange = ws.Range("B1")
                      End Sub
        Assert.True(Grade(4, 6, Sub(app) members(app, "レギュラー")))
        Assert.False(Grade(4, 6, Sub(app) members(app, "プラチナ")))

        Dim store = Sub(app As Excel.Application, shown As String())
                        Dim ws = Sheet(app, "集計グラフ"), pt = NewPivot(ws, "売上明細", "A3")
                        pt.AddFields({"分類名", "商品コード"}, PageFields:="店舗名")
                        pt.AddDataField(pt.PivotFields("金額"))
                        Dim shop As Excel.PivotField = pt.PivotFields("店舗名")
                        shop.EnableMultiplePageItems = True
                        ' Every item is set, not only the shown ones, so an item is visible
                        ' exactly when its name appears in shown.
                        For Each item As Excel.PivotItem In shop.PivotItems()
                            item.Visible = shown.Contains(item.Name)
                        Next
                        ' A single shown item puts its own name in B1, for example {"池袋店"} gives
                        ' "池袋店". Two or more items give the multiple-items text instead.
                        ws.Range("A1:B1").Value = {"店舗名", If(shown.Length = 1, shown(0), "(複数のアイテム)")}
                        shop.DataRange = ws.Range("B1")
                        DirectCast(ws.ChartObjects(), Excel.ChartObjects).Add().Chart.PivotLayout.PivotTable = pt
                        AddTextbox(ws)
                    End Sub
        ' This lambda also ignores x and returns a fixed pivot table definition in the main
        ' namespace.
        Dim pivotPart = Saved(4, "mogi4-project3.xlsm", ("xl/pivotTables/pivotTable1.xml", Function(x) $"<pivotTableDefinition xmlns=""{Main}""><pivotFields count=""9""/></pivotTableDefinition>"))
        Assert.True(Grade(4, 11, Sub(app) store(app, {"池袋店"}), pivotPart))
        Assert.False(Grade(4, 11, Sub(app) store(app, {"池袋店", "渋谷店"}), pivotPart))
    End Sub

    ''' <summary>
    ''' The graders read the layout: TableRange1's cells (Q1_10, Q3_18, Q5_24), the cells laid out (Q4_07), the row items as laid out (Q1_03,
    ''' Q2_12), DataBodyRange's size (Q1_12, Q3_11), RowRange and ColumnRange (Q5_13) and the row lines (Q4_25).
    ''' </summary>
    <Fact>
    Public Sub LayoutTasks()
        ' Row items nested in ascending order, with a pivot chart.
        Assert.True(Grade(1, 3, Sub(app)
                                    ' The pivot is created from the name "貸出明細", while LayOut
                                    ' reads that sheet's B3:L139 directly to compute the cells.
                                    Dim ws = Sheet(app, "売上分析"), pt = NewPivot(ws, "貸出明細", "A3")
                                    pt.AddFields({"区分", "車種"})
                                    pt.AddDataField(pt.PivotFields("合計金額"))
                                    ' Two row fields nest: each 区分 line carries its subtotal, and
                                    ' its 車種 lines follow below it in the same column.
                                    LayOut(pt, Sheet(app, "貸出明細").Range("B3:L139"), {Field("区分"), Field("車種")}, {("合計 / 合計金額", Sum("合計金額"))})
                                    Dim chart As Excel.Chart = DirectCast(ws.ChartObjects(), Excel.ChartObjects).Add().Chart
                                    chart.PivotLayout.PivotTable = pt
                                End Sub))
        ' An action that returns at once builds no pivot table, and it is asserted to fail.
        Assert.False(Grade(1, 3, Sub(app) Return))

        ' Two sums beside the row labels; the saved sheet's used range is the pivot's.
        Dim quarter = Sub(app As Excel.Application, sheetName As String, source As String, rowField As String, values As String())
                          ' Only 近畿分析 puts its table at A3; every other sheet puts it at B3.
                          Dim pt = NewPivot(Sheet(app, sheetName), source, If(sheetName = "近畿分析", "A3", "B3"))
                          pt.AddFields(rowField)
                          For Each f In values
                              pt.AddDataField(pt.PivotFields(f))
                          Next
                          ' The source name "受注明細" reads the sheet "受注明細 (4-6月)" at B3:J39. Any
                          ' other source reads the sheet of that name at B3:K27.
                          Dim src = Sheet(app, If(source = "受注明細", "受注明細 (4-6月)", source)).Range(If(source = "受注明細", "B3:J39", "B3:K27"))
                          ' The data columns follow the order of values, so swapping 数量 and 金額
                          ' swaps the columns, and that run is asserted to fail.
                          LayOut(pt, src, {Field(rowField)}, values.Select(Function(f) ("合計 / " & f, Sum(f))).ToArray())
                      End Sub
        ' The lambda keeps the sheet XML and inserts a dimension element before sheetData. B3:D8
        ' spans three columns from B3: the labels and two sums.
        Dim usedRange = Saved(1, "mogi1-project3.xlsx", ("xl/worksheets/sheet2.xml", Function(x) x.Replace("<sheetData>", "<dimension ref=""B3:D8""/><sheetData>")))
        Assert.True(Grade(1, 10, Sub(app) quarter(app, "第1四半期集計", "受注明細", "分類", {"数量", "金額"}), usedRange))
        Assert.False(Grade(1, 10, Sub(app) quarter(app, "第1四半期集計", "受注明細", "分類", {"金額", "数量"}), usedRange))
        Assert.True(Grade(5, 24, Sub(app) quarter(app, "近畿分析", "近畿売上", "分類名", {"数量", "売上金額"})))
        ' Using 商品名 instead of 分類名 as the row field is asserted to fail.
        Assert.False(Grade(5, 24, Sub(app) quarter(app, "近畿分析", "近畿売上", "商品名", {"数量", "売上金額"})))

        ' The count field added left of 合計 / 金額: thirteen body rows.
        Dim orders = Sub(app As Excel.Application, position As Integer)
                         ' This works on the first pivot table already on 7月集計 instead of creating
                         ' one.
                         Dim pt As Excel.PivotTable = Sheet(app, "7月集計").PivotTables(1)
                         ' The two positions always add up to 3. Position 1 puts the count first
                         ' and moves 合計 / 金額 to 2; position 2 does the reverse.
                         pt.AddDataField(pt.PivotFields("受注番号"), "受注件数", Excel.XlConsolidationFunction.xlCount).Position = position
                         DirectCast(pt.PivotFields("合計 / 金額"), Excel.PivotField).Position = 3 - position
                         pt.TableStyle2 = "PivotStyleLight17"
                         ' The count total is the number of records in the group. The captions
                         ' start in position-1 order.
                         Dim data As (Caption As String, Total As Func(Of IEnumerable(Of Rec), Object))() = {("受注件数", Function(rs) rs.Count()), ("合計 / 金額", Sum("金額"))}
                         ' Reversing for position 2 keeps LayOut's column order in line with the
                         ' field positions set above.
                         If position = 2 Then Array.Reverse(data)
                         LayOut(pt, Sheet(app, "受注明細 (7月)").Range("B3:J22"), {Field("商品名")}, data)
                     End Sub
        Assert.True(Grade(1, 12, Sub(app) orders(app, 1)))
        Assert.False(Grade(1, 12, Sub(app) orders(app, 2)))

        ' 受講料 grouped by 1000 from 3000; the grouping is in the saved pivot cache.
        Dim fees = Sub(app As Excel.Application, start As Integer)
                       Dim pt = NewPivot(Sheet(app, "受講料別"), "開催状況", "A3")
                       pt.AddFields("受講料")
                       pt.AddDataField(pt.PivotFields("受講者数"))
                       Dim group = Function(x As Rec) start + (CInt(x("受講料")) - start) \ 1000 * 1000
                       ' Each row key is a text label that joins group(x) and group(x) + 999 with
                       ' a hyphen.
                       LayOut(pt, Sheet(app, "開催状況").Range("B3:J54"), {Function(x) $"{group(x)}-{group(x) + 999}"}, {("合計 / 受講者数", Sum("受講者数"))})
                   End Sub
        ' The lambda ignores x and returns a cache definition whose 受講料 field is grouped from 3000
        ' to 5500 by 1000. Only start 3000 matches that startNum.
        Dim grouped = Saved(2, "mogi2-project2.xlsm", ("xl/pivotCache/pivotCacheDefinition1.xml", Function(x) $"<pivotCacheDefinition xmlns=""{Main}""><cacheFields count=""1"">" &
            "<cacheField name=""受講料""><fieldGroup base=""6""><rangePr startNum=""3000"" endNum=""5500"" groupInterval=""1000""/></fieldGroup></cacheField></cacheFields></pivotCacheDefinition>"))
        Assert.True(Grade(2, 12, Sub(app) fees(app, 3000), grouped))
        Assert.False(Grade(2, 12, Sub(app) fees(app, 2500), grouped))

        ' Branches by month in accounting format: six body rows.
        Dim branches = Sub(app As Excel.Application, format As String)
                           Dim ws = Sheet(app, "支店別"), pt = NewPivot(ws, Sheet(app, "売上実績").Range("A3:F48"), "A3")
                           pt.AddFields("支店", "月")
                           pt.AddDataField(pt.PivotFields("売上金額")).NumberFormat = format
                           ' Each count adds one for the grand total line or column. For example,
                           ' 5 支店 items and 3 月 items give rows 6 and cols 4.
                           Dim rows As Integer = pt.PivotFields("支店").PivotItems().Count + 1, cols As Integer = pt.PivotFields("月").PivotItems().Count + 1
                           ' The body starts at B5, below the two header rows of a table at A3.
                           ' With the numbers above it is B5:E10.
                           pt.DataBodyRange = ws.Range(ws.Cells(5, 2), ws.Cells(4 + rows, 1 + cols))
                           ' The format is set on the body cells as well as on the data field.
                           pt.DataBodyRange.NumberFormat = format
                       End Sub
        Assert.True(Grade(3, 11, Sub(app) branches(app, "_ * #,##0_ ;_ * -#,##0_ ;_ * ""-""_ ;_ @_ ")))
        Assert.False(Grade(3, 11, Sub(app) branches(app, "#,##0")))

        ' Occupations by membership: the row and column areas hold six cells each.
        Dim survey = Sub(app As Excel.Application, rowField As String, colField As String)
                         Dim ws = Sheet(app, "回答集計"), pt = NewPivot(ws, Sheet(app, "アンケート").Range("B3:K27"), "A3")
                         pt.AddFields(rowField, colField)
                         pt.AddDataField(pt.PivotFields("回答No."), [Function]:=Excel.XlConsolidationFunction.xlCount)
                         ' These counts are item counts only; the ranges below add the header and
                         ' total cells themselves.
                         Dim rows As Integer = pt.PivotFields(rowField).PivotItems().Count, cols As Integer = pt.PivotFields(colField).PivotItems().Count
                         ' ColumnRange is two rows deep, from B3 across to the grand total column.
                         ' With 2 column items it is B3:D4, six cells.
                         pt.ColumnRange = ws.Range(ws.Cells(3, 2), ws.Cells(4, 2 + cols))
                         ' RowRange runs from the header in row 4 through the grand total. With 4
                         ' row items it is A4:A9, six cells, so swapping the fields changes both
                         ' counts.
                         pt.RowRange = ws.Range(ws.Cells(4, 1), ws.Cells(5 + rows, 1))
                     End Sub
        Assert.True(Grade(5, 13, Sub(app) survey(app, "職業", "区分")))
        Assert.False(Grade(5, 13, Sub(app) survey(app, "区分", "職業")))

        ' A row line per member plus the grand total, charted beside a text box.
        Dim members = Sub(app As Excel.Application, src As String)
                          Dim ws = Sheet(app, "集計グラフ"), pt = NewPivot(ws, Sheet(app, "利用明細").Range(src), "A3")
                          pt.AddFields("会員No.")
                          pt.AddDataField(pt.PivotFields("利用料金"))
                          LayOut(pt, Sheet(app, "利用明細").Range(src), {Field("会員No.")}, {("合計 / 利用料金", Sum("利用料金"))})
                          ' RowRange includes the header cell, so subtracting one leaves one line
                          ' per member plus the grand total. For example, 10 members give 12 cells
                          ' and 11 lines.
                          pt.PivotRowAxis.PivotLines.Count = pt.RowRange.Count - 1
                          AddTextbox(ws)
                          DirectCast(ws.ChartObjects(), Excel.ChartObjects).Add().Chart.PivotLayout.PivotTable = pt
                      End Sub
        ' Only the larger source range B3:F101 is asserted to pass; B3:F60 is asserted to fail.
        Assert.True(Grade(4, 25, Sub(app) members(app, "B3:F101")))
        Assert.False(Grade(4, 25, Sub(app) members(app, "B3:F60")))

        ' 税込代金 by 利用区分 with 利用日 in groups of 20 days across; the grouping is in the saved pivot cache.
        Dim days = Sub(app As Excel.Application, firstGroup As String)
                       Dim ws = Sheet(app, "利用区分"), pt = NewPivot(ws, "利用履歴", "A3")
                       pt.AddFields("利用区分", "利用日")
                       pt.AddDataField(pt.PivotFields("税込代金"))
                       ' Rows 3 and 4 are written by hand: the data caption and 列ラベル, then the
                       ' row-label header, four 20-day group labels and 総計. Only the first group
                       ' label varies between the runs.
                       ws.Range("A3:F4").Value = New Object(,) {{"合計 / 税込代金", "列ラベル", "", "", "", ""},
                           {"行ラベル", firstGroup, "2024/5/21 - 2024/6/9", "2024/6/10 - 2024/6/29", "2024/6/30 - 2024/7/1", "総計"}}
                   End Sub
        ' The lambda ignores x and returns a cache definition whose 利用日 field is grouped by days
        ' in steps of 20.
        Dim byDays = Saved(4, "mogi4-project2.xlsx", ("xl/pivotCache/pivotCacheDefinition1.xml", Function(x) $"<pivotCacheDefinition xmlns=""{Main}""><cacheFields count=""1"">" &
            "<cacheField name=""利用日""><fieldGroup base=""1""><rangePr groupBy=""days"" groupInterval=""20""/></fieldGroup></cacheField></cacheFields></pivotCacheDefinition>"))
        Assert.True(Grade(4, 7, Sub(app) days(app, "2024/5/1 - 2024/5/20"), byDays))
        Assert.False(Grade(4, 7, Sub(app) days(app, "2024/5/1 - 2024/5/10"), byDays))

        ' On a new sheet, 月日 grouped by month into the field 月 (月日); one such table passes even after one that fails.
        Dim months = Sub(app As Excel.Application, value As String)
                         ' Each call adds a new worksheet and builds its own pivot table there.
                         Dim ws As Excel.Worksheet = app.ActiveWorkbook.Sheets.Add(), pt = NewPivot(ws, "売上", "A3")
                         pt.AddFields("月 (月日)")
                         pt.AddDataField(pt.PivotFields(value))
                         ' The key is the month number of the date serial in 月日, so a serial in
                         ' July gives 7. The Integer keys sort numerically, so 10 comes after 9.
                         LayOut(pt, Sheet(app, "チケット売上").Range("B3:I45"), {Function(x) DateTime.FromOADate(CDbl(x("月日"))).Month}, {("合計 / " & value, Sum(value))})
                         ' The first RowRange cell is the header and the last is 総計, so only item
                         ' labels get "月" appended: 7 becomes "7月".
                         For i = 2 To pt.RowRange.Count - 1
                             pt.RowRange(i).Value = pt.RowRange(i).Value & "月"
                         Next
                     End Sub
        ' One definition serves both pivot table parts, with the data field 合計 / 売上金額 only, so a
        ' table summing 入場者計 is asserted to fail.
        Dim monthlyPivot = $"<pivotTableDefinition xmlns=""{Main}""><pivotFields count=""9""/>" &
            "<dataFields count=""1""><dataField name=""合計 / 売上金額"" fld=""7""/></dataFields></pivotTableDefinition>"
        ' The relationships point each pivot table at the same cache definition part.
        Dim monthlyRels = "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships"">" &
            "<Relationship Id=""rId1"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/pivotCacheDefinition"" Target=""../pivotCache/pivotCacheDefinition1.xml""/></Relationships>"
        ' Two pivot table parts and their relationships are supplied so that the run building two
        ' tables has a part for each of them.
        Dim monthly = Saved(3, "mogi3-project4.xlsx",
            ("xl/pivotTables/pivotTable1.xml", Function(x) monthlyPivot), ("xl/pivotTables/_rels/pivotTable1.xml.rels", Function(x) monthlyRels),
            ("xl/pivotTables/pivotTable2.xml", Function(x) monthlyPivot), ("xl/pivotTables/_rels/pivotTable2.xml.rels", Function(x) monthlyRels),
            ("xl/pivotCache/pivotCacheDefinition1.xml", Function(x) $"<pivotCacheDefinition xmlns=""{Main}""><cacheFields count=""9""><cacheField name=""月 (月日)"" databaseField=""0"">" &
                "<fieldGroup base=""0""><rangePr groupBy=""months""/></fieldGroup></cacheField></cacheFields></pivotCacheDefinition>"))
        Assert.True(Grade(3, 18, Sub(app) months(app, "売上金額"), monthly))
        Assert.False(Grade(3, 18, Sub(app) months(app, "入場者計"), monthly))
        ' Each new sheet goes before the one added last, so the failing table comes first.
        Assert.True(Grade(3, 18, Sub(app)
                                     months(app, "売上金額")
                                     months(app, "入場者計")
                                 End Sub, monthly))
    End Sub
End Class
