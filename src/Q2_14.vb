' Grades a worksheet named 留学希望者 through Excel interop. It checks that column J of rows 4 to 48
' holds a per-row grading formula and that column K beside it is left empty and unformatted. Cell
' J4 is tested first, as an exact match after removing spaces, and only then is the whole range
' checked. Each check is added to a clsResult. The row loop stops at the first row where
' result.IsRight turns False, and row 49 is checked last.
Imports Microsoft.Office.Interop

Public Class Q2_14
    Inherits Q2Base
    ''' <summary>
    ''' The logger is keyed on the declaring type, so its QE01/QE02/QE03 messages carry this class's
    ''' name.
    ''' </summary>
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        ' These are the columns checked in row 49, the row below the data; J and K get different
        ' top-border rules there.
        Dim cells() As String = {"J", "K"}

        Try
            logger.Info("QE01")

            ' If no sheet with this name is found, nothing is added to result, and the method
            ' returns whatever result.IsRight reports with no entries.
            Dim iSheetNumber As Integer = Me.findSheetNumber("留学希望者")
            If (0 < iSheetNumber) Then

                Dim wb As Excel.Workbook
                wb = _Excel.App.ActiveWorkbook

                Dim ws As Excel._Worksheet
                ws = wb.Sheets.Item(iSheetNumber)

                ' カテゴリ判定
                Dim kind As Integer = 0

                Dim uField As String
                ' Spaces are stripped before comparing, so a formula typed with spaces after
                ' commas still passes this exact-text test.
                uField = ws.Range("J4").Formula
                uField = Replace(uField, " ", "")

                ' Only this one spelling sets kind; any other J4 formula leaves kind at 0, and the
                ' method adds a single False.
                If (uField = "=LET(成績,AVERAGE(H4:I4),IFS(成績>250,""A"",成績>200,""B"",成績>150,""C"",TRUE,""D""))") Then
                    kind = 1
                End If

                ' kind is an Integer used as a condition, so any nonzero value counts as True.
                If kind Then

                    ' The expected text is rebuilt for each row; for example, at r = 7 it must
                    ' equal
                    ' =LET(成績,AVERAGE(H7:I7),IFS(成績>250,"A",成績>200,"B",成績>150,"C",TRUE,"D")).
                    For r As Integer = 4 To 48
                        uField = ws.Range("J" & r).Formula
                        uField = Replace(uField, " ", "")
                        result.AddResult(clsExcelQuest.CompFormula(uField, "=LET(成績,AVERAGE(H" & r & ":I" & r & "),IFS(成績>250,""A"",成績>200,""B"",成績>150,""C"",TRUE,""D""))"))
                        ' Column K must stay empty, with no formula and the General number format.
                        result.AddResult(ws.Range("K" & r).NumberFormat = "General")
                        result.AddResult(ws.Range("K" & r).Formula = "")
                        ' All eight border checks fold into one entry: K needs a continuous left
                        ' edge and no other line.
                        result.AddResult(ws.Range("K" & r).Borders(Excel.XlBordersIndex.xlDiagonalDown).LineStyle = Excel.XlLineStyle.xlLineStyleNone _
                            AndAlso ws.Range("K" & r).Borders(Excel.XlBordersIndex.xlDiagonalUp).LineStyle = Excel.XlLineStyle.xlLineStyleNone _
                            AndAlso ws.Range("K" & r).Borders(Excel.XlBordersIndex.xlEdgeBottom).LineStyle = Excel.XlLineStyle.xlLineStyleNone _
                            AndAlso ws.Range("K" & r).Borders(Excel.XlBordersIndex.xlEdgeLeft).LineStyle = Excel.XlLineStyle.xlContinuous _
                            AndAlso ws.Range("K" & r).Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle = Excel.XlLineStyle.xlLineStyleNone _
                            AndAlso ws.Range("K" & r).Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle = Excel.XlLineStyle.xlLineStyleNone _
                            AndAlso ws.Range("K" & r).Borders(Excel.XlBordersIndex.xlInsideHorizontal).LineStyle = Excel.XlLineStyle.xlLineStyleNone _
                            AndAlso ws.Range("K" & r).Borders(Excel.XlBordersIndex.xlInsideVertical).LineStyle = Excel.XlLineStyle.xlLineStyleNone)
                        ' The method returns False at the first failing row, so the rest of the
                        ' rows and row 49 are not examined.
                        If (result.IsRight = False) Then
                            Return False
                        End If
                    Next

                    For c As Integer = 0 To cells.Length - 1
                        result.AddResult(ws.Range(cells(c) & "49").NumberFormat = "General")
                        result.AddResult(ws.Range(cells(c) & "49").Formula = "")
                        result.AddResult(ws.Range(cells(c) & "49").Borders(Excel.XlBordersIndex.xlDiagonalDown).LineStyle = Excel.XlLineStyle.xlLineStyleNone)
                        result.AddResult(ws.Range(cells(c) & "49").Borders(Excel.XlBordersIndex.xlDiagonalUp).LineStyle = Excel.XlLineStyle.xlLineStyleNone)
                        result.AddResult(ws.Range(cells(c) & "49").Borders(Excel.XlBordersIndex.xlEdgeBottom).LineStyle = Excel.XlLineStyle.xlLineStyleNone)
                        result.AddResult(ws.Range(cells(c) & "49").Borders(Excel.XlBordersIndex.xlEdgeLeft).LineStyle = Excel.XlLineStyle.xlLineStyleNone)
                        result.AddResult(ws.Range(cells(c) & "49").Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle = Excel.XlLineStyle.xlLineStyleNone)
                        ' In row 49, J must carry a continuous top line and K must not; every
                        ' other border on both cells must be absent.
                        If (cells(c) = "J") Then
                            result.AddResult(ws.Range(cells(c) & "49").Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle = Excel.XlLineStyle.xlContinuous)
                        Else
                            result.AddResult(ws.Range(cells(c) & "49").Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle = Excel.XlLineStyle.xlLineStyleNone)
                        End If
                        result.AddResult(ws.Range(cells(c) & "49").Borders(Excel.XlBordersIndex.xlInsideHorizontal).LineStyle = Excel.XlLineStyle.xlLineStyleNone)
                        result.AddResult(ws.Range(cells(c) & "49").Borders(Excel.XlBordersIndex.xlInsideVertical).LineStyle = Excel.XlLineStyle.xlLineStyleNone)
                    Next

                Else
                    result.AddResult(False)
                End If
            End If

        Catch ex As Exception
            ' Any interop failure, such as a cell read that throws, adds False and logs QE03, so
            ' the method returns what result.IsRight then reports.
            result.AddResult(False)
            logger.Warn("QE03")

        End Try
        logger.Info("QE02")

        Return result.IsRight
    End Function

End Class
