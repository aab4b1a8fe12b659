Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Reflection
Imports log4net

Public Class Q3_03
    Inherits MOS365.Q3Base

    Dim logger As ILog

    Sub New()
        logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    End Sub

    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult
        Try
            logger.Info("QE01")

            Dim sheetNo As Integer = findSheetNumber("受講回")
            If sheetNo > 0 Then

                With _Excel.App.ActiveWorkbook.Sheets(sheetNo)

                    ' These five columns across rows 4 to 13 form the 10-by-5 block that
                    ' RANDARRAY(10,5,...) fills, starting at D4.
                    Dim targetColumn() As String = {"D", "E", "F", "G", "H"}

                    'D4
                    result.AddResult(
                        _
                        ' Accepts the exact formula with TRUE. It also accepts the same first four
                        ' arguments followed by any unsigned or negative numeric fifth argument,
                        ' which CompFormula2 matches against its pattern.
                        CompFormula(.Range("D4").Formula, "=RANDARRAY(10,5,1,3,TRUE)") OrElse _
                        CompFormula2(.Range("D4").Formula, "=RANDARRAY\(10,5,1,3,[0-9\.]*\)$") OrElse _
                        CompFormula2(.Range("D4").Formula, "=RANDARRAY\(10,5,1,3,-[0-9\.]*\)$")
                        )
                    result.AddResult(
                        _
                        ' A separate check rejects a literal 0 as the fifth argument, even though
                        ' the pattern above would also admit it.
                        Not CompFormula(.Range("D4").Formula, "=RANDARRAY(10,5,1,3,0)")
                        )
                    result.AddResult(
                        _
                        ' The text Excel displays in D4 must not be any of these three error
                        ' values.
                        .Range("D4").Text <> "#VALUE!" AndAlso
                        .Range("D4").Text <> "#NAME?" AndAlso
                        .Range("D4").Text <> "#N/A"
                        )

                    'D3
                    result.AddResult(.Range("D3").Formula = "45456")

                    'C4
                    result.AddResult(.Range("C4").Formula = "大月　健一郎")

                    For rowNo As Integer = 4 To 13
                        For colNo As Integer = 0 To targetColumn.Length - 1
                            '検査
                            Dim formula As String = .Range(targetColumn(colNo) & rowNo).Formula.Replace(" ", "")
                            ' D4 holds the formula itself, so it is left out of the empty-formula
                            ' check applied to the other 49 cells of the block.
                            If Not (targetColumn(colNo) & rowNo).Equals("D4") Then
                                result.AddResult(formula = "")
                            End If

                            ' Returns as soon as any check recorded so far has failed, including
                            ' the D4, D3 and C4 checks. This skips the remaining cells and the
                            ' closing QE02 log entry.
                            If Not result.IsRight Then
                                Return False
                            End If
                        Next
                    Next
                End With
            End If

        Catch ex As Exception
            result.AddResult(False)
            logger.Warn("QE03")
        End Try
        logger.Info("QE02")

        Return result.IsRight
    End Function
End Class
