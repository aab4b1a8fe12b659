' Grades the "利用回数" sheet. Each cell of C6:E10 must hold a three-condition COUNTIFS formula
' matching one of the accepted spellings. After that, F6:F10 and C12:E12 must be empty with
' General format. The first cell without a match records a single False and ends grading at once.
' The row 12 checks run only if nothing has failed before them.
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' superior_053_15 のためのクラス
''' </summary>
Public Class Q4_23
    Inherits Q4Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Try
            logger.Info("QE01")

            Dim iSheetNumber As Integer = findSheetNumber("利用回数")
            If iSheetNumber > 0 Then
                Dim _ws As Excel._Worksheet = _Excel.App.ActiveWorkbook.Sheets(iSheetNumber)

                'Cセルの確認(データ)
                Dim bFlg As Boolean = False

                ' The same C to E column list is reused for the row 12 checks.
                Dim arrColumn As String() = New String() {"C", "D", "E"}
                For i As Integer = 6 To 10
                    For k As Integer = 0 To arrColumn.Length - 1
                        Dim sCell As String = _ws.Range(arrColumn(k) & i.ToString).Formula
                        ' Each reference may be written with or without the "利用回数!" sheet prefix.
                        ' arrStr2 and arrStr3 supply that choice for the two date conditions
                        ' independently.
                        Dim arrStr1 As String() = {"車種,$B", "車種,利用回数!$B"}
                        Dim arrStr2 As String() = {"利用年月日,", "利用年月日,利用回数!"}
                        Dim arrStr3 As String() = {"利用年月日,", "利用年月日,利用回数!"}
                        For m As Integer = 0 To arrStr1.Length - 1
                            For n As Integer = 0 To arrStr2.Length - 1
                                For p As Integer = 0 To arrStr3.Length - 1
                                    ' The six alternatives are the six orders of the three
                                    ' criteria pairs, tried for each of 2×2×2 prefix combinations,
                                    ' giving 48 strings per cell. For example, D7 accepts
                                    ' "=COUNTIFS(車種,$B7,利用年月日,D$4,利用年月日,D$5)". The comparison is
                                    ' exact, so added spaces fail.
                                    If sCell = "=COUNTIFS(" & arrStr1(m) & i.ToString & "," & arrStr2(n) & arrColumn(k) & "$4," & arrStr3(p) & arrColumn(k) & "$5)" _
                                    OrElse sCell = "=COUNTIFS(" & arrStr1(m) & i.ToString & "," & arrStr2(n) & arrColumn(k) & "$5," & arrStr3(p) & arrColumn(k) & "$4)" _
                                    OrElse sCell = "=COUNTIFS(" & arrStr2(n) & arrColumn(k) & "$5," & arrStr1(m) & i.ToString & "," & arrStr3(p) & arrColumn(k) & "$4)" _
                                    OrElse sCell = "=COUNTIFS(" & arrStr2(n) & arrColumn(k) & "$5," & arrStr3(p) & arrColumn(k) & "$4," & arrStr1(m) & i.ToString & ")" _
                                    OrElse sCell = "=COUNTIFS(" & arrStr2(n) & arrColumn(k) & "$4," & arrStr1(m) & i.ToString & "," & arrStr3(p) & arrColumn(k) & "$5)" _
                                    OrElse sCell = "=COUNTIFS(" & arrStr2(n) & arrColumn(k) & "$4," & arrStr3(p) & arrColumn(k) & "$5," & arrStr1(m) & i.ToString & ")" _
                                    Then
                                        bFlg = True
                                        Exit For
                                    Else
                                        ' bFlg is reset on each miss and the loops exit on the
                                        ' first hit. After the loops finish, it therefore tells
                                        ' whether any variant matched.
                                        bFlg = False
                                    End If
                                Next
                                If bFlg = True Then
                                    Exit For
                                End If
                            Next
                            If bFlg = True Then
                                Exit For
                            End If
                        Next
                        ' A cell with no matching variant ends the column loop here and then the
                        ' row loop below.
                        If bFlg = False Then
                            Exit For
                        End If
                    Next
                    If bFlg = False Then
                        Exit For
                    End If
                Next
                If bFlg = False Then
                    ' Only a failure is recorded; a fully correct grid adds no entry. Exit Try
                    ' jumps past End Try, so QE02 is still logged and IsRight returned.
                    result.AddResult(bFlg)
                    Exit Try
                End If

                'Fセルの確認(辞書書式)
                '標準
                '空白
                For i As Integer = 6 To 10
                    ' Each of F6:F10 adds two results, one for General format and one for an empty
                    ' formula.
                    result.AddResult(_ws.Range("F" & i.ToString).NumberFormat = "General")
                    result.AddResult(_ws.Range("F" & i.ToString).Formula = "")
                Next

                'C12,D12,E12セルの確認(辞書書式)
                If result.IsRight = False Then Exit Try
                ' Reached only while IsRight still holds after the F checks. Each of C12, D12 and
                ' E12 then adds a format result and an emptiness result.
                For i As Integer = 0 To arrColumn.Length - 1
                    '標準
                    result.AddResult(_ws.Range(arrColumn(i) & "12").NumberFormat = "General")

                    '空白
                    result.AddResult(_ws.Range(arrColumn(i) & "12").Formula = "")
                Next

            Else
                result.AddResult(False)
            End If
        Catch ex As Exception
            ' Any interop failure records False after the log entry.
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")
        Return result.IsRight
    End Function

End Class
