' Grades a pivot table on the sheet named "7月集計". It takes the sheet's first pivot table and that
' table's first data field. It then records whether the field sits before "合計 / 金額", is captioned
' "受注件数", and counts with no extra calculation, and whether the table uses PivotStyleLight17. A
' missing sheet or any exception adds a failing result.
Imports log4net
Imports Microsoft.Office.Interop.Excel

Public Class Q1_12
    Inherits MOS365.Q1Base
    Private logger As ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Protected Overrides Function Mark() As Boolean
        Dim strReasult As New clsResult
        Try
            logger.Info("QE01")
            Dim intSheetNo As Integer = findSheetNumber("7月集計")
            Dim pv As PivotTable
            Dim pvf As PivotField
            If intSheetNo > 0 Then
                pv = CType(_Excel.App.ActiveWorkbook.Sheets(intSheetNo), Worksheet).PivotTables(1)
                pvf = pv.DataFields.item(1)

                ' A data body with any other row count fails at once, skipping the later checks
                ' and the closing log.
                If pv.DataBodyRange.Rows.Count <> 13 Then Return False

                Dim sumField As PivotField = pv.PivotFields("合計 / 金額")
                strReasult.AddResult(pvf.Position < sumField.Position)
                strReasult.AddResult(pvf.Caption = "受注件数")
                strReasult.AddResult(pvf.Function = XlConsolidationFunction.xlCount)
                strReasult.AddResult(pv.TableStyle2.Name = "PivotStyleLight17")
                strReasult.AddResult(pvf.Calculation = XlPivotFieldCalculation.xlNoAdditionalCalculation)


            Else
                strReasult.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            strReasult.AddResult(False)
        End Try
        logger.Info("QE02")
        Return strReasult.IsRight
    End Function

End Class
