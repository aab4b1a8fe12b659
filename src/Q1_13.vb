' Grades a table of PMT formulas on the sheet named "ローンプラン". C9's formula, with spaces stripped,
' must equal one of seven accepted spellings that differ only in how the optional trailing
' arguments are written. The spelling found there fixes the expected text for every cell of
' C9:F12, each with its own row and column references. G9:G12 and C13:F13 must then be empty,
' General-formatted and carry a single continuous edge. Each check goes into a clsResult whose
' IsRight is returned.
Imports log4net
Imports Microsoft.Office.Interop.Excel

Public Class Q1_13
    Inherits MOS365.Q1Base
    Private logger As ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Protected Overrides Function Mark() As Boolean
        Dim strReasult As New clsResult
        Try
            logger.Info("QE01")
            Dim intSheetNo As Integer = findSheetNumber("ローンプラン")
            If intSheetNo > 0 Then
                Dim ws As Worksheet = _Excel.App.ActiveWorkbook.Sheets(intSheetNo)
                ' Columns of the table, paired with rows 9 to 12 below to address each of its
                ' sixteen cells.
                Dim alpha() As String = {"C", "D", "E", "F"}

                Dim patternType As Integer = 0
                Dim formula As String = ws.Range("C9").Formula
                ' Only space characters are removed, so "=PMT( $C$3/12, $B9, C$8)" matches pattern
                ' 1, while other whitespace such as line breaks still causes a mismatch.
                formula = Replace(formula, " ", "")

                ' $B9 locks column B so each cell takes nper from column B of its own row, and C$8
                ' locks row 8 so each cell takes pv from row 8 of its own column. Patterns 2 to 7
                ' add the optional arguments as 0 or left empty.
                If formula = "=PMT($C$3/12,$B9,C$8)" Then
                    patternType = 1
                ElseIf formula = "=PMT($C$3/12,$B9,C$8,0,0)" Then
                    patternType = 2
                ElseIf formula = "=PMT($C$3/12,$B9,C$8,,)" Then
                    patternType = 3
                ElseIf formula = "=PMT($C$3/12,$B9,C$8,0,)" Then
                    patternType = 4
                ElseIf formula = "=PMT($C$3/12,$B9,C$8,,0)" Then
                    patternType = 5

                ElseIf formula = "=PMT($C$3/12,$B9,C$8,0)" Then
                    patternType = 6
                ElseIf formula = "=PMT($C$3/12,$B9,C$8,)" Then
                    patternType = 7
                End If

                ' No accepted spelling in C9 fails the task immediately, before the loops run; the
                ' Finally still writes the closing log.
                If patternType = 0 Then
                    strReasult.AddResult(False)
                    Return strReasult.IsRight
                End If

                For i As Integer = 9 To 12
                    For j As Integer = 0 To alpha.Length - 1
                        formula = ws.Range(alpha(j) & i).Formula
                        formula = Replace(formula, " ", "")

                        ' Example: with pattern 2, cell E11 (i = 11, j = 2) must read exactly
                        ' "=PMT($C$3/12,$B11,E$8,0,0)", so mixing spellings across cells fails
                        ' even though each spelling alone is accepted.
                        Select Case patternType
                            Case 1
                                strReasult.AddResult(formula = "=PMT($C$3/12,$B" & i & "," & alpha(j) & "$8)")
                            Case 2
                                strReasult.AddResult(formula = "=PMT($C$3/12,$B" & i & "," & alpha(j) & "$8,0,0)")
                            Case 3
                                strReasult.AddResult(formula = "=PMT($C$3/12,$B" & i & "," & alpha(j) & "$8,,)")
                            Case 4
                                strReasult.AddResult(formula = "=PMT($C$3/12,$B" & i & "," & alpha(j) & "$8,0,)")
                            Case 5
                                strReasult.AddResult(formula = "=PMT($C$3/12,$B" & i & "," & alpha(j) & "$8,,0)")
                            Case 6
                                strReasult.AddResult(formula = "=PMT($C$3/12,$B" & i & "," & alpha(j) & "$8,0)")
                            Case 7
                                strReasult.AddResult(formula = "=PMT($C$3/12,$B" & i & "," & alpha(j) & "$8,)")
                        End Select

                        ' Stops at the first mismatching cell instead of checking the rest; being
                        ' inside the Try, the Finally log still runs.
                        If strReasult.IsRight = False Then Return False

                    Next
                Next

                'G9:G12
                For i As Integer = 9 To 12

                    ' G9:G12 is the column right of the table; each cell must hold no formula or
                    ' value and keep the General number format.
                    strReasult.AddResult(CStr(ws.Range("G" & i).NumberFormat) = "General")
                    strReasult.AddResult(CStr(ws.Range("G" & i).Formula) = "")

                    ' Of the eight border indexes read, only the left edge may be continuous; a
                    ' diagonal, any other edge, or another left style fails the cell.
                    strReasult.AddResult(CInt(ws.Range("G" & i).Borders(XlBordersIndex.xlDiagonalDown).LineStyle) = XlLineStyle.xlLineStyleNone _
                                         AndAlso CInt(ws.Range("G" & i).Borders(XlBordersIndex.xlDiagonalUp).LineStyle) = XlLineStyle.xlLineStyleNone _
                                         AndAlso CInt(ws.Range("G" & i).Borders(XlBordersIndex.xlEdgeBottom).LineStyle) = XlLineStyle.xlLineStyleNone _
                                         AndAlso CInt(ws.Range("G" & i).Borders(XlBordersIndex.xlEdgeLeft).LineStyle) = XlLineStyle.xlContinuous _
                                         AndAlso CInt(ws.Range("G" & i).Borders(XlBordersIndex.xlEdgeRight).LineStyle) = XlLineStyle.xlLineStyleNone _
                                         AndAlso CInt(ws.Range("G" & i).Borders(XlBordersIndex.xlEdgeTop).LineStyle) = XlLineStyle.xlLineStyleNone _
                                         AndAlso CInt(ws.Range("G" & i).Borders(XlBordersIndex.xlInsideHorizontal).LineStyle) = XlLineStyle.xlLineStyleNone _
                                         AndAlso CInt(ws.Range("G" & i).Borders(XlBordersIndex.xlInsideVertical).LineStyle) = XlLineStyle.xlLineStyleNone)

                Next

                'C-F 13

                For j As Integer = 0 To alpha.Length - 1
                    ' C13:F13 is the row under the table, checked the same way but requiring a
                    ' continuous top edge instead of a left one.
                    strReasult.AddResult(CStr(ws.Range(alpha(j) & 13).NumberFormat) = "General")
                    strReasult.AddResult(CStr(ws.Range(alpha(j) & 13).Formula) = "")

                    strReasult.AddResult(CInt(ws.Range(alpha(j) & 13).Borders(XlBordersIndex.xlDiagonalDown).LineStyle) = XlLineStyle.xlLineStyleNone _
                                         AndAlso CInt(ws.Range(alpha(j) & 13).Borders(XlBordersIndex.xlDiagonalUp).LineStyle) = XlLineStyle.xlLineStyleNone _
                                         AndAlso CInt(ws.Range(alpha(j) & 13).Borders(XlBordersIndex.xlEdgeBottom).LineStyle) = XlLineStyle.xlLineStyleNone _
                                         AndAlso CInt(ws.Range(alpha(j) & 13).Borders(XlBordersIndex.xlEdgeLeft).LineStyle) = XlLineStyle.xlLineStyleNone _
                                         AndAlso CInt(ws.Range(alpha(j) & 13).Borders(XlBordersIndex.xlEdgeRight).LineStyle) = XlLineStyle.xlLineStyleNone _
                                         AndAlso CInt(ws.Range(alpha(j) & 13).Borders(XlBordersIndex.xlEdgeTop).LineStyle) = XlLineStyle.xlContinuous _
                                         AndAlso CInt(ws.Range(alpha(j) & 13).Borders(XlBordersIndex.xlInsideHorizontal).LineStyle) = XlLineStyle.xlLineStyleNone _
                                         AndAlso CInt(ws.Range(alpha(j) & 13).Borders(XlBordersIndex.xlInsideVertical).LineStyle) = XlLineStyle.xlLineStyleNone)

                Next
            End If

        Catch ex As Exception
            ' Any error from the workbook calls or casts ends marking with a failing result.
            logger.Warn("QE03")
            strReasult.AddResult(False)
            Return strReasult.IsRight
        Finally
            logger.Info("QE02")
        End Try
        ' Also reached when the sheet lookup returns 0 or less, in which case no check has been
        ' added.
        Return strReasult.IsRight
    End Function

End Class
