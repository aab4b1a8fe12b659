' Grades a conditional-formatting rule on the "2024上期" sheet. The first rule found for C4:H12 must
' apply exactly to that range and be an expression rule testing whether each cell is at most 90%
' of the matching cell on '2023上期（参考）'. It must also fill yellow and leave font color, italic and
' bold unset or off. The final checks require that no rule touches I4:K12 or row 13 and that the
' sheet holds exactly one rule.
Imports log4net
Imports Excel = Microsoft.Office.Interop.Excel

Public Class Q4_01
    Inherits Q4Base

    Private logger As ILog = LogManager.GetLogger(Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim oResult As New clsResult
        Try
            logger.Info("QE01")
            Dim sn As Integer = Me.findSheetNumber("2024上期")
            If 0 < sn Then
                Dim oSheet As Excel._Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(sn), Excel._Worksheet)

                'ホーム→条件付き書式→条件付き書式ルールの管理→
                Dim oFormatCondition As Excel.FormatCondition = oSheet.Range("C4:H12").FormatConditions(1)
                oResult.AddResult(oFormatCondition.AppliesTo.Address() = "$C$4:$H$12")

                '=C4<='2023上期（参考）'!C4*0.9
                oResult.AddResult(CompFormula(oFormatCondition.Formula1, "=C4<='2023上期（参考）'!C4*0.9") OrElse
                CompFormula(oFormatCondition.Formula1, "=C4<='2023上期（参考）'!C4*90%") OrElse
                CompFormula(oFormatCondition.Formula1, "=C4<=0.9*'2023上期（参考）'!C4") OrElse
                CompFormula(oFormatCondition.Formula1, "=C4<=90%*'2023上期（参考）'!C4") OrElse
                CompFormula(oFormatCondition.Formula1, "='2023上期（参考）'!C4*0.9>=C4") OrElse
                CompFormula(oFormatCondition.Formula1, "='2023上期（参考）'!C4*90%>=C4") OrElse
                CompFormula(oFormatCondition.Formula1, "=0.9*'2023上期（参考）'!C4>=C4") OrElse
                CompFormula(oFormatCondition.Formula1, "=90%*'2023上期（参考）'!C4>=C4"))

                '1. 表示形式（セル）
                '　塗りつぶしの色(黄色)
                oResult.AddResult(CType(oFormatCondition.Interior.ColorIndex, Integer) = 6)

                oResult.AddResult(oFormatCondition.Type = Excel.XlFormatConditionType.xlExpression)

                'フォント：色 自動　を選択（=黒）
                oResult.AddResult(IsDBNull(oFormatCondition.Font.Color) OrElse (CType(oFormatCondition.Font.Color, Integer) = 0))

                'フォント：斜体"を選択解除
                oResult.AddResult(IsDBNull(oFormatCondition.Font.Italic) OrElse (CType(oFormatCondition.Font.Italic, Boolean) = False))

                'フォント：太字"を選択解除
                oResult.AddResult(IsDBNull(oFormatCondition.Font.Bold) OrElse (CType(oFormatCondition.Font.Bold, Boolean) = False))

                'C4:H12の中の▯6列9行
                oResult.AddResult(oFormatCondition.AppliesTo.Columns.Count = 6)
                oResult.AddResult(oFormatCondition.AppliesTo.Rows.Count = 9)
                ' A rule on this range adds a failing entry; with no rule, nothing is added.
                If 0 <> oSheet.Range("I4：K12").FormatConditions.Count Then
                    oResult.AddResult(False)
                End If
                If 0 <> oSheet.Range("C13：K13").FormatConditions.Count Then
                    oResult.AddResult(False)
                End If
                ' The counts over all columns and over all rows must both be 1, which rules out
                ' extra rules anywhere else on the sheet.
                oResult.AddResult(oSheet.Columns.FormatConditions.Count = 1)
                oResult.AddResult(oSheet.Rows.FormatConditions.Count = 1)
            Else
                oResult.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            oResult.AddResult(False)
        End Try
        logger.Info("QE02")
        Return oResult.IsRight
    End Function
End Class
