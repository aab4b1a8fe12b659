' Marks a MINIFS task on the sheet "商品" through Excel interop alone: H4 must hold the
' minimum-price formula, and several nearby cells must be empty.
Imports Microsoft.Office.Interop

Public Class Q5_22
    Inherits Q5Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim ret As New clsResult()
        Dim xlSheet As Excel._Worksheet

        Try
            logger.Info("QE01")
            Dim SheetNumber As Integer = findSheetNumber("商品")

            If SheetNumber > 0 Then
                xlSheet = _Excel.App.ActiveWorkbook.Sheets(SheetNumber)

                ' Either the structured table reference or the equivalent plain-range form is
                ' accepted; the comparison itself is left to CompFormula.
                ret.AddResult(CompFormula(xlSheet.Range("H4").Formula, "=MINIFS(商品[価格],商品[分類名],H3)") _
                   OrElse CompFormula(xlSheet.Range("H4").Formula, "=MINIFS(E4:E15,D4:D15,H3)")) 'MINIFS

                ' Text is the displayed value, so a cell that shows nothing passes even if it
                ' holds a formula returning empty text.
                ret.AddResult(xlSheet.Range("I3").Text = "")
                ret.AddResult(xlSheet.Range("I4").Text = "")
                ret.AddResult(xlSheet.Range("H5").Text = "") 'H5セル
                ret.AddResult(xlSheet.Range("G5").Text = "") 'G5セル

            Else
                ret.AddResult(False)
                ret.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            ret.AddResult(False)
        End Try
        logger.Info("QE02")

        Return ret.IsRight
    End Function
End Class
