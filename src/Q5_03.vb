' Grades the 売上5月 sheet. G1 must hold a sum of sales filtered to one store, F1 must show the
' expected label, and H1 and G2 must stay empty. Each check is added to a clsResult, and its
' IsRight verdict is returned.
Imports Microsoft.Office.Interop

Public Class Q5_03
    Inherits Q5Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Try
            logger.Info("QE01")
            Dim idxSheet = Me.findSheetNumber("売上5月")
            If idxSheet > 0 Then
                '** Sheetあり
                Dim ws As Excel.Worksheet = Me._Excel.App.ActiveWorkbook.Sheets(idxSheet)
                ' Any of four equivalent formulas is accepted, compared through CompFormula: SUMIF
                ' or SUMIFS, using either the named ranges or the literal D4:D100 and J4:J100
                ' ranges.
                result.AddResult(CompFormula(ws.Range("G1").Formula, "=SUMIF(店舗名,""横浜"",売上金額)") OrElse
                CompFormula(ws.Range("G1").Formula, "=SUMIF(D4:D100,""横浜"",J4:J100)") OrElse
                CompFormula(ws.Range("G1").Formula, "=SUMIFS(売上金額,店舗名,""横浜"")") OrElse
                CompFormula(ws.Range("G1").Formula, "=SUMIFS(J4:J100,D4:D100,""横浜"")"))

                result.AddResult(CStr(ws.Range("F1").Text) = "「横浜」の合計金額")
                result.AddResult(CStr(ws.Range("H1").Text) = "")
                result.AddResult(CStr(ws.Range("G2").Text) = "")
            Else
                result.AddResult(False)
            End If
        Catch ex As Exception
            result.AddResult(False)
            logger.Warn("QE03")
        End Try

        logger.Info("QE02")
        Return result.IsRight()
    End Function
End Class
