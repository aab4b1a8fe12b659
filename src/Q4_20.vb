' Grades the "住宅ローン" sheet of the active workbook through Excel interop. It checks a grid of NPER
' formulas in C8:F10, then the format, contents and borders of G8:G10 and C11:F11. Each check is
' recorded through AddResult on one clsResult, and Mark returns that object's IsRight. The form of
' the formula found in C8 fixes the exact text that every grid cell must match. A missing sheet,
' an unrecognised C8 or any exception records False instead.
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' industry_061_36 のためのクラス
''' </summary>
Public Class Q4_20
    Inherits Q4Base

    ''' <summary>
    ''' Logger named after the declaring class. Mark writes QE01 on entry, QE02 just before
    ''' returning, and QE03 when it swallows an exception.
    ''' </summary>
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        ' Collects every check below; the final answer is read from it once at the end.
        Dim result As New clsResult
        Try
            logger.Info("QE01")

            ' The returned position is used directly as the Sheets index. A value of zero or below
            ' means the sheet is absent, and only a single False is recorded.
            Dim iSheetNumber As Integer = findSheetNumber("住宅ローン")
            If iSheetNumber > 0 Then
                Dim _ws As Excel._Worksheet = _Excel.App.ActiveWorkbook.Sheets(iSheetNumber)

                'Cセルの確認(データ)
                Dim bFlg As Boolean = False
                ' Spaces are stripped only from C8 here, so C8 may contain spaces. The per-cell
                ' comparison in the grid loop below uses each formula exactly as stored.
                Dim sAnswer As String = _ws.Range("C8").Formula.Replace(" ", "")
                ' The same C to F column list drives both the NPER grid loop and the row 11 format
                ' checks.
                Dim sColumn_array As String() = New String() {"C", "D", "E", "F"}
                ' Type 1 means the fourth NPER argument is written as 0, and type 2 means it is
                ' left empty. Any other C8 text leaves 0, so the grid and all formatting checks
                ' are skipped.
                Dim iAnswerType As Integer = 0    '0=エラー、1=セル内には「= NPER($C$3 / 12,C$7,$B8,0,$ C$4)」、2=セル内には「= NPER($C$3 / 12,C$7,$B8,,$ C$4)」の場合
                If sAnswer = "=NPER($C$3/12,C$7,$B8,0,$C$4)" Then
                    '「= NPER($C$3 / 12,C$7,$B8,0,$ C$4)」の場合
                    iAnswerType = 1
                ElseIf sAnswer = "=NPER($C$3/12,C$7,$B8,,$C$4)" Then
                    '「= NPER($C$3 / 12,C$7,$B8,,$ C$4)」の場合
                    iAnswerType = 2
                End If
                If iAnswerType <> 0 Then
                    '行8～行10データセルの確認
                    For i As Integer = 8 To 10
                        ' The expected text is rebuilt for each cell. Only the column in the C$7
                        ' reference and the row in the $B8 reference move. For example, row 9 in
                        ' column D with type 1 must read "=NPER($C$3/12,D$7,$B9,0,$C$4)".
                        For j As Integer = 0 To sColumn_array.Length - 1
                            '数式のセル
                            Dim sCell As String = _ws.Range(sColumn_array(j) & i.ToString).Formula
                            ' The two branches differ only in the fourth argument: type 1 needs
                            ' ",0,$C$4)" and type 2 needs ",,$C$4)".
                            If iAnswerType = 1 Then
                                '「= NPER($C$3 / 12,C$7,$B8,0,$ C$4)」の場合
                                If sCell = "=NPER($C$3/12," & sColumn_array(j) & "$7,$B" & i.ToString & ",0,$C$4)" Then
                                    bFlg = True
                                Else
                                    bFlg = False
                                    ' The first mismatching cell ends the column loop with bFlg
                                    ' False, so the rest of that row is not read.
                                    Exit For
                                End If
                            ElseIf iAnswerType = 2 Then
                                '「= NPER($C$3 / 12,C$7,$B8,,$ C$4)」
                                If sCell = "=NPER($C$3/12," & sColumn_array(j) & "$7,$B" & i.ToString & ",,$C$4)" Then
                                    bFlg = True
                                Else
                                    bFlg = False
                                    Exit For
                                End If
                            End If
                        Next
                        '戻り値の設定しク
                        If bFlg = False Then
                            ' A failing row records one False and ends the row loop, so later rows
                            ' are not examined. The G and row 11 checks still run afterwards. Each
                            ' fully matching row records one True, so the grid adds at most three
                            ' entries.
                            result.AddResult(False)
                            Exit For
                        End If
                        result.AddResult(True)
                    Next

                    'Gセルの確認(辞書書式)
                    For k As Integer = 8 To 10
                        '標準
                        result.AddResult(_ws.Range("G" & k.ToString).NumberFormat = "General")
                        '空白
                        result.AddResult(_ws.Range("G" & k.ToString).Formula = "")
                        '罫線
                        With _ws.Range("G" & k.ToString).Borders
                            ' Each G cell adds ten results: General format, an empty formula and
                            ' eight border checks. Only the left edge must be continuous; both
                            ' diagonals, the other three edges and the inside borders must have no
                            ' line.
                            result.AddResult(.Item(Excel.XlBordersIndex.xlDiagonalDown).LineStyle = Excel.XlLineStyle.xlLineStyleNone)
                            result.AddResult(.Item(Excel.XlBordersIndex.xlDiagonalUp).LineStyle = Excel.XlLineStyle.xlLineStyleNone)
                            result.AddResult(.Item(Excel.XlBordersIndex.xlEdgeBottom).LineStyle = Excel.XlLineStyle.xlLineStyleNone)
                            result.AddResult(.Item(Excel.XlBordersIndex.xlEdgeLeft).LineStyle = Excel.XlLineStyle.xlContinuous)
                            result.AddResult(.Item(Excel.XlBordersIndex.xlEdgeRight).LineStyle = Excel.XlLineStyle.xlLineStyleNone)
                            result.AddResult(.Item(Excel.XlBordersIndex.xlEdgeTop).LineStyle = Excel.XlLineStyle.xlLineStyleNone)
                            result.AddResult(.Item(Excel.XlBordersIndex.xlInsideHorizontal).LineStyle = Excel.XlLineStyle.xlLineStyleNone)
                            result.AddResult(.Item(Excel.XlBordersIndex.xlInsideVertical).LineStyle = Excel.XlLineStyle.xlLineStyleNone)
                        End With
                    Next


                    '行11データセルの確認(辞書書式)
                    For m As Integer = 0 To sColumn_array.Length - 1
                        '表示形式       標準
                        result.AddResult(CStr(_ws.Range(sColumn_array(m) & "11").NumberFormat) = "General")
                        '値             空白
                        result.AddResult(CStr(_ws.Range(sColumn_array(m) & "11").Formula) = "")
                        '罫線
                        result.AddResult(CInt(_ws.Range(sColumn_array(m) & "11").Borders(Excel.XlBordersIndex.xlDiagonalDown).LineStyle) = Excel.XlLineStyle.xlLineStyleNone AndAlso
                                         CInt(_ws.Range(sColumn_array(m) & "11").Borders(Excel.XlBordersIndex.xlDiagonalUp).LineStyle) = Excel.XlLineStyle.xlLineStyleNone AndAlso
                                         CInt(_ws.Range(sColumn_array(m) & "11").Borders(Excel.XlBordersIndex.xlEdgeBottom).LineStyle) = Excel.XlLineStyle.xlLineStyleNone AndAlso
                                         CInt(_ws.Range(sColumn_array(m) & "11").Borders(Excel.XlBordersIndex.xlEdgeLeft).LineStyle) = Excel.XlLineStyle.xlLineStyleNone AndAlso
                                         CInt(_ws.Range(sColumn_array(m) & "11").Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle) = Excel.XlLineStyle.xlLineStyleNone AndAlso
                                         CInt(_ws.Range(sColumn_array(m) & "11").Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle) = Excel.XlLineStyle.xlContinuous AndAlso
                                         CInt(_ws.Range(sColumn_array(m) & "11").Borders(Excel.XlBordersIndex.xlInsideHorizontal).LineStyle) = Excel.XlLineStyle.xlLineStyleNone AndAlso
                                         CInt(_ws.Range(sColumn_array(m) & "11").Borders(Excel.XlBordersIndex.xlInsideVertical).LineStyle) = Excel.XlLineStyle.xlLineStyleNone)
                    Next
                Else
                    ' Reached only when C8 matches neither accepted form. This single False stands
                    ' in for the whole grid, and none of the G or row 11 checks are recorded.
                    result.AddResult(False)
                End If
            Else
                result.AddResult(False)
            End If
        Catch ex As Exception
            ' Any interop failure, such as a cell property that cannot be read, records False. The
            ' method still logs QE02 and returns IsRight.
            result.AddResult(False)
            logger.Warn("QE03")
        End Try

        logger.Info("QE02")
        ' IsRight is evaluated over every entry added in whichever branches ran above.
        Return result.IsRight
    End Function

End Class
