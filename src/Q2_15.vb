' Grades a worksheet named 留学費用 by checking a 4×4 grid of NPER formulas in C9:F12, and it also
' checks that the cells to the right and below the grid are left blank. The formula in C9 decides
' which of three accepted spellings the student used. That spelling is then required in every cell
' of the grid, so mixed spellings fail. Formula mismatches end the method at the first failure.
' The checks on the empty cells in column G and row 13 are all added to result before it returns
' result.IsRight.
Imports Microsoft.Office.Interop

Public Class Q2_15
    Inherits Q2Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        ' These are the grid columns; each must reference its own row-8 cell, for example D$8 for
        ' column D.
        Dim cells() As String = {"C", "D", "E", "F"}

        Try
            logger.Info("QE01")

            Dim iSheetNumber As Integer = Me.findSheetNumber("留学費用")
            If (0 < iSheetNumber) Then

                Dim wb As Excel.Workbook
                wb = _Excel.App.ActiveWorkbook

                Dim ws As Excel._Worksheet
                ws = wb.Sheets.Item(iSheetNumber)

                ' カテゴリ判定
                Dim kind As Integer = 0

                Dim uField As String
                ' C9 alone selects the variant, and spaces are removed first so spacing cannot
                ' change the choice.
                uField = ws.Range("C9").Formula
                uField = Replace(uField, " ", "")

                ' The three kinds differ only in the fourth argument: omitted entirely, left empty
                ' between two commas, or given as 0. All three keep $C$4 as the last argument.
                If (uField = "=NPER($C$3/12,C$8,$B9,$C$4)") Then
                    kind = 1
                ElseIf (uField = "=NPER($C$3/12,C$8,$B9,,$C$4)") Then
                    kind = 2
                ElseIf (uField = "=NPER($C$3/12,C$8,$B9,0,$C$4)") Then
                    kind = 3
                End If

                If kind Then

                    ' Each cell's expected text is built from its column and row; for kind 2, D11
                    ' must read =NPER($C$3/12,D$8,$B11,,$C$4).
                    For r As Integer = 9 To 12
                        For c As Integer = 0 To cells.Length - 1
                            ' CStr converts the Object that Formula returns, so .Replace can be
                            ' called on it directly.
                            uField = CStr(ws.Range(cells(c) & r).Formula).Replace(" ", "")
                            Select Case kind
                                Case 1
                                    result.AddResult(clsExcelQuest.CompFormula(uField, "=NPER($C$3/12," & cells(c) & "$8,$B" & r & ",$C$4)"))
                                Case 2
                                    result.AddResult(clsExcelQuest.CompFormula(uField, "=NPER($C$3/12," & cells(c) & "$8,$B" & r & ",,$C$4)"))
                                Case 3
                                    result.AddResult(clsExcelQuest.CompFormula(uField, "=NPER($C$3/12," & cells(c) & "$8,$B" & r & ",0,$C$4)"))
                            End Select
                            ' The method returns False at the first mismatched cell, so the checks
                            ' on the blank cells below it are skipped.
                            If (result.IsRight = False) Then
                                Return False
                            End If
                        Next
                    Next

                    ' Cells G9:G12 must be empty and in General format, with a continuous left
                    ' edge and no other border line.
                    For r As Integer = 9 To 12
                        result.AddResult(ws.Range("G" & r).NumberFormat = "General")
                        result.AddResult(ws.Range("G" & r).Formula = "")
                        result.AddResult(ws.Range("G" & r).Borders(Excel.XlBordersIndex.xlDiagonalDown).LineStyle = Excel.XlLineStyle.xlLineStyleNone _
                            AndAlso ws.Range("G" & r).Borders(Excel.XlBordersIndex.xlDiagonalUp).LineStyle = Excel.XlLineStyle.xlLineStyleNone _
                            AndAlso ws.Range("G" & r).Borders(Excel.XlBordersIndex.xlEdgeBottom).LineStyle = Excel.XlLineStyle.xlLineStyleNone _
                            AndAlso ws.Range("G" & r).Borders(Excel.XlBordersIndex.xlEdgeLeft).LineStyle = Excel.XlLineStyle.xlContinuous _
                            AndAlso ws.Range("G" & r).Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle = Excel.XlLineStyle.xlLineStyleNone _
                            AndAlso ws.Range("G" & r).Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle = Excel.XlLineStyle.xlLineStyleNone _
                            AndAlso ws.Range("G" & r).Borders(Excel.XlBordersIndex.xlInsideHorizontal).LineStyle = Excel.XlLineStyle.xlLineStyleNone _
                            AndAlso ws.Range("G" & r).Borders(Excel.XlBordersIndex.xlInsideVertical).LineStyle = Excel.XlLineStyle.xlLineStyleNone)
                    Next

                    ' Cells C13:F13 get the same emptiness and format checks, but their only
                    ' allowed line is a continuous top edge.
                    For c As Integer = 0 To cells.Length - 1
                        result.AddResult(ws.Range(cells(c) & "13").NumberFormat = "General")
                        result.AddResult(ws.Range(cells(c) & "13").Formula = "")
                        result.AddResult(ws.Range(cells(c) & "13").Borders(Excel.XlBordersIndex.xlDiagonalDown).LineStyle = Excel.XlLineStyle.xlLineStyleNone _
                            AndAlso ws.Range(cells(c) & "13").Borders(Excel.XlBordersIndex.xlDiagonalUp).LineStyle = Excel.XlLineStyle.xlLineStyleNone _
                            AndAlso ws.Range(cells(c) & "13").Borders(Excel.XlBordersIndex.xlEdgeBottom).LineStyle = Excel.XlLineStyle.xlLineStyleNone _
                            AndAlso ws.Range(cells(c) & "13").Borders(Excel.XlBordersIndex.xlEdgeLeft).LineStyle = Excel.XlLineStyle.xlLineStyleNone _
                            AndAlso ws.Range(cells(c) & "13").Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle = Excel.XlLineStyle.xlLineStyleNone _
                            AndAlso ws.Range(cells(c) & "13").Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle = Excel.XlLineStyle.xlContinuous _
                            AndAlso ws.Range(cells(c) & "13").Borders(Excel.XlBordersIndex.xlInsideHorizontal).LineStyle = Excel.XlLineStyle.xlLineStyleNone _
                            AndAlso ws.Range(cells(c) & "13").Borders(Excel.XlBordersIndex.xlInsideVertical).LineStyle = Excel.XlLineStyle.xlLineStyleNone)
                    Next

                Else
                    ' A C9 formula that matches none of the three spellings fails the whole
                    ' question without examining the grid.
                    result.AddResult(False)
                End If
            End If

        Catch ex As Exception
            ' If any Excel call throws, False is added and QE03 is logged, and the method then
            ' returns result.IsRight.
            result.AddResult(False)
            logger.Warn("QE03")

        End Try
        logger.Info("QE02")

        Return result.IsRight
    End Function

End Class
