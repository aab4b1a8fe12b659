Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Runtime.InteropServices
Imports log4net
Imports System.Reflection

Public Class Q3_05
    Inherits MOS365.Q3Base

    Dim logger As ILog

    Sub New()
        logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    End Sub

    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult
        Try
            logger.Info("QE01")

            Dim sheetNo As Integer = findSheetNumber("受注一覧（7月）")
            If sheetNo > 0 Then

                Dim book = _Excel.App.ActiveWorkbook
                With book.Sheets(sheetNo)

                    'H4-H16に数式が入力されている（手動）
                    For rowNo As Integer = 4 To 16
                        ' Each H cell must multiply its own row's G cell by K2 with the row
                        ' locked. For row 7 that is =G7*$K$2 or =G7*K$2, and both keep pointing at
                        ' row 2 when copied down. Errors.Item(1) is Excel's evaluate-to-error
                        ' check; its Value is compared as text with "False", so the cell must not
                        ' evaluate to an error.
                        _
                            result.AddResult(
                            _
                            CompFormula(.Range("H" & rowNo).Formula, "=G" & rowNo & "*$K$2") _
                            OrElse _
                            CompFormula(.Range("H" & rowNo).Formula, "=G" & rowNo & "*K$2")
                        )

                        '絶対参照で設定されている（手動）

                        '計算結果がFalseにならない
                        result.AddResult(.Range("H" & rowNo).Errors.Item(1).Value = "False")

                    Next

                    'H17-H18が空白
                    For rowNo As Integer = 17 To 18
                        ' Rows 17 and 18, directly below the data, must hold no formula or value.
                        result.AddResult(.Range("H" & rowNo).Formula = "")
                    Next

                    'テーブルの外枠が設定されている（手動）
                    If .Range("H16").Borders.Item(Excel.XlBordersIndex.xlEdgeBottom).LineStyle.GetHashCode() _
                    <> Excel.XlLineStyle.xlContinuous.GetHashCode() Then
                        ' Only the bottom edge of H16 is compared. LineStyle arrives as an object,
                        ' and GetHashCode on the boxed integer and on the enum both yield the
                        ' numeric value, so the styles are compared as numbers. A failure is added
                        ' only on mismatch.
                        result.AddResult(False)
                    End If
                End With
            Else
                ' Here a missing sheet counts as a failure.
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
