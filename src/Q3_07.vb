Imports Excel = Microsoft.Office.Interop.Excel
Imports log4net
Imports System.Reflection
Imports Excel_intr = Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Core

Public Class Q3_07
    Inherits MOS365.Q3Base

    Dim logger As ILog

    Sub New()
        logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    End Sub

    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult
        Try
            logger.Info("QE01")

            'シート「商品別」で「7月」のフィルターのみを表示し、「行」にタイトル、値にテーブルスタンドを表示した状態でシートに配置されている（手動）
            Dim sheetNo As Integer = findSheetNumber("商品別")
            If sheetNo > 0 Then

                Dim book = _Excel.App.ActiveWorkbook
                With book.Sheets(sheetNo)
                    'PivotTableを取得
                    Dim pt As Excel.PivotTable = .PivotTables(1)
                    'Chartを取得
                    Dim chtObj As Excel.ChartObject = .ChartObjects(1)
                    ' Only the first pivot table and the first chart object are used. If either is
                    ' absent, the indexer throws and the catch records a failure.
                    Dim cht As Excel.Chart = chtObj.Chart

                    '図形が選択されていることを示します。（手動）

                    'コメントが入力されていることを示します。（手動）

                    'グラフが作成されている
                    Dim cnt As Integer = 0
                    ' Exactly one chart-type shape must exist. When the sheet has no shapes at
                    ' all, this check records nothing.
                    If .Shapes.Count > 0 Then
                        For i As Integer = 1 To .Shapes.Count
                            If .Shapes(i).Type = MsoShapeType.msoChart Then
                                cnt += 1
                            End If
                        Next
                        result.AddResult(cnt = 1)
                    End If

                    'ピボットテーブルが配置されている（手動）

                    'フィルター（フィールドボタン）が表示されている

                    '月フィールドのみがフィルターボックスに配置されていることを示します。（手動）
                    Dim pf As Excel.PivotField = pt.PivotFields(3)
                    ' The field is taken by position, third in the pivot table's field list, and
                    ' must sit in the report filter area. The check after it requires the chart to
                    ' hide only its report-filter and legend field buttons while showing all the
                    ' others.
                    result.AddResult(pf.Orientation = Excel.XlPivotFieldOrientation.xlPageField)

                    'レポートフィルターと凡例のフィールドボタンだけが表示されていないこと（手動）
                    result.AddResult(
                    Not cht.ShowReportFilterFieldButtons AndAlso
                    Not cht.ShowLegendFieldButtons AndAlso
                    cht.ShowAxisFieldButtons AndAlso
                    cht.ShowValueFieldButtons AndAlso
                    cht.ShowExpandCollapseEntireFieldButtons = True AndAlso
                    cht.ShowAllFieldButtons
                    )

                    'フィルター（ページフィールド）で「7月」のみが選択されている（手動）

                    With cht.PivotLayout
                        'データ範囲の値を取得
                        Dim isCheck1Right As Boolean = False
                        ' Value2 of the whole table range comes back as a 1-based two-dimensional
                        ' array. Length counts every element, so a two-column table passes the
                        ' size test below with up to 5 rows.
                        Dim values(,) As Object = .PivotTable.TableRange1.Value2

                        'list内の個数は5個以下
                        If values.Length > 2 * 5 Then
                            isCheck1Right = False
                        Else
                            Dim count As Integer = 0
                            ' i indexes rows. Each row whose first column names one of the three
                            ' products adds one to count, and once count reaches 3 at the top of
                            ' an iteration, the check passes and the loop stops. For a 5-by-2
                            ' table, Length is 10 and i runs from 2 to 9; rows 2, 3 and 4 holding
                            ' the three names make count 3 when i is 5.
                            For i As Integer = 2 To values.Length - 1

                                '値が3個あることを確認
                                If count = 3 Then
                                    'Checkルートを抜ける
                                    isCheck1Right = True
                                    Exit For
                                End If

                                ' A row with any other text leaves count unchanged and the loop
                                ' carries on, so the result becomes True only through the count
                                ' test.
                                Select Case values(i, 1)
                                    Case "テーブルスタンド"
                                        count += 1
                                    Case "デスクスタンド"
                                        count += 1
                                    Case "フロアスタンド"
                                        count += 1
                                    Case Else
                                        isCheck1Right = False
                                End Select

                            Next

                        End If

                        result.AddResult(isCheck1Right)
                    End With
                End With
            Else
                ' A missing sheet is recorded as a failure.
                result.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")

        Return result.IsRight
    End Function
End Class
