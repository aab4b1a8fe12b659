Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Runtime.InteropServices
Imports log4net
Imports System.Reflection
Imports Excel_intr = Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Core

Public Class Q3_08
    Inherits MOS365.Q3Base

    Dim logger As ILog

    Sub New()
        logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    End Sub

    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult

        ' No start code is logged here, although the end and exception codes are.
        Try

            Dim sheetNo As Integer = findSheetNumber("顧客別")
            If sheetNo > 0 Then

                Dim book = _Excel.App.ActiveWorkbook
                With book.Sheets(sheetNo)
                    'PivotTableを取得
                    Dim pt As Excel.PivotTable = .PivotTables(1)

                    'グラフが作成されている（手動）
                    Dim cnt As Integer = 0
                    ' If the sheet has no shapes at all, the chart check fails outright.
                    If .Shapes.Count > 0 Then
                        For i As Integer = 1 To .Shapes.Count
                            ' Each shape of chart type runs the whole block against
                            ' ChartObjects(1), so every chart shape found records a full set of
                            ' checks on that first chart.
                            If .Shapes(i).Type = MsoShapeType.msoChart Then
                                'Chartを取得
                                Dim chtObj As Excel.ChartObject = .ChartObjects(1)
                                Dim cht As Excel.Chart = chtObj.Chart
                                ' ChartColor and ChartStyle are compared with fixed numbers below,
                                ' so changing the expected palette or style means changing those
                                ' numbers.
                                Dim sc = cht.SeriesCollection

                                '色が青色に設定されている（手動）
                                result.AddResult(cht.ChartColor = 17)

                                'グラフタイトルが表示されている
                                result.AddResult(cht.HasTitle)

                                '凡例が表示されている
                                result.AddResult(cht.HasLegend)

                                'スタイルが既定のスタイル1のまま
                                result.AddResult(cht.ChartStyle = 201)

                                '種類が集合縦棒に設定されている
                                result.AddResult(cht.ChartType = Excel.XlChartType.xlColumnClustered)

                                'ピボットテーブルが配置されている（手動）

                                'データ範囲に「顧客」「Q1」「Q2」「Q3」「Q4」が含まれている（手動）
                                result.AddResult(pt.TableRange1.Row = 3)
                                ' Together with the row check above, this requires the pivot
                                ' table's range to start at A3.
                                result.AddResult(pt.TableRange1.Column = 1)

                                '四半期を軸項目に配置している
                                result.AddResult(cht.HasAxis(Excel.XlAxisType.xlCategory))

                                'データ系列の生成方向が行である
                                result.AddResult(Not cht.HasAxis(Excel.XlAxisType.xlSeriesAxis))

                                '表示されているデータ系列にデータラベルが表示されている
                                result.AddResult(cht.HasAxis(Excel.XlAxisType.xlValue))

                                ' Every series must report HasDataLabels. Only that flag decides
                                ' the result; the DataLabels object fetched into dl is not
                                ' compared.
                                For Each sc2 As Excel.Series In sc
                                    Dim dl As Excel.DataLabels = sc2.DataLabels
                                    result.AddResult(sc2.HasDataLabels)
                                Next
                                ' cnt counts chart shapes, and the count must end at exactly one.
                                cnt += 1
                            End If
                        Next
                        result.AddResult(cnt = 1)
                    Else
                        result.AddResult(False)
                    End If

                    'グラフがシートの左上隅に埋め込まれている（手動）

                End With

            Else
                ' A missing sheet is recorded as a failure.
                result.AddResult(False)
            End If

        Catch ex As Exception
            result.AddResult(False)
            logger.Warn("QE03")
        End Try

        logger.Info("QE02")

        Return result.IsRight
    End Function

End Class
