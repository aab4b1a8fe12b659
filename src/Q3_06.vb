Imports Excel = Microsoft.Office.Interop.Excel
Imports log4net
Imports System.Reflection

Public Class Q3_06
    Inherits MOS365.Q3Base

    Dim logger As ILog

    Sub New()
        logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    End Sub

    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult
        Try
            logger.Info("QE01")

            Dim sheetNo As Integer = findSheetNumber("受注一覧 (8月)")
            If sheetNo > 0 Then

                With _Excel.App.ActiveWorkbook.Sheets(sheetNo)
                    ' Only the first format condition on B4:K16 is examined. Its AppliesTo must be
                    ' exactly $B$4:$K$16, which is 10 columns (B to K) by 13 rows (4 to 16). Its
                    ' formula may be written either way round, =$K4>=$M$4 or =$M$4<=$K4. Font
                    ' colour, italic and bold pass when unset, which Excel reports as DBNull, or
                    ' when they hold 0 or False.
                    Dim fc As Excel.FormatCondition = .Range("B4:K16").FormatConditions(1)
                    'セル範囲の参照先が設定されている($B$4:$K$16)
                    result.AddResult(fc.AppliesTo.Address(, , Excel.XlReferenceStyle.xlA1) = "$B$4:$K$16")
                    '条件式が適切に設定されている($K4>=$M$4)
                    result.AddResult(CompFormula(fc.Formula1, "=$K4>=$M$4") OrElse CompFormula(fc.Formula1, "=$M$4<=$K4"))
                    '背景色が設定されている
                    result.AddResult(fc.Interior.ColorIndex = 43)
                    '「数式を使用して書式設定するセルを決定」に設定されている
                    result.AddResult(fc.Type = Excel.XlFormatConditionType.xlExpression)
                    '文字色が標準設定になっている
                    result.AddResult(IsDBNull(fc.Font.Color) _
                                    OrElse fc.Font.Color = 0)
                    '文字は斜体ではない
                    result.AddResult(IsDBNull(fc.Font.Italic) _
                                    OrElse fc.Font.Italic = False)
                    '文字は太字ではない
                    result.AddResult(IsDBNull(fc.Font.Bold) _
                                    OrElse fc.Font.Bold = False)

                    '条件付き書式は10列に設定されている
                    result.AddResult(fc.AppliesTo.Columns.Count = 10)
                    '条件付き書式は13行に設定されている
                    result.AddResult(fc.AppliesTo.Rows.Count = 13)

                    '条件付き書式の設定は1つだけである
                    result.AddResult(.Columns.FormatConditions.Count = 1)
                    ' FormatConditions on the sheet's whole columns and on its whole rows each
                    ' covers every rule on the sheet, so both counts being 1 means this rule is
                    ' the only one.
                    result.AddResult(.Rows.FormatConditions.Count = 1)

                End With
            Else
                ' A missing sheet is recorded as a failure.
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
