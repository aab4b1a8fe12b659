Imports log4net

Public Class Q4_18 : Inherits Q4Base
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    ''' <summary>
    ''' Grades the 新着物件 sheet. I4 must hold one of two accepted SORTBY formulas, written either with
    ''' the table name or with literal ranges, each sorting on two keys that are both descending
    ''' (-1). Every other cell in H4:O58 must be empty.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim _Result As New clsResult()
        Dim _SheetNumber As Integer


        Try
            logger.Info("QE01")

            ''シート数'シートインデックス取得
            _SheetNumber = findSheetNumber("新着物件")
            ' フラグ確認
            If _SheetNumber > 0 Then
                Dim _Sheet404 As Microsoft.Office.Interop.Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets(_SheetNumber)
                ' B4:G58 is 6 columns by 55 rows, so a sort entered in I4 fills I4:N58. The scan
                ' also covers columns H and O on either side.
                Dim _Column As String() = {"H", "I", "J", "K", "L", "M", "N", "O"}
                Dim _answerFormula As String
                Dim cellFormula As String

                '数式
                _answerFormula = CStr(_Sheet404.Range("I4").Formula).Replace(" ", "")
                '正解

                If _answerFormula = "=SORTBY(新着物件,価格,-1,専有面積,-1)" OrElse _answerFormula = "=SORTBY(B4:G58,E4:E58,-1,F4:F58,-1)" Then

                    ' Scans H4:O58. I4 must repeat the accepted formula, and every other cell must
                    ' have an empty Formula.
                    For a1 = 4 To 58
                        For a2 = 0 To _Column.Length - 1
                            ' Spaces are removed here just as they were for I4. The address is
                            ' built from the letter and the row, e.g. "K" & 12 gives "K12".
                            cellFormula = CStr(_Sheet404.Range(_Column(a2) & a1).Formula).Replace(" ", "")


                            If (_Column(a2) & a1).Equals("I4") Then
                                _Result.AddResult(cellFormula = _answerFormula)
                            Else
                                _Result.AddResult(cellFormula = "")
                            End If
                            ' Returns at the first mismatch, so the QE02 log line is skipped on
                            ' that path.
                            If Not _Result.IsRight Then
                                Return False
                            End If
                        Next
                    Next
                Else
                    ' A formula in I4 that matches neither accepted text fails at once, and the
                    ' other cells are not scanned.
                    _Result.AddResult(False)
                End If
            Else
                _Result.AddResult(False)
            End If

        Catch ex As Exception
            ' Any exception from the Excel reads is recorded as a failure, and control then
            ' reaches the QE02 line.
            logger.Warn("QE03")
            _Result.AddResult(False)
        End Try

        logger.Info("QE02")
        Return _Result.IsRight

    End Function

End Class
