' Grades the "過去3年売上平均" sheet as the output of a data consolidation. It checks the three source
' ranges in order, the averaging function and the first option flag, then which cells of B4:E14
' hold content. Each check is added to one clsResult, and a missing sheet or any exception records
' False.
Imports log4net
Imports Microsoft.Office.Interop.Excel

Public Class Q4_04
    Inherits Q4Base
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult

        Try
            logger.Info("QE01")

            Dim s As Integer = Me.findSheetNumber("過去3年売上平均")
            If s > 0 Then
                Dim wsData As _Worksheet
                wsData = _Excel.App.ActiveWorkbook.Sheets(s)

                ' Sources are compared by position and as exact strings, so the same ranges in a
                ' different order fail. The 2021 range starts at row 4, while the other two start
                ' at row 3.
                result.AddResult(CStr(wsData.ConsolidationSources(1)) = "'2021実績合計'!$B$4:$E$11")
                result.AddResult(CStr(wsData.ConsolidationSources(2)) = "'2022実績合計'!$B$3:$E$11")
                result.AddResult(CStr(wsData.ConsolidationSources(3)) = "'2023実績合計'!$B$3:$E$12")
                result.AddResult(wsData.ConsolidationFunction = XlConsolidationFunction.xlAverage)
                ' The first element of the ConsolidationOptions array is Excel's flag for using
                ' labels in the top row.
                result.AddResult(wsData.ConsolidationOptions(1) = True)

                ' Range.Formula returns a constant's text when a cell has no formula, so these
                ' comparisons test for any content at all. Row 4 is the label row with B4 empty,
                ' rows 5 to 13 must be fully filled, and row 14 must be blank, which pins the
                ' result to B4:E13.
                For row As Integer = 4 To 14
                    If row = 4 Then
                        result.AddResult(CStr(wsData.Range("B" & row).Formula) = String.Empty)
                        result.AddResult(CStr(wsData.Range("C" & row).Formula) <> String.Empty)
                        result.AddResult(CStr(wsData.Range("D" & row).Formula) <> String.Empty)
                        result.AddResult(CStr(wsData.Range("E" & row).Formula) <> String.Empty)
                    Else
                        If row = 14 Then
                            result.AddResult(CStr(wsData.Range("B" & row).Formula) = String.Empty)
                            result.AddResult(CStr(wsData.Range("C" & row).Formula) = String.Empty)
                            result.AddResult(CStr(wsData.Range("D" & row).Formula) = String.Empty)
                            result.AddResult(CStr(wsData.Range("E" & row).Formula) = String.Empty)
                        Else
                            result.AddResult(CStr(wsData.Range("B" & row).Formula) <> String.Empty)
                            result.AddResult(CStr(wsData.Range("C" & row).Formula) <> String.Empty)
                            result.AddResult(CStr(wsData.Range("D" & row).Formula) <> String.Empty)
                            result.AddResult(CStr(wsData.Range("E" & row).Formula) <> String.Empty)
                        End If
                    End If
                Next row
            Else
                result.AddResult(False)
            End If
        Catch ex As Exception
            '失敗はFalseで記録
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function

End Class
