Imports Microsoft.Office.Interop.Excel

Public Class Q2_24
    Inherits Q2Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' The result comes from clsResult: each AddResult records one check, and IsRight is returned
    ''' over all the checks recorded.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Dim sheet As Integer
        Try
            logger.Info("QE01")
            ' A sheet number of zero or less leaves the chart checks out and records one failing
            ' result instead.
            sheet = Me.findSheetNumber("月別")
            If sheet > 0 Then
                With CType(_Excel.App.ActiveWorkbook.Sheets(sheet), _Worksheet)
                    Dim shapeCntChart As Integer = 0
                    Dim chartObj As ChartObject
                    Dim lstSeries As SeriesCollection
                    Dim chart As Microsoft.Office.Interop.Excel.Chart
                    ' With no shapes on the sheet, none of the chart checks, including the count,
                    ' are recorded.
                    If .Shapes.Count > 0 Then
                        For i = 1 To .Shapes.Count
                            ' Only chart shapes are inspected and counted; pictures, text boxes
                            ' and other shapes are skipped.
                            If .Shapes.Item(i).Type = Microsoft.Office.Core.MsoShapeType.msoChart Then
                                chartObj = .Shapes.Item(i).OLEFormat.Object
                                chart = chartObj.Chart
                                lstSeries = chart.SeriesCollection()
                                ' Each chart adds four checks: no title, a legend shown, the
                                ' stacked 3-D column type and a primary category axis, so two
                                ' charts record eight.
                                result.AddResult(chart.HasTitle = False)
                                result.AddResult(chart.HasLegend = True)
                                result.AddResult(chart.ChartType = XlChartType.xl3DColumnStacked)
                                result.AddResult(chart.HasAxis(XlAxisType.xlCategory, XlAxisGroup.xlPrimary) = True)
                                shapeCntChart += 1
                            End If
                        Next i
                        ' Exactly one chart must exist. A second chart fails this check even if
                        ' both charts are correct.
                        result.AddResult(shapeCntChart = 1)
                    End If
                End With
            Else
                result.AddResult(False)
            End If
        Catch ex As Exception
            ' Checks recorded before the error are kept, and this failing one is added to them.
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function
End Class
