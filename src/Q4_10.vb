' Grades a MAXIFS task on the 売上明細 sheet. N5 must return the largest 金額 for the store in L5 and
' the category code in M5, and the surrounding cells must be unchanged. A missing sheet or any
' exception records False.
Imports Microsoft.Office.Interop.Excel

''' <summary>
''' Q4_10
''' </summary>
Public Class Q4_10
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
            Dim targetSheetIndex As Integer = findSheetNumber("売上明細")
            If targetSheetIndex > 0 Then
                With _Excel.App.ActiveWorkbook
                    Dim targetSheet As _Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(targetSheetIndex), _Worksheet)
                    ' Four formulas are accepted: table structured references or the equivalent A1
                    ' ranges J4:J107, C4:C107 and E4:E107, each with the two criteria pairs in
                    ' either order.
                    result.AddResult(clsExcelQuest.CompFormula(targetSheet.Range("N5").Formula, "=MAXIFS(売上明細[金額],売上明細[店舗名],L5,売上明細[分類コード],M5)") OrElse
                                     clsExcelQuest.CompFormula(targetSheet.Range("N5").Formula, "=MAXIFS(J4:J107,C4:C107,L5,E4:E107,M5)") OrElse
                                     clsExcelQuest.CompFormula(targetSheet.Range("N5").Formula, "=MAXIFS(売上明細[金額],売上明細[分類コード],M5,売上明細[店舗名],L5)") OrElse
                                     clsExcelQuest.CompFormula(targetSheet.Range("N5").Formula, "=MAXIFS(J4:J107,E4:E107,M5,C4:C107,L5)"))
                    ' N4 must keep its 金額 header, O5 and N6 must be empty so nothing was filled
                    ' beside or below the answer cell, and M5 must still hold A.
                    result.AddResult(targetSheet.Range("N4").Formula = "金額")
                    result.AddResult(targetSheet.Range("O5").Formula = "")
                    result.AddResult(targetSheet.Range("N6").Formula = "")
                    result.AddResult(targetSheet.Range("M5").Formula = "A")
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
