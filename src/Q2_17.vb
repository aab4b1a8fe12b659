' Grades the 詳細 sheet by comparing rows 4 to 19 against sixteen expected date strings and checking
' how each cell was entered. In each row, C must show the expected text as a typed value in the
' given date format, B must hold a sequence number, and D must hold a General-format value that is
' not a formula. C20 must stay empty. A missing sheet or any exception records a failure, and the
' accumulated result is returned.
Imports Microsoft.Office.Interop.Excel

Public Class Q2_17
    Inherits Q2Base

#Region "プロパティー"
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

#End Region

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Try
            logger.Info("QE01")

            '処理

            Dim sheetNumber As Integer = findSheetNumber("詳細")

            If sheetNumber > 0 Then
                Dim xlBook1 As Workbook = _Excel.App.ActiveWorkbook
                Dim ssheet As _Worksheet
                ssheet = xlBook1.Sheets(sheetNumber)

                Dim expectedDates As String() = {
                    "2024/3/20(水)",
                    "2024/3/27(水)",
                    "2024/4/3(水)",
                    "2024/4/10(水)",
                    "2024/4/17(水)",
                    "2024/4/24(水)",
                    "2024/5/1(水)",
                    "2024/5/8(水)",
                    "2024/5/15(水)",
                    "2024/5/22(水)",
                    "2024/5/29(水)",
                    "2024/6/5(水)",
                    "2024/6/12(水)",
                    "2024/6/19(水)",
                    "2024/6/26(水)",
                    "2024/7/3(水)"
                }

                'C4-C19
                For i = 0 To 15
                    ' Index i maps to row i + 4, so expectedDates(0) is compared with the
                    ' displayed text of C4.
                    result.AddResult(ssheet.Range("C" & i + 4).Text = expectedDates(i))

                    ' Both the format and a constant value are required. A formula that produces
                    ' the same display fails.
                    If ssheet.Range("C" & i + 4).NumberFormat = "yyyy/m/d(aaa)" And Not ssheet.Range("C" & i + 4).Formula.StartsWith("=") Then
                        result.AddResult(True)
                    Else
                        result.AddResult(False)
                    End If

                    ' Numbering starts at 1: with i = 0, the text of B4 must equal 1.
                    result.AddResult(ssheet.Range("B" & i + 4).Text = i + 1)

                    result.AddResult(ssheet.Range("D" & i + 4).NumberFormat = "General")

                    result.AddResult(Not ssheet.Range("D" & i + 4).Formula.StartsWith("="))

                Next

                result.AddResult(ssheet.Range("C20").Formula = "")

                result.AddResult(Not ssheet.Range("C20").Formula.StartsWith("="))

            Else
                result.AddResult(False)
            End If

        Catch ex As Exception
            result.AddResult(False)
            logger.Warn("QE03")
        End Try

        logger.Info("QE02")

        Return result.IsRight
    End Function

End Class
