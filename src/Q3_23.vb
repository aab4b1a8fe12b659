' Looks for one combination chart on the "売上グラフ" sheet that meets four conditions at once. It
' needs two series with the expected SERIES formulas, a clustered-column first series and an area
' second series, both series on the primary axis, and the title "上期売上". Shapes are scanned in
' order and non-chart shapes are skipped. The first chart scoring all four adds a passing result
' and ends the scan, while a chart meeting only some conditions adds nothing.
Imports log4net
Imports Excel = Microsoft.Office.Interop.Excel

Public Class Q3_23
    Inherits Q3Base

    Private logger As ILog = LogManager.GetLogger(Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim oResult As New clsResult
        Try
            logger.Info("QE01")
            Dim sn As Integer = Me.findSheetNumber("売上グラフ")
            If 0 < sn Then
                Dim oSheet As Excel._Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(sn), Excel._Worksheet)
                ' Shapes are 1-based, so the loop runs from 1 to Count.
                If 0 < oSheet.Shapes.Count Then
                    For i = 1 To oSheet.Shapes.Count
                        ' flg is reset for every shape, so all four points must come from the same
                        ' chart; partial matches in different charts never combine.
                        Dim flg As Integer = 0
                        Dim oShape As Excel.Shape = oSheet.Shapes.Item(i)
                        If oShape.Type = Microsoft.Office.Core.MsoShapeType.msoChart Then
                            Dim oChartObject As Excel.ChartObject = CType(oShape.OLEFormat.Object, Excel.ChartObject)
                            Dim oChart As Excel.Chart = oChartObject.Chart
                            ' Checking Count = 2 first keeps SeriesCollection(2) valid in the
                            ' comparisons below.
                            If DirectCast(oChart.SeriesCollection(), Excel.SeriesCollection).Count = 2 Then
                                ' The formulas fix the series name cell, the category range B4:B9,
                                ' the value range and the plot orders 1 and 2, so a chart with its
                                ' series swapped fails this point.
                                If DirectCast(oChart.SeriesCollection(1), Excel.Series).Formula = "=SERIES(売上グラフ!$C$3,売上グラフ!$B$4:$B$9,売上グラフ!$C$4:$C$9,1)" AndAlso
                                    DirectCast(oChart.SeriesCollection(2), Excel.Series).Formula = "=SERIES(売上グラフ!$D$3,売上グラフ!$B$4:$B$9,売上グラフ!$D$4:$D$9,2)" Then
                                    flg = flg + 1
                                End If
                                '3. "集合縦棒グラフ（第1軸）"と"面グラフ（第1軸）"の複合グラフ
                                If DirectCast(oChart.SeriesCollection(1), Excel.Series).ChartType = Microsoft.Office.Interop.Excel.XlChartType.xlColumnClustered AndAlso
                                    DirectCast(oChart.SeriesCollection(2), Excel.Series).ChartType = Microsoft.Office.Interop.Excel.XlChartType.xlArea Then
                                    flg = flg + 1
                                End If

                                If DirectCast(oChart.SeriesCollection(1), Excel.Series).AxisGroup() = Microsoft.Office.Interop.Excel.XlAxisGroup.xlPrimary AndAlso
                                    DirectCast(oChart.SeriesCollection(2), Excel.Series).AxisGroup() = Microsoft.Office.Interop.Excel.XlAxisGroup.xlPrimary Then
                                    '4. 2つの系列の軸グループ："第1軸"を選択
                                    flg = flg + 1
                                End If

                                If oChart.ChartTitle.Text = "上期売上" Then
                                    flg = flg + 1
                                End If

                            End If
                        End If

                        ' For example, a chart with correct series and title but both series drawn
                        ' as columns scores 3, and the loop moves on to the next shape.
                        If flg = 4 Then
                            oResult.AddResult(1)
                            Exit For
                        End If
                    Next
                End If

            Else
                oResult.AddResult(0)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            oResult.AddResult(0)
        End Try
        logger.Info("QE02")
        Return oResult.IsRight
    End Function
End Class
