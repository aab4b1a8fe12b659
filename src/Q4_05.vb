' Grades the "利用履歴" sheet. N7 to N10 must hold an AVERAGEIFS over columns of the table of the same
' name. N11 must be empty, with borders only at its top and bottom. Each check is added to one
' clsResult, and a missing sheet or any exception records False.
Imports log4net
Imports Microsoft.Office.Interop.Excel

Public Class Q4_05
    Inherits Q4Base
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult

        Try
            logger.Info("QE01")

            Dim s As Integer = Me.findSheetNumber("利用履歴")
            If s > 0 Then
                Dim wsData As _Worksheet
                wsData = _Excel.App.ActiveWorkbook.Sheets(s)
                For row As Integer = 7 To 10
                    ' For row 7 the accepted text is
                    ' "=AVERAGEIFS(利用履歴[利用代金],利用履歴[利用区分],M7,利用履歴[会員種別],$M$6)". The second variant
                    ' differs only by using M$6; both keep row 6 fixed when filled down.
                    result.AddResult(clsExcelQuest.CompFormula(wsData.Range("N" & row).Formula, "=AVERAGEIFS(利用履歴[利用代金],利用履歴[利用区分],M" & row & ",利用履歴[会員種別],$M$6)") OrElse
                                    clsExcelQuest.CompFormula(wsData.Range("N" & row).Formula, "=AVERAGEIFS(利用履歴[利用代金],利用履歴[利用区分],M" & row & ",利用履歴[会員種別],M$6)"))
                Next

                ' N11 must stay empty, so filling the formula one row too far fails.
                result.AddResult(clsExcelQuest.CompFormula(wsData.Range("N11").Formula, ""))
                ' Top and bottom must be continuous, while left, right, diagonal and inside lines
                ' must be absent; line weights are not read here.
                result.AddResult(CInt(wsData.Range("N11").Borders(XlBordersIndex.xlDiagonalDown).LineStyle) = XlLineStyle.xlLineStyleNone AndAlso
                                  CInt(wsData.Range("N11").Borders(XlBordersIndex.xlDiagonalUp).LineStyle) = XlLineStyle.xlLineStyleNone AndAlso
                                  CInt(wsData.Range("N11").Borders(XlBordersIndex.xlEdgeBottom).LineStyle) = XlLineStyle.xlContinuous AndAlso
                                  CInt(wsData.Range("N11").Borders(XlBordersIndex.xlEdgeLeft).LineStyle) = XlLineStyle.xlLineStyleNone AndAlso
                                  CInt(wsData.Range("N11").Borders(XlBordersIndex.xlEdgeRight).LineStyle) = XlLineStyle.xlLineStyleNone AndAlso
                                  CInt(wsData.Range("N11").Borders(XlBordersIndex.xlEdgeTop).LineStyle) = XlLineStyle.xlContinuous AndAlso
                                  CInt(wsData.Range("N11").Borders(XlBordersIndex.xlInsideHorizontal).LineStyle) = XlLineStyle.xlLineStyleNone AndAlso
                                  CInt(wsData.Range("N11").Borders(XlBordersIndex.xlInsideVertical).LineStyle) = XlLineStyle.xlLineStyleNone)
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
