Imports Excel = Microsoft.Office.Interop.Excel
Imports log4net
Imports System.Reflection

Public Class Q3_09
    Inherits MOS365.Q3Base

    Dim logger As ILog

    Sub New()
        logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    End Sub

    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult
        Try
            logger.Info("QE01")

            Dim sheetNo As Integer = findSheetNumber("商品一覧")
            If sheetNo > 0 Then

                ' I4 must match one of eight spellings of the same FILTER. Each uses either
                ' structured references to the 商品一覧 table or the plain ranges C4:C11 and E4:E11.
                ' Each puts the comparison with H4 in either order and either omits or leaves
                ' empty the third argument. Each spelling is tested through CompFormula, and any
                ' match passes.
                With _Excel.App.ActiveWorkbook.Sheets(sheetNo)
                    'I4 に配列数式が入力されている（=FILTER(商品一覧[商品名],商品一覧[設置場所]=H4)）
                    result.AddResult(
                        CompFormula(.Range("I4").Formula, "=FILTER(商品一覧[商品名],商品一覧[設置場所]=H4)") _
                        OrElse CompFormula(.Range("I4").Formula, "=FILTER(商品一覧[商品名],H4=商品一覧[設置場所])") _
                        OrElse CompFormula(.Range("I4").Formula, "=FILTER(商品一覧[商品名],商品一覧[設置場所]=H4,)") _
                        OrElse CompFormula(.Range("I4").Formula, "=FILTER(商品一覧[商品名],H4=商品一覧[設置場所],)") _
                        OrElse CompFormula(.Range("I4").Formula, "=FILTER(C4:C11,E4:E11=H4)") _
                        OrElse CompFormula(.Range("I4").Formula, "=FILTER(C4:C11,H4=E4:E11)") _
                        OrElse CompFormula(.Range("I4").Formula, "=FILTER(C4:C11,E4:E11=H4,)") _
                        OrElse CompFormula(.Range("I4").Formula, "=FILTER(C4:C11,H4=E4:E11,)") _
                        )
                    'I5、I6が空白である
                    result.AddResult(.Range("I5").Formula = "")
                    ' I5, I6 and J4 must have no formula or value of their own, so I4 is the only
                    ' cell in this area holding the formula.
                    result.AddResult(.Range("I6").Formula = "")
                    'J4が空白である
                    result.AddResult(.Range("J4").Formula = "")
                End With
            Else
                ' A missing sheet is recorded as a failure.
                result.AddResult(False)
            End If

        Catch ex As Exception
            ' Any exception while reading the sheet is recorded as a failure instead of
            ' propagating.
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")

        Return result.IsRight
    End Function

End Class
