Imports log4net

''' <summary>
''' Grades the outline on 問い合わせ: automatic styles off, summary columns on the right, and fixed group
''' levels for listed rows and columns.
''' </summary>
Public Class Q4_19 : Inherits Q4Base
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    ''' <summary>
    ''' Adds one result per check and never returns early, so all 37 checks run: two outline
    ''' settings, 17 column levels (3 + 2 + 12) and 18 row levels (4 + 3 + 11).
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim _Result As New clsResult()
        Dim _SheetNumber As Integer
        Dim _Cells As String()
        Dim _columns As String()
        Dim _row As Integer()

        Try
            logger.Info("QE01")

            '' ''シート数'シートインデックス取得
            _SheetNumber = findSheetNumber("問い合わせ")
            '1　フラグ確認
            If _SheetNumber > 0 Then

                Dim _Sheet405 As Microsoft.Office.Interop.Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets(_SheetNumber)
                '2　正しく設定されているか。
                '2　[アウトラインの設定]-[自動スタイル]設定がNo
                _Result.AddResult(_Sheet405.Outline.AutomaticStyles = False)
                '3　[”詳細”の方向]にて基点が右になっているか。
                _Result.AddResult(_Sheet405.Outline.SummaryColumn = Microsoft.Office.Interop.Excel.XlSummaryColumn.xlSummaryOnRight)

                '4-6の配列セット
                _Cells = New String(2) {"A", "B", "Q"}
                _columns = New String(1) {"I", "P"}
                ' Columns A, B, Q and rows 1 to 3 and 18 must be ungrouped (level 1).
                _row = New Integer(3) {1, 2, 3, 18}
                ' Taken with _Cells and _columns, these lists give every column from A to Q
                ' exactly one expected level.
                Dim _cols = New String(11) {"C", "D", "E", "F", "G", "H", "J", "K", "L", "M", "N", "O"}
                ' Rows 8, 12 and 17 must be at level 2, each closing a run of level-3 rows (4–7,
                ' 9–11, 13–16). With _row and _row3, every row from 1 to 18 appears exactly once.
                Dim _row1 = New Integer(2) {8, 12, 17}
                Dim _row3 = New Integer(10) {4, 5, 6, 7, 9, 10, 11, 13, 14, 15, 16}
                '4操作

                For i = 0 To _Cells.Length - 1
                    Dim _Range As Microsoft.Office.Interop.Excel.Range = _Sheet405.Columns(_Cells(i))
                    ' Columns after Q and rows after 18 are not checked.
                    _Result.AddResult(CInt(_Range.OutlineLevel) = 1.0)
                Next

                For a1 = 0 To _columns.Length - 1
                    Dim _Range As Microsoft.Office.Interop.Excel.Range = _Sheet405.Columns(_columns(a1))
                    _Result.AddResult(CInt(_Range.OutlineLevel) = 2.0)
                Next
                For a1 = 0 To _cols.Length - 1
                    Dim _Range As Microsoft.Office.Interop.Excel.Range = _Sheet405.Columns(_cols(a1))
                    _Result.AddResult(CInt(_Range.OutlineLevel) = 3.0)
                Next
                For a1 = 0 To _row.Length - 1
                    ' An Integer index into Rows selects that whole worksheet row, e.g. Rows(8) is
                    ' row 8.
                    Dim _Range As Microsoft.Office.Interop.Excel.Range = _Sheet405.Rows(_row(a1))
                    _Result.AddResult(CInt(_Range.OutlineLevel) = 1.0)
                Next
                For a1 = 0 To _row1.Length - 1
                    Dim _Range As Microsoft.Office.Interop.Excel.Range = _Sheet405.Rows(_row1(a1))
                    _Result.AddResult(CInt(_Range.OutlineLevel) = 2.0)
                Next
                For a1 = 0 To _row3.Length - 1
                    Dim _Range As Microsoft.Office.Interop.Excel.Range = _Sheet405.Rows(_row3(a1))
                    _Result.AddResult(CInt(_Range.OutlineLevel) = 3.0)
                Next

            Else
                ' A missing 問い合わせ sheet adds a single failure and skips every check.
                _Result.AddResult(False)

            End If


        Catch ex As Exception
            ' An exception partway through keeps the results already added and adds a failure.
            ' Control still reaches the QE02 line.
            _Result.AddResult(False)
            logger.Warn("QE03")
        End Try

        logger.Info("QE02")
        Return _Result.IsRight

    End Function

End Class
