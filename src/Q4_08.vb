' Grades a WORKDAY task on the メンテナンス予定表 sheet. For table rows 4 to 7, column E must compute an
' end date that skips the 休業日 range, column F must stay empty, and E8 below the table must be
' empty. A missing sheet or any exception records False.
Imports Microsoft.Office.Interop.Excel

''' <summary>
''' Q4_08
''' </summary>
Public Class Q4_08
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
            Dim targetSheetIndex As Integer = findSheetNumber("メンテナンス予定表")
            If targetSheetIndex > 0 Then
                Dim targetSheet As _Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(targetSheetIndex), _Worksheet)
                For i As Integer = 4 To 7
                    ' Both the structured-reference form and the plain cell form are accepted; for
                    ' i = 5 the latter is =WORKDAY(C5,D5,休業日).
                    result.AddResult(clsExcelQuest.CompFormula(targetSheet.Range("E" & i).Formula, "=WORKDAY([@休止日],[@工期日数],休業日)") OrElse clsExcelQuest.CompFormula(targetSheet.Range("E" & i).Formula, "=WORKDAY(C" & i & ",D" & i & ",休業日)"))
                    result.AddResult(targetSheet.Range("F" & i).Formula = "")
                    result.AddResult(clsExcelQuest.CompFormula(targetSheet.Range("E8").Formula, ""))
                Next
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
