''' <summary>
''' Checks a formula and a border layout on the named sheet. Cell P6 must hold an AVERAGEIFS formula
''' matching one of four accepted forms, P7 must be empty, and P6's borders must match a fixed set
''' of line styles and weights. A missing sheet or any exception records a failed check.
''' </summary>
Public Class Q1_16 : Inherits Q1Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Protected Overrides Function Mark() As Boolean


        Dim xResult As New clsResult

        Try
            logger.Info("QE01")
            'シート名で検索
            Dim no As Integer = findSheetNumber("結果一覧")
            ' findSheetNumber gives the sheet's index; zero or less is treated as not found and
            ' fails the question.
            If no > 0 Then
                'ブックを取得
                Dim objBook = _Excel.App.ActiveWorkbook

                'シートを取得
                Dim objSheet As Microsoft.Office.Interop.Excel._Worksheet
                objSheet = _Excel.App.ActiveWorkbook.Sheets(no)

                ' Four forms are accepted: structured table references or the plain ranges
                ' M4:M304, B4:B304 and E4:E304, each with the two criteria pairs in either order,
                ' since AVERAGEIFS gives the same result for both orders. Matching goes through
                ' clsExcelQuest.CompFormula rather than plain string equality.
                xResult.AddResult(clsExcelQuest.CompFormula(objSheet.Range("P6").Formula, "=AVERAGEIFS(結果一覧[4級合格],結果一覧[地域],P4,結果一覧[試験回],P5)") OrElse clsExcelQuest.CompFormula(objSheet.Range("P6").Formula, "=AVERAGEIFS(結果一覧[4級合格],結果一覧[試験回],P5,結果一覧[地域],P4)") OrElse clsExcelQuest.CompFormula(objSheet.Range("P6").Formula, "=AVERAGEIFS(M4:M304,B4:B304,P4,E4:E304,P5)") OrElse clsExcelQuest.CompFormula(objSheet.Range("P6").Formula, "=AVERAGEIFS(M4:M304,E4:E304,P5,B4:B304,P4)"))

                'セルの書式設定()には[罫線]タブの[既定]のみ設定済みとする()
                xResult.AddResult(objSheet.Range("P7").Formula = "")
                ' Each border of P6 is compared one by one: both diagonals and both inside borders
                ' must have style -4142, top and left must have style 1, and bottom and right must
                ' have style 1 with weight -4138. The AndAlso chain stops at the first mismatch
                ' and is recorded as a single result.
                xResult.AddResult(objSheet.Range("P6").Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlDiagonalDown).LineStyle = -4142 AndAlso objSheet.Range("P6").Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlDiagonalUp).LineStyle = -4142 AndAlso objSheet.Range("P6").Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom).LineStyle = 1 AndAlso objSheet.Range("P6").Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom).Weight = -4138 AndAlso objSheet.Range("P6").Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeLeft).LineStyle = 1 AndAlso objSheet.Range("P6").Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeRight).LineStyle = 1 AndAlso objSheet.Range("P6").Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeRight).Weight = -4138 AndAlso objSheet.Range("P6").Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeTop).LineStyle = 1 AndAlso objSheet.Range("P6").Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlInsideHorizontal).LineStyle = -4142 AndAlso objSheet.Range("P6").Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlInsideVertical).LineStyle = -4142)
            Else
                xResult.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            xResult.AddResult(False)
        End Try


        logger.Info("QE02")

        Return xResult.IsRight

    End Function
End Class
