' Checks the count formula on the "チケット売上" sheet. L9 must count the 入場者計 values of 900 or more,
' written in one of four accepted forms. L8 and K9 must hold the expected labels, and M9 and L10
' must stay empty.
Imports System.Reflection
Imports Ionic.Zip
Imports Microsoft.Office.Interop

Public Class Q3_17
    Inherits Q3Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' 固有の採点処理
    ''' </summary>
    ''' <returns></returns>
    Protected Overrides Function Mark() As Boolean
        Dim wRes As New clsResult()

        ' シートのインスタンスを取得
        Dim wSheet As Excel.Worksheet
        logger.Info("QE01")
        Try
            ' ブックのインスタンスを取得
            Dim wSheetNo As Integer = findSheetNumber("チケット売上")
            If wSheetNo > 0 Then
                ' シートのインスタンスを取得
                wSheet = _Excel.App.ActiveWorkbook.Sheets(wSheetNo)

                ' The accepted forms differ only in the function (COUNTIF or COUNTIFS) and in the
                ' reference (the table column 売上[入場者計] or F4:F45).
                wRes.AddResult(CompFormula(CStr(wSheet.Range("L9").Formula), "=COUNTIF(売上[入場者計],"">=900"")") OrElse
                               CompFormula(CStr(wSheet.Range("L9").Formula), "=COUNTIF(F4:F45,"">=900"")") OrElse
                               CompFormula(CStr(wSheet.Range("L9").Formula), "=COUNTIFS(売上[入場者計],"">=900"")") OrElse
                               CompFormula(CStr(wSheet.Range("L9").Formula), "=COUNTIFS(F4:F45,"">=900"")"))

                wRes.AddResult(CStr(wSheet.Range("L8").Formula) = "回数")
                ' Empty M9 and L10 show that the answer was entered only in L9 and not in a
                ' neighbouring cell.
                wRes.AddResult(CStr(wSheet.Range("M9").Formula) = "")
                wRes.AddResult(CStr(wSheet.Range("L10").Formula) = "")
                wRes.AddResult(CStr(wSheet.Range("K9").Formula) = "900人以上")
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            wRes.AddResult(False)
        End Try
        logger.Info("QE02")

        Return wRes.IsRight

    End Function


End Class
