' Grades a RANDARRAY formula on the sheet named "ポイントアップキャンペーン". D5, with spaces stripped, must be
' RANDARRAY(5,3,2,5,...) with a fifth argument of TRUE or a nonzero number, and must not display
' an error. Every other cell of D5:F9 must hold no formula or value of its own. G5:G9 and D10:F10
' are then checked to be empty, General-formatted and bordered by one continuous edge. Checks
' accumulate in a clsResult whose IsRight is returned.
Imports log4net
Imports Microsoft.Office.Interop.Excel

Public Class Q1_14
    Inherits MOS365.Q1Base
    Private logger As ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Protected Overrides Function Mark() As Boolean
        Dim strReasult As New clsResult
        Try
            logger.Info("QE01")
            Dim intSheetNo As Integer = findSheetNumber("ポイントアップキャンペーン")
            If intSheetNo > 0 Then
                Dim ws As Worksheet = _Excel.App.ActiveWorkbook.Sheets(intSheetNo)
                Dim formula As String

                ' Columns of the 5-by-3 block D5:F9 that RANDARRAY fills, walked with rows 5 to 9.
                Dim alpha() As String = {"D", "E", "F"}

                ' Formula comes back as Object, hence CStr before Replace. The regex patterns
                ' below need at least one nonzero digit after the optional minus: "0.5" and "-2"
                ' pass, while "0", "0.0" and "-0" fail; "TRUE" is matched only by the exact
                ' comparison.
                formula = CStr(ws.Range("D5").Formula).Replace(" ", "")

                ' RANDARRAY(5,3,2,5,...) fills 5 rows by 3 columns with values between 2 and
                ' 5. The fifth argument may be TRUE or any nonzero numeric literal, with or
                ' without a leading minus.
                strReasult.AddResult(clsExcelQuest.CompFormula(formula, "=RANDARRAY(5,3,2,5,TRUE)") _
                                         OrElse clsExcelQuest.CompFormula2(formula, "=RANDARRAY\(5,3,2,5,[0-9\.]*[1-9][0-9\.]*\)$") _
                                         OrElse clsExcelQuest.CompFormula2(formula, "=RANDARRAY\(5,3,2,5,-[0-9\.]*[1-9][0-9\.]*\)$")
                )
                ' A zero flag makes RANDARRAY return decimals rather than whole numbers, so this
                ' exact spelling is recorded as a failure.
                strReasult.AddResult(Not clsExcelQuest.CompFormula(formula, "=RANDARRAY(5,3,2,5,0)"))
                ' Text is what the cell displays, so these error values catch a formula that Excel
                ' could not evaluate even though its text matched.
                strReasult.AddResult(CStr(ws.Range("D5").Text) <> "#VALUE!" AndAlso CStr(ws.Range("D5").Text) <> "#NAME?" AndAlso CStr(ws.Range("D5").Text) <> "#N/A")

                For i As Integer = 5 To 9
                    For j As Integer = 0 To alpha.Length - 1
                        formula = ws.Range(alpha(j) & i).Formula
                        formula = Replace(formula, " ", "")

                        ' D5 is skipped because its formula was judged above; a typed constant in
                        ' any other cell gives a non-empty Formula and fails.
                        If (alpha(j) & i).Equals("D5") = False Then
                            strReasult.AddResult(formula = "")
                        End If

                        ' Stops at the first non-empty cell; the Finally log still runs.
                        If strReasult.IsRight = False Then Return False

                    Next
                Next

                'G5:G9
                For i As Integer = 5 To 9

                    ' G5:G9 lies right of the block and must be empty and General-formatted.
                    strReasult.AddResult(CStr(ws.Range("G" & i).NumberFormat) = "General")
                    strReasult.AddResult(CStr(ws.Range("G" & i).Formula) = "")

                    ' Only the left edge may carry a continuous line; every other edge and both
                    ' diagonals must have none.
                    strReasult.AddResult(CInt(ws.Range("G" & i).Borders(XlBordersIndex.xlDiagonalDown).LineStyle) = XlLineStyle.xlLineStyleNone _
                                         AndAlso CInt(ws.Range("G" & i).Borders(XlBordersIndex.xlDiagonalUp).LineStyle) = XlLineStyle.xlLineStyleNone _
                                         AndAlso CInt(ws.Range("G" & i).Borders(XlBordersIndex.xlEdgeBottom).LineStyle) = XlLineStyle.xlLineStyleNone _
                                         AndAlso CInt(ws.Range("G" & i).Borders(XlBordersIndex.xlEdgeLeft).LineStyle) = XlLineStyle.xlContinuous _
                                         AndAlso CInt(ws.Range("G" & i).Borders(XlBordersIndex.xlEdgeRight).LineStyle) = XlLineStyle.xlLineStyleNone _
                                         AndAlso CInt(ws.Range("G" & i).Borders(XlBordersIndex.xlEdgeTop).LineStyle) = XlLineStyle.xlLineStyleNone _
                                         AndAlso CInt(ws.Range("G" & i).Borders(XlBordersIndex.xlInsideHorizontal).LineStyle) = XlLineStyle.xlLineStyleNone _
                                         AndAlso CInt(ws.Range("G" & i).Borders(XlBordersIndex.xlInsideVertical).LineStyle) = XlLineStyle.xlLineStyleNone)

                Next

                'D-F 10

                For j As Integer = 0 To alpha.Length - 1
                    ' D10:F10 lies under the block; it gets the same emptiness checks, but only
                    ' the top edge may be continuous.
                    strReasult.AddResult(CStr(ws.Range(alpha(j) & 10).NumberFormat) = "General")
                    strReasult.AddResult(CStr(ws.Range(alpha(j) & 10).Formula) = "")

                    strReasult.AddResult(CInt(ws.Range(alpha(j) & 10).Borders(XlBordersIndex.xlDiagonalDown).LineStyle) = XlLineStyle.xlLineStyleNone _
                                         AndAlso CInt(ws.Range(alpha(j) & 10).Borders(XlBordersIndex.xlDiagonalUp).LineStyle) = XlLineStyle.xlLineStyleNone _
                                         AndAlso CInt(ws.Range(alpha(j) & 10).Borders(XlBordersIndex.xlEdgeBottom).LineStyle) = XlLineStyle.xlLineStyleNone _
                                         AndAlso CInt(ws.Range(alpha(j) & 10).Borders(XlBordersIndex.xlEdgeLeft).LineStyle) = XlLineStyle.xlLineStyleNone _
                                         AndAlso CInt(ws.Range(alpha(j) & 10).Borders(XlBordersIndex.xlEdgeRight).LineStyle) = XlLineStyle.xlLineStyleNone _
                                         AndAlso CInt(ws.Range(alpha(j) & 10).Borders(XlBordersIndex.xlEdgeTop).LineStyle) = XlLineStyle.xlContinuous _
                                         AndAlso CInt(ws.Range(alpha(j) & 10).Borders(XlBordersIndex.xlInsideHorizontal).LineStyle) = XlLineStyle.xlLineStyleNone _
                                         AndAlso CInt(ws.Range(alpha(j) & 10).Borders(XlBordersIndex.xlInsideVertical).LineStyle) = XlLineStyle.xlLineStyleNone)
                Next
            Else
                ' A missing sheet records a failure.
                strReasult.AddResult(False)
            End If

        Catch ex As Exception
            ' Any exception from the workbook calls ends marking with a failing result.
            logger.Warn("QE03")
            strReasult.AddResult(False)
            Return strReasult.IsRight
        Finally
            logger.Info("QE02")
        End Try
        Return strReasult.IsRight
    End Function

End Class
