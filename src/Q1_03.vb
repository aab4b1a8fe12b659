''' <summary>
''' Grades a workbook by checking a pivot table and one chart on a named sheet. The pivot table's
''' source and the labels in A4:A47 are compared against fixed values, one check per item. Then the
''' sheet must hold exactly one chart, and its title, legend, style, color, type and axes are
''' checked. Each check is recorded in r, the verdict is read from r.IsRight, and any exception
''' while reading the workbook adds a single False instead of stopping the grading.
''' </summary>
Public Class Q1_03
    Inherits Q1Base

    ''' <summary>
    ''' Created in the constructor and used to log the start, the end and any exception of each
    ''' grading run.
    ''' </summary>
    Private logger As log4net.ILog


    Public Sub New()
        ' GetCurrentMethod().DeclaringType resolves to Q1_03, so the logger is named after this
        ' class rather than Q1Base.
        logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    End Sub


    Protected Overrides Function Mark() As Boolean
        ' Collects every pass or fail check made below, so that all of them feed the one verdict
        ' returned at the end.
        Dim r As New clsResult

        Try
            logger.Info("QE01")
            ' A sheet number of 0 or less is treated as a missing sheet, and a single False is
            ' recorded in place of every other check.
            Dim sheetNumber As Integer = findSheetNumber("売上分析")
            If (sheetNumber > 0) then
                Dim sheet As Microsoft.Office.Interop.Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNumber)
                ' Only the first pivot table is inspected; if the sheet has none, the COM indexer
                ' throws and the catch records False.
                Dim pivotTable As Microsoft.Office.Interop.Excel.PivotTable = sheet.PivotTables(1)

                'ピボットテーブル
                r.AddResult(CStr(pivotTable.SourceData) = "貸出明細")
                ' Each label is read from the displayed Text of one fixed cell, so the order of
                ' items in the pivot's rows matters. A different sort order or an extra row shifts
                ' every label below it and fails those checks.
                r.AddResult(CStr(sheet.Range("A4").Text) = "RV")
                r.AddResult(CStr(sheet.Range("A5").Text) = "VRV")
                r.AddResult(CStr(sheet.Range("A6").Text) = "ガードバン")
                r.AddResult(CStr(sheet.Range("A7").Text) = "ポラガ")
                r.AddResult(CStr(sheet.Range("A8").Text) = "ハイブリッド")
                r.AddResult(CStr(sheet.Range("A9").Text) = "SOO")
                r.AddResult(CStr(sheet.Range("A10").Text) = "アクシコ")
                r.AddResult(CStr(sheet.Range("A11").Text) = "アスリート")
                r.AddResult(CStr(sheet.Range("A12").Text) = "アムオHV")
                r.AddResult(CStr(sheet.Range("A13").Text) = "ギストマ")
                r.AddResult(CStr(sheet.Range("A14").Text) = "タクカ")
                r.AddResult(CStr(sheet.Range("A15").Text) = "ノウキー")
                r.AddResult(CStr(sheet.Range("A16").Text) = "ビールドー")
                r.AddResult(CStr(sheet.Range("A17").Text) = "ファイアー")
                r.AddResult(CStr(sheet.Range("A18").Text) = "ブラウト")
                r.AddResult(CStr(sheet.Range("A19").Text) = "プリチー1.5")
                r.AddResult(CStr(sheet.Range("A20").Text) = "プリチー1.8")
                r.AddResult(CStr(sheet.Range("A21").Text) = "プリチー2.1")
                r.AddResult(CStr(sheet.Range("A22").Text) = "プリチーPHV")
                r.AddResult(CStr(sheet.Range("A23").Text) = "プリチーWX")
                r.AddResult(CStr(sheet.Range("A24").Text) = "ボクサー")
                r.AddResult(CStr(sheet.Range("A25").Text) = "マルファト")
                r.AddResult(CStr(sheet.Range("A26").Text) = "ミニバン")
                r.AddResult(CStr(sheet.Range("A27").Text) = "エッスウ")
                r.AddResult(CStr(sheet.Range("A28").Text) = "クロッサ")
                r.AddResult(CStr(sheet.Range("A29").Text) = "スララー")
                r.AddResult(CStr(sheet.Range("A30").Text) = "ユウシス")
                r.AddResult(CStr(sheet.Range("A31").Text) = "乗用車")
                r.AddResult(CStr(sheet.Range("A32").Text) = "アイオン")
                r.AddResult(CStr(sheet.Range("A33").Text) = "シエイサ")
                r.AddResult(CStr(sheet.Range("A34").Text) = "タジック")
                r.AddResult(CStr(sheet.Range("A35").Text) = "パクティ")
                r.AddResult(CStr(sheet.Range("A36").Text) = "パッチ")
                r.AddResult(CStr(sheet.Range("A37").Text) = "プレオト")
                r.AddResult(CStr(sheet.Range("A38").Text) = "ベッツ")
                r.AddResult(CStr(sheet.Range("A39").Text) = "ベルト")
                r.AddResult(CStr(sheet.Range("A40").Text) = "ポンテ")
                r.AddResult(CStr(sheet.Range("A41").Text) = "マイク")
                r.AddResult(CStr(sheet.Range("A42").Text) = "輸入車")
                r.AddResult(CStr(sheet.Range("A43").Text) = "アルファロ")
                r.AddResult(CStr(sheet.Range("A44").Text) = "オーエン")
                r.AddResult(CStr(sheet.Range("A45").Text) = "オハマー")
                r.AddResult(CStr(sheet.Range("A46").Text) = "ベンベルク")
                r.AddResult(CStr(sheet.Range("A47").Text) = "レックウ")

                'グラフ
                Dim chartsCount As Integer = 0
                ' Only shapes of chart type are counted. A sheet with one picture and one chart
                ' gives Shapes.Count 2 and chartsCount 1.
                If (sheet.Shapes.Count > 0) then
                    For i As Integer = 1 To sheet.Shapes.Count
                        If (sheet.Shapes.Item(i).Type = Microsoft.Office.Core.MsoShapeType.msoChart) Then
                            chartsCount += 1
                        End If
                    Next
                End If
                ' No chart or more than one chart records a single False, and none of the chart
                ' settings are checked.
                If (sheet.Shapes.Count > 0 AndAlso chartsCount = 1) Then
                    ' Settings are read from the first shape and the first chart object, so the one
                    ' chart must also be the first shape on the sheet.
                    If (sheet.Shapes.Item(1).Type = Microsoft.Office.Core.MsoShapeType.msoChart) Then
                        Dim chartObject As Microsoft.Office.Interop.Excel.ChartObject = sheet.ChartObjects(1)
                        Dim chart As Microsoft.Office.Interop.Excel.Chart = chartObject.Chart
                        Dim serieses As Microsoft.Office.Interop.Excel.SeriesCollection = chart.SeriesCollection()
                        ' Title and legend must be absent, the style and color numbers must match
                        ' exactly, and the type must be clustered column.
                        r.AddResult(Not chart.HasTitle)
                        r.AddResult(Not chart.HasLegend)
                        r.AddResult(CInt(chart.ChartStyle) = 201)
                        r.AddResult(CInt(chart.ChartColor) = 10)
                        r.AddResult(chart.ChartType = Microsoft.Office.Interop.Excel.XlChartType.xlColumnClustered)
                        ' The category and value axes must be present and the series axis absent;
                        ' HasAxis comes back as Object and is cast to Boolean first.
                        r.AddResult(CType(chart.HasAxis(Microsoft.Office.Interop.Excel.XlAxisType.xlCategory, Microsoft.Office.Interop.Excel.XlAxisGroup.xlPrimary), Boolean))
                        r.AddResult(Not CType(chart.HasAxis(Microsoft.Office.Interop.Excel.XlAxisType.xlSeriesAxis, Microsoft.Office.Interop.Excel.XlAxisGroup.xlPrimary), Boolean))
                        r.AddResult(CType(chart.HasAxis(Microsoft.Office.Interop.Excel.XlAxisType.xlValue, Microsoft.Office.Interop.Excel.XlAxisGroup.xlPrimary), Boolean))
                    Else
                        r.AddResult(False)
                    End If
                Else
                    r.AddResult(False)
                End If

            Else
                r.AddResult(False)
            End If
        Catch ex As Exception
            ' Checks recorded before the failure stay in r, and this False is added to them.
            logger.Warn("QE03")
            r.AddResult(False)
        End Try
        logger.Info("QE02")

        ' Every path above adds at least one result before this point, so r is never empty here.
        Return r.IsRight
    End Function


End Class
