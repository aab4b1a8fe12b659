' Grades a pivot chart on the sheet "会員区分別集計" by scanning its shapes for a chart whose underlying
' pivot table meets five conditions. Each condition met adds one to a per-shape status counter.
' The first chart that reaches 5 adds a single True and stops the scan. A missing sheet or an
' exception adds False.
Imports Excel = Microsoft.Office.Interop.Excel
Imports Office = Microsoft.Office.Core

Public Class Q1_09
    Inherits Q1Base

#Region "ログ出力宣言"
    Private logger As log4net.ILog =
           log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
#End Region

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Try
            logger.Info("QE01")
            Dim sheetNo As Integer = findSheetNumber("会員区分別集計")
            If (sheetNo > 0) Then
                Dim wsTarget As Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNo)
                Dim pivot As Excel.PivotTable = Nothing
                Dim pvtRow As Excel.PivotField = Nothing
                Dim pvtData As Excel.PivotField = Nothing

                If (wsTarget.Shapes.Count > 0) Then
                    For Each shape As Excel.Shape In wsTarget.Shapes
                        ' status restarts at 0 for each shape, so conditions met by different
                        ' charts never add up, and non-chart shapes stay at 0.
                        Dim status As Integer = 0
                        If (shape.Type = Office.MsoShapeType.msoChart) Then
                            Dim chart As Excel.Chart = CType(shape.OLEFormat.Object, Excel.ChartObject).Chart
                            ' A chart without a pivot layout throws here. The catch then turns the
                            ' whole mark into False, even if a later chart would have matched.
                            pivot = chart.PivotLayout.PivotTable
                            pvtRow = CType(pivot.PivotFields(5), Excel.PivotField)
                            pvtData = CType(pivot.DataFields(1), Excel.PivotField)
                            ' In R1C1 style, R3C2:R207C10 is B3:J207 on "2024年度利用状況". The first
                            ' series must be a 3-D pie, the fifth pivot field a row field, and the
                            ' first data field a data field.
                            If (CType(chart.SeriesCollection(1), Excel.Series).ChartType = Excel.XlChartType.xl3DPie AndAlso
                                CStr(pivot.SourceData) = "'2024年度利用状況'!R3C2:R207C10" AndAlso
                                 pvtRow.Orientation = Excel.XlPivotFieldOrientation.xlRowField AndAlso
                                 pvtData.Orientation = Excel.XlPivotFieldOrientation.xlDataField) Then
                                status += 1
                            End If
                            ' The data field must sum the source column named "利用時間".
                            If (pvtData.SourceName = "利用時間") Then status += 1
                            If (pvtData.[Function] = Excel.XlConsolidationFunction.xlSum) Then status += 1
                            ' The pivot must have exactly one row field, exactly one data field
                            ' and no column fields.
                            If ((CType(pivot.ColumnFields(), Excel.PivotFields).Count = 0) AndAlso
                                (CType(pivot.DataFields(), Excel.PivotFields).Count = 1) AndAlso
                                (CType(pivot.RowFields(), Excel.PivotFields).Count = 1)) Then
                                status += 1
                            End If
                            ' The sheet must hold only this one pivot table.
                            If CType(wsTarget.PivotTables(), Excel.PivotTables).Count = 1 Then status += 1
                        End If
                        If status = 5 Then
                            result.AddResult(True)
                            Exit For
                        End If
                    Next
                End If
            Else
                result.AddResult(False)
            End If
        Catch ex As Exception
            '[QE03] 例外発生
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        '[QE02] チェック終了
        logger.Info("QE02")
        Return result.IsRight
    End Function

End Class
