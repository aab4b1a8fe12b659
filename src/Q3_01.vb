Imports System.Text.RegularExpressions
Imports Microsoft.Office.Interop.Excel

Public Class Q3_01
    Inherits Q3Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Dim sheet As Integer
        Try
            logger.Info("QE01")
            sheet = Me.findSheetNumber("海外赴任者")
            ' If the sheet is not found, no checks are added and the result is returned as it
            ' stands.
            If sheet > 0 Then
                With CType(_Excel.App.ActiveWorkbook.Sheets(sheet), _Worksheet)
                    For i = 4 To 13
                        Dim vlookupValues() As String = {"[@時差]", "H" & i}
                        Dim vlookupTables() As String = {"$K$4:$L$6", "K$4:L$6"}
                        Dim xlookupValues() As String = {"[@時差]", "H" & i}
                        Dim xlookupArrays() As String = {"特別休暇表[時差]", "$K$4:$K$6", "K$4:K$6"}
                        Dim xlookupReturnArrays() As String = {"特別休暇表[日数]", "$L$4:$L$6", "L$4:L$6"}
                        Dim searchModes() As String = {"1", "-1", "2", ""}
                        ' Spaces are stripped before splitting on commas, so "=VLOOKUP(H4,
                        ' $K$4:$L$6, 2)" gives "=VLOOKUP(H4", "$K$4:$L$6" and "2)". The function's
                        ' closing parenthesis stays on the last piece.
                        Dim strBase As String = .Range("I" & i).Formula.Replace(" ", "")
                        Dim argResults() As String = Split(strBase, ",")
                        If clsOfficeQuest.BeginWith(.Range("I" & i).Formula, "=VLOOKUP(") Then
                            result.AddResult(vlookupValues.Contains(argResults(0).Replace("=VLOOKUP(", "")))
                            result.AddResult(vlookupTables.Contains(argResults(1)))
                            ' The third argument may be the last one, so "2)" is accepted as well
                            ' as "2".
                            result.AddResult(argResults(2) = "2" OrElse argResults(2) = "2)")
                            ' The optional fourth argument passes when it is TRUE or a nonzero
                            ' integer such as "-1" or "5". "0" fails.
                            If argResults.Length = 4 Then
                                Dim chk As Boolean = False
                                argResults(3) = argResults(3).Replace(")", "")
                                If argResults(3) = "TRUE" Then
                                    chk = True
                                ElseIf Regex.IsMatch(argResults(3), "^-*[0-9]+$") AndAlso argResults(3) <> "0" Then
                                    chk = True
                                End If
                                result.AddResult(chk)
                            End If
                        ElseIf clsOfficeQuest.BeginWith(.Range("I" & i).Formula, "=XLOOKUP(") Then
                            result.AddResult(xlookupValues.Contains(argResults(0).Replace("=XLOOKUP(", "")))
                            result.AddResult(xlookupArrays.Contains(argResults(1)))
                            result.AddResult(xlookupReturnArrays.Contains(argResults(2)))
                            ' The fourth XLOOKUP argument must be omitted, as in ",,".
                            result.AddResult(argResults(3) = "")
                            result.AddResult(argResults(4) = "-1" OrElse argResults(4) = "-1)")
                            If argResults.Length = 6 Then
                                argResults(5) = argResults(5).Replace(")", "")
                                ' The match mode passes when it is 1, -1, 2 or left empty.
                                result.AddResult(searchModes.Contains(argResults(5)))
                            End If
                        Else
                            result.AddResult(False)
                        End If
                        ' Checks the displayed text, not the formula, so a formula that looks
                        ' valid still fails if it evaluates to an error.
                        result.AddResult(.Range("I" & i).Text <> "#VALUE!" AndAlso .Range("I" & i).Text <> "#NAME?" AndAlso .Range("I" & i).Text <> "#N/A")
                        result.AddResult(.Range("J" & i).Formula = "")
                        result.AddResult(Not clsOfficeQuest.BeginWith(.Range("H" & i).Formula, "=VLOOKUP"))
                    Next i
                    result.AddResult(.Range("I3").Formula = "帰国時特別休暇")
                    result.AddResult(.Range("I14").Formula = "")
                End With
            End If
        Catch ex As Exception
            ' A formula with too few arguments throws when indexed past the end of the array. That
            ' exception is caught here and recorded as a failure.
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function
End Class
