' Grades the 販売分析 sheet. Cells B4:B103 must hold consecutive numbers starting at 23001, and B104
' must be empty with no bottom border. Each cell adds its own result to _Result.
Imports log4net

Public Class Q4_16 : Inherits Q4Base
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Protected Overrides Function Mark() As Boolean
        Dim _Result As New clsResult()
        Dim _Cell As String
        Dim _data As Integer

        Try
            logger.Info("QE01")

            Dim _SheetNumber As Integer = findSheetNumber("販売分析")
            If _SheetNumber > 0 Then

                Dim _Sheet As Microsoft.Office.Interop.Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets(_SheetNumber)
                ' Row a expects 23001 + (a - 4), so B4 must be 23001 and B103 must be 23100.
                _data = 23001
                For a = 4 To 103
                    _Cell = "B" & a
                    ' CInt throws on a formula or text that is not a number, and the Catch block
                    ' records that as a failure.
                    _Result.AddResult(CInt(_Sheet.Range(_Cell).Formula) = _data)
                    _data += 1
                Next

                _Result.AddResult(CStr(_Sheet.Range("B104").Value) = "" _
                                  AndAlso CInt(_Sheet.Range("B104").Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom).LineStyle) = Microsoft.Office.Interop.Excel.XlLineStyle.xlLineStyleNone)


            Else
                _Result.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            _Result.AddResult(False)
        End Try

        logger.Info("QE02")
        Return _Result.IsRight


    End Function

End Class
