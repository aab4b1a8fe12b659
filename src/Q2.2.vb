Imports Microsoft.Office.Interop.Excel

Public Class Q2_22
    Inherits Q2Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Dim sheet As Integer
        Try
            logger.Info("QE01")
            sheet = Me.findSheetNumber("会員")
            If sheet > 0 Then
                With CType(_Excel.App.ActiveWorkbook.Sheets(sheet), _Worksheet)
                    ' Each column is recorded as a single check, so one wrong surname anywhere in
                    ' D4:D23 fails the whole column. Comparing .Formula to plain text means each
                    ' cell must hold that typed value, not a formula that produces it.
                    result.AddResult(.Range("D4").Formula = "吉村" _
                                          AndAlso .Range("D5").Formula = "金岡" _
                                          AndAlso .Range("D6").Formula = "近藤" _
                                          AndAlso .Range("D7").Formula = "村山" _
                                          AndAlso .Range("D8").Formula = "坂本" _
                                          AndAlso .Range("D9").Formula = "安川" _
                                          AndAlso .Range("D10").Formula = "藤村" _
                                          AndAlso .Range("D11").Formula = "笹本" _
                                          AndAlso .Range("D12").Formula = "堀見" _
                                          AndAlso .Range("D13").Formula = "薙原" _
                                          AndAlso .Range("D14").Formula = "岡本" _
                                          AndAlso .Range("D15").Formula = "横山" _
                                          AndAlso .Range("D16").Formula = "白川" _
                                          AndAlso .Range("D17").Formula = "三上" _
                                          AndAlso .Range("D18").Formula = "諸岡" _
                                          AndAlso .Range("D19").Formula = "榎並" _
                                          AndAlso .Range("D20").Formula = "立川" _
                                          AndAlso .Range("D21").Formula = "沼田" _
                                          AndAlso .Range("D22").Formula = "石川" _
                                          AndAlso .Range("D23").Formula = "伊藤")
                    ' Same rule for the given names in E4:E23, recorded as a second, separate
                    ' check.
                    result.AddResult(.Range("E4").Formula = "孝子" _
                             AndAlso .Range("E5").Formula = "まなみ" _
                             AndAlso .Range("E6").Formula = "みさき" _
                             AndAlso .Range("E7").Formula = "瞳" _
                             AndAlso .Range("E8").Formula = "優愛" _
                             AndAlso .Range("E9").Formula = "博美" _
                             AndAlso .Range("E10").Formula = "未希" _
                             AndAlso .Range("E11").Formula = "祥子" _
                             AndAlso .Range("E12").Formula = "海" _
                             AndAlso .Range("E13").Formula = "凪" _
                             AndAlso .Range("E14").Formula = "凜" _
                             AndAlso .Range("E15").Formula = "唯奈" _
                             AndAlso .Range("E16").Formula = "響子" _
                             AndAlso .Range("E17").Formula = "久美" _
                             AndAlso .Range("E18").Formula = "海斗" _
                             AndAlso .Range("E19").Formula = "恵美" _
                             AndAlso .Range("E20").Formula = "陽向" _
                             AndAlso .Range("E21").Formula = "由美子" _
                             AndAlso .Range("E22").Formula = "真" _
                             AndAlso .Range("E23").Formula = "祐奈")
                End With
            Else
                ' A missing sheet is marked wrong rather than skipped.
                result.AddResult(False)
            End If
        Catch ex As Exception
            ' Any Excel or COM error while reading the sheet is marked wrong instead of being
            ' passed on to the caller.
            result.AddResult(False)
            logger.Warn("QE03")
        End Try
        ' Logged outside the Try, so the end marker appears even after a failure.
        logger.Info("QE02")
        Return result.IsRight
    End Function
End Class
Public Class Q2_23
    Inherits Q2Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Dim sheet As Integer
        Try
            logger.Info("QE01")
            sheet = Me.findSheetNumber("会員")
            If sheet > 0 Then
                With CType(_Excel.App.ActiveWorkbook.Sheets(sheet), _Worksheet)
                    For i = 4 To 23
                        ' Three equivalent forms are accepted: IF, IFS with a TRUE fallback, and
                        ' SWITCH on TRUE. All of them use the table's structured reference [@住所1],
                        ' so a formula with plain cell references does not match these strings.
                        result.AddResult(clsExcelQuest.CompFormula(.Range("J" & i).Formula, "=IF(OR([@住所1]=""東京都"",[@住所1]=""埼玉県""),""招待"","""")") _
                                         OrElse clsExcelQuest.CompFormula(.Range("J" & i).Formula, "=IFS(OR([@住所1]=""東京都"",[@住所1]=""埼玉県""),""招待"",TRUE,"""")") _
                                         OrElse clsExcelQuest.CompFormula(.Range("J" & i).Formula, "=SWITCH(OR([@住所1]=""東京都"",[@住所1]=""埼玉県""),TRUE,""招待"","""")"))

                    Next i
                    ' The row just below the table must stay empty, so filling the formula past
                    ' row 23 fails.
                    result.AddResult(clsExcelQuest.CompFormula(.Range("J24").Formula, ""))
                End With
            Else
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
Public Class Q2_24
    Inherits Q2Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Dim sheet As Integer
        Try
            logger.Info("QE01")
            sheet = Me.findSheetNumber("月別")
            If sheet > 0 Then
                Dim Book As _Workbook = _Excel.App.ActiveWorkbook
                With CType(_Excel.App.ActiveWorkbook.Sheets(sheet), _Worksheet)
                    Dim shapeCntChart As Integer = 0
                    Dim chartObj As ChartObject
                    Dim lstSeries As SeriesCollection
                    Dim chart As Microsoft.Office.Interop.Excel.Chart
                    ' With no shapes on the sheet, none of the chart checks, including the count,
                    ' are recorded.
                    If .Shapes.Count > 0 Then
                        For i = 1 To .Shapes.Count
                            If .Shapes.Item(i).Type = Microsoft.Office.Core.MsoShapeType.msoChart Then
                                chartObj = .Shapes.Item(i).OLEFormat.Object
                                chart = chartObj.Chart
                                lstSeries = chart.SeriesCollection()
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
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function
End Class
Public Class Q2_25
    Inherits Q2Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Dim sheet As Integer
        Try
            logger.Info("QE01")
            sheet = Me.findSheetNumber("次期目標")
            If sheet > 0 Then
                With CType(_Excel.App.ActiveWorkbook.Sheets(sheet), _Worksheet)
                    ' Throws when the sheet has no pivot table, and the Catch marks the task
                    ' wrong.
                    Dim pt As PivotTable = .PivotTables(1)
                    Dim pfB4 As PivotField = pt.PivotFields("合計 / 次期目標")
                    ' Any number format containing "#,##0" is accepted, for example "#,##0" or
                    ' "#,##0_ ".
                    result.AddResult(pfB4.NumberFormat.IndexOf("#,##0") >= 0)
                    Dim pfC4 As PivotField = pt.PivotFields("合計 / 売上金額")
                    ' Requires the 次期目標 data field to be placed after the 売上金額 field.
                    result.AddResult(pfB4.Position > pfC4.Position)
                    result.AddResult(pfB4.Function = XlConsolidationFunction.xlSum)
                    ' C8 is the grand total of C4:C7: 849762 + 290088 + 365976 + 159732 = 1665558.
                    ' Values are compared as text, so the cells must return these exact digits.
                    result.AddResult(.Range("C4").Formula = "849762" _
                                     AndAlso .Range("C5").Formula = "290088" _
                                     AndAlso .Range("C6").Formula = "365976" _
                                     AndAlso .Range("C7").Formula = "159732" _
                                     AndAlso .Range("C8").Formula = "1665558")
                End With

            Else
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
