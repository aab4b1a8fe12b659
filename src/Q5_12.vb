' Grades the average formula in D3 of the 後期 sheet. The formula is stripped of spaces and must
' equal one of four accepted strings: AVERAGEIF or AVERAGEIFS, each written with structured
' references and a named cell or with A1 ranges and C3. D4 and E3 must also be empty.
Imports MOS365.clsOfficeQuest


''' <summary>
''' ・D3に、「分類名」の講座の平均申込人数を求める数式を入力する（参照するデータ範囲：後期明細「申込人数」）
'''・D3の数式は売上数式と同様に「分類名」セルは参照する
'''・Formulaが一致するか文字列比較する。
''' </summary>
Public Class Q5_12
    Inherits Q5Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' 採点
    ''' </summary>
    ''' <returns></returns>
    Protected Overrides Function Mark() As Boolean
        Dim res As New clsResult

        Try

            '「後期」シートを検索
            Dim sheetNo As Integer = findSheetNumber("後期")
            Dim sheet As Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNo)

            Dim kouki_formula As String = sheet.Range("D3").Formula.Replace(" ", "")

            ' Only the D3 comparison depends on the sheet having been found.
            If sheetNo > 0 Then
                res.AddResult(
                    kouki_formula = "=AVERAGEIF(後期明細[分類],分類名,後期明細[申込人数])" _
                    OrElse kouki_formula = "=AVERAGEIF(C7:C26,C3,F7:F26)" _
                    OrElse kouki_formula = "=AVERAGEIFS(後期明細[申込人数],後期明細[分類],分類名)" _
                    OrElse kouki_formula = "=AVERAGEIFS(F7:F26,C7:C26,C3)"
                )
            Else
                res.AddResult(False)
            End If

            ' D4,E3セルの内容は空であること
            res.AddResult(sheet.Range("D4").Formula.Replace(" ", "") = "")
            res.AddResult(sheet.Range("E3").Formula.Replace(" ", "") = "")

        Catch ex As Exception
            logger.Warn("QE03")
            ' An exception, for example from a failed sheet lookup, records a failure rather than
            ' propagating.
            res.AddResult(False)
        End Try
        logger.Info("QE02")

        Return res.IsRight
    End Function

End Class
