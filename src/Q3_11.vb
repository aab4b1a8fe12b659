' Grades the pivot table on the "支店別" sheet. It checks the number format of each data-body cell in
' columns B to E, then checks that the first data field sums its values with no extra calculation.
' Each check is added to one clsResult, and the method returns its IsRight. Any exception during
' the COM calls adds a single false result instead.
Imports Microsoft.Office.Interop

Public Class Q3_11
    Inherits Q3Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' 固有の採点処理
    ''' </summary>
    ''' <returns></returns>
    Protected Overrides Function Mark() As Boolean
        Dim wRes As New clsResult()
        ' シートとブックのインスタンスを取得
        Dim wSheet As Excel.Worksheet

        Try
            logger.Info("QE01")
            ' ブックのインスタンスを取得
            Dim wSheetNo As Integer = findSheetNumber("支店別")

            If wSheetNo > 0 Then
                ' シートのインスタンスを取得
                wSheet = _Excel.App.ActiveWorkbook.Sheets(wSheetNo)

                Dim wPivotTable As Excel.PivotTable
                ' Only the first pivot table on the sheet and its first data field are inspected.
                ' If either collection is empty, the index throws and the Catch handles it.
                wPivotTable = wSheet.PivotTables(1)
                Dim wPivotField As Excel.PivotField
                wPivotField = wPivotTable.DataFields(1)

                Dim i As Integer
                Dim wRowCount As Integer
                wRowCount = wPivotTable.DataBodyRange.Rows.Count()
                ' A row count other than 6 fails the question, but the loop below still runs over
                ' however many rows exist.
                If wRowCount <> 6 Then
                    wRes.AddResult(False)
                End If
                Dim wLastRow As Integer
                ' The data rows are taken to start at sheet row 5, so six body rows give rows 5 to
                ' 10 (6 - 1 + 5 = 10).
                wLastRow = wRowCount - 1 + 5
                For i = 5 To wLastRow
                    ' A format passes only when it contains both the thousands pattern and the
                    ' text-section padding marker, as an accounting-style format does; a plain
                    ' "#,##0" fails.
                    wRes.AddResult(CStr(wSheet.Range("B" & i).NumberFormat).IndexOf("#,##0") >= 0 AndAlso
                                   CStr(wSheet.Range("B" & i).NumberFormat).IndexOf("@_") >= 0)
                    wRes.AddResult(CStr(wSheet.Range("C" & i).NumberFormat).IndexOf("#,##0") >= 0 AndAlso
                                   CStr(wSheet.Range("C" & i).NumberFormat).IndexOf("@_") >= 0)
                    wRes.AddResult(CStr(wSheet.Range("D" & i).NumberFormat).IndexOf("#,##0") >= 0 AndAlso
                                   CStr(wSheet.Range("D" & i).NumberFormat).IndexOf("@_") >= 0)
                    wRes.AddResult(CStr(wSheet.Range("E" & i).NumberFormat).IndexOf("#,##0") >= 0 AndAlso
                                   CStr(wSheet.Range("E" & i).NumberFormat).IndexOf("@_") >= 0)
                Next

                wRes.AddResult(wPivotField.Function = Excel.XlConsolidationFunction.xlSum)
                wRes.AddResult(wPivotField.Calculation = Excel.XlPivotFieldCalculation.xlNoAdditionalCalculation)
            Else
                wRes.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            wRes.AddResult(False)
        End Try
        logger.Info("QE02")

        Return wRes.IsRight
    End Function

End Class
