''' <summary>
''' Looks on the named sheet for a chart that combines two series: the first a clustered column on
''' the primary axis and the second a line on the secondary axis, both built from fixed row and
''' column ranges. Shapes are scanned in order. For each chart with exactly two series, matchCount
''' gathers one point each for the series formulas, the chart types and the axis groups. The first
''' chart scoring all three points records a pass and ends the scan; non-chart shapes and charts
''' with another series count score zero.
''' </summary>
Public Class Q1_18 : Inherits Q1Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Protected Overrides Function Mark() As Boolean

        Dim xResult As New clsResult

        Try
            logger.Info("QE01")

            'シート名で検索()
            Dim no As Integer = findSheetNumber("実績")
            If no > 0 Then

                'シートを取得
                Dim objSheet As Microsoft.Office.Interop.Excel._Worksheet
                objSheet = _Excel.App.ActiveWorkbook.Sheets(no)

                ' Shapes is a 1-based collection, so the loop runs from 1 to Count inclusive.
                If objSheet.Shapes.Count > 0 Then
                    '図形数分ループする()
                    For objidx As Integer = 1 To objSheet.Shapes.Count
                        ' The counter is reset for every shape, so points from one chart cannot
                        ' carry over to the next.
                        Dim matchCount As Integer = 0
                        '図形がグラフなら
                        If objSheet.Shapes.Item(objidx).Type = Microsoft.Office.Core.MsoShapeType.msoChart Then
                            'チャート()
                            Dim objChart As Microsoft.Office.Interop.Excel.Chart = CType(objSheet.Shapes.Item(objidx).OLEFormat.Object, Microsoft.Office.Interop.Excel.ChartObject).Chart
                            'シリーズが二つあり()
                            If CType(objChart.SeriesCollection(), Microsoft.Office.Interop.Excel.SeriesCollection).Count = 2 Then
                                '1つ目のシリーズの系列名()
                                If (CType(objChart.SeriesCollection(1), Microsoft.Office.Interop.Excel.Series).Formula = "=SERIES(実績!$B$4,実績!$C$3:$F$3,実績!$C$4:$F$4,1)") Then
                                    '2つ目のシリーズの系列名        '実績!$B$5
                                    If (CType(objChart.SeriesCollection(2), Microsoft.Office.Interop.Excel.Series).Formula = "=SERIES(実績!$B$5,実績!$C$3:$F$3,実績!$C$5:$F$5,2)") Then
                                        ' A series formula holds the name, category range, value
                                        ' range and plot order, so both formulas must match
                                        ' exactly, including the sheet prefix and absolute
                                        ' references, to earn this point.
                                        matchCount += 1
                                    End If
                                End If

                                '種類()
                                '1つ目のシリーズの種類
                                If (CType(objChart.SeriesCollection(1), Microsoft.Office.Interop.Excel.Series).ChartType = Microsoft.Office.Interop.Excel.XlChartType.xlColumnClustered) Then
                                    '2つ目のシリーズの種類
                                    If (CType(objChart.SeriesCollection(2), Microsoft.Office.Interop.Excel.Series).ChartType = Microsoft.Office.Interop.Excel.XlChartType.xlLine) Then
                                        ' The chart-type point requires the column/line pairing in
                                        ' this order; swapping the types between the two series
                                        ' scores nothing.
                                        matchCount += 1
                                    End If
                                End If
                                '使用する軸()
                                '1つ目のシリーズの使用する軸
                                If (CType(objChart.SeriesCollection(1), Microsoft.Office.Interop.Excel.Series).AxisGroup = Microsoft.Office.Interop.Excel.XlAxisGroup.xlPrimary) Then
                                    '2つ目のシリーズの使用する軸
                                    If (CType(objChart.SeriesCollection(2), Microsoft.Office.Interop.Excel.Series).AxisGroup = Microsoft.Office.Interop.Excel.XlAxisGroup.xlSecondary) Then
                                        ' The axis point requires the first series on the primary
                                        ' axis and the second alone on the secondary axis.
                                        matchCount += 1
                                    End If
                                End If
                            End If
                        End If
                        ' Only a chart scoring all three points passes. For example, a chart with
                        ' correct formulas and types but both series on the primary axis scores 2,
                        ' and the loop moves on to the next shape.
                        If matchCount = 3 Then
                            xResult.AddResult(True)
                            Exit For
                        End If

                    Next
                End If
            Else
                ' A missing sheet is recorded as a failure.
                xResult.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            xResult.AddResult(False)
        End Try


        logger.Info("QE02")

        Return xResult.IsRight

    End Function

End Class
