' Grades the pivot table on the 蔵元別 sheet. The data field 合計 / 金額 in the sheet's first pivot table
' must show its values as a percentage of the grand total.
Imports Microsoft.Office.Interop

Public Class Q5_06
    Inherits Q5Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Try
            logger.Info("QE01")
            Dim idxSheet = Me.findSheetNumber("蔵元別")
            If idxSheet > 0 Then
                '** Sheetあり
                Dim sheet As Excel.Worksheet = Me._Excel.App.ActiveWorkbook.Sheets(idxSheet)
                ' If the sheet has no pivot table or no field by that name, these calls throw and
                ' the Catch records False.
                Dim pt As Excel.PivotTable = sheet.PivotTables(1)
                Dim pf As Excel.PivotField = pt.PivotFields("合計 / 金額")
                result.AddResult(pf.Calculation = Excel.XlPivotFieldCalculation.xlPercentOfTotal)
            Else
                result.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")
        Return result.IsRight()
    End Function
End Class
