' Grades a pivot display task on the 店舗別集計 sheet. In the first pivot table, the 合計 / 金額 data field
' must show values as a percentage of the row total, row grand totals must be on and column grand
' totals off. A missing sheet records False, and a missing pivot or field throws into the Catch,
' which also records False.
Imports Microsoft.Office.Interop.Excel
''' <summary>
''' Q4_12
''' </summary>
Public Class Q4_12
    Inherits Q4Base
    ' ログ出力用
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    ''' <summary>
    ''' 採点
    ''' </summary>
    ''' <returns></returns>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Try
            logger.Info("QE01")
            Dim targetSheetIndex As Integer = findSheetNumber("店舗別集計")
            If targetSheetIndex > 0 Then
                Dim targetSheet As _Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(targetSheetIndex), _Worksheet)
                Dim pivot As PivotTable
                pivot = targetSheet.PivotTables(1)
                Dim dataFields As PivotFields
                dataFields = pivot.DataFields()
                Dim amountField As PivotField

                amountField = pivot.PivotFields("合計 / 金額")
                ' xlPercentOfRow divides each cell by its row's total, so each row's values sum to
                ' 100 percent.
                result.AddResult(amountField.Calculation = XlPivotFieldCalculation.xlPercentOfRow)

                ' 行ヘッダー：合計が表示される
                ' 列ヘッダー：合計が非表示
                result.AddResult(pivot.RowGrand)
                result.AddResult(pivot.ColumnGrand = False)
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
