' Grades the 商品 sheet. D1 must compute the current month from today's date, E1 must show the 月現在
' label, and C1 and D2 must stay empty.
Imports Microsoft.Office.Interop

Public Class Q5_04
    Inherits Q5Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Try
            logger.Info("QE01")
            Dim idxSheet = Me.findSheetNumber("商品")
            If idxSheet > 0 Then
                '** Sheetあり
                Dim ws As Excel.Worksheet = Me._Excel.App.ActiveWorkbook.Sheets(idxSheet)

                ' TODAY and NOW both give today's month, so either formula is accepted.
                result.AddResult(CompFormula(ws.Range("D1").Formula, "=MONTH(TODAY())") OrElse
                CompFormula(ws.Range("D1").Formula, "=MONTH(NOW())"))

                result.AddResult(CStr(ws.Range("E1").Text) = "月現在")
                result.AddResult(CStr(ws.Range("C1").Text) = "")
                result.AddResult(CStr(ws.Range("D2").Text) = "")
            Else
                result.AddResult(False)
            End If
        Catch ex As Exception
            ' Any interop or cast error is logged and recorded as a False check rather than passed
            ' to the caller.
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")
        Return result.IsRight()
    End Function
End Class
