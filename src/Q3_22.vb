' Grades the pivot table on the "売上分析" sheet. It finds the sheet, takes its first pivot table, and
' records one check after another on a clsResult, whose IsRight becomes the return value. The
' checks cover the data-body row count, the percent format of D4:D14 and the General format of
' D15. They also cover the order and summary function of three value fields and the exact stored
' values in D4:D14.
Imports log4net
Imports Excel = Microsoft.Office.Interop.Excel

Public Class Q3_22
    Inherits Q3Base

    Private logger As ILog = LogManager.GetLogger(Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim oResult As New clsResult
        Try
            logger.Info("QE01")
            ' findSheetNumber gives a positive index only when the sheet exists; otherwise a 0
            ' entry is recorded and no pivot check runs.
            Dim sn As Integer = Me.findSheetNumber("売上分析")
            If 0 < sn Then
                Dim oSheet As Excel._Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(sn), Excel._Worksheet)
                Dim pivot As Excel.PivotTable = oSheet.PivotTables(1)
                ' Looking the field up by its caption fails for an unknown caption, which lands in
                ' the Catch and records a 0 entry.
                Dim _pFieldMargin As Excel.PivotField = pivot.PivotFields("合計 / 粗利率")

                If pivot.DataBodyRange.Rows.Count <> 11 Then
                    oResult.AddResult(0)
                End If

                ' Each of the eleven cells D4 through D14 adds its own check, matching the 11
                ' data-body rows required above.
                For i = 4 To 14
                    oResult.AddResult(oSheet.Range("D" & CType(i, String)).NumberFormat.ToString() = "0%")
                Next

                oResult.AddResult(oSheet.Range("D15").NumberFormat.ToString() = "General")

                Dim _pFieldCnt As Excel.PivotField = pivot.PivotFields("合計 / 注文数")
                Dim _pFieldSale As Excel.PivotField = pivot.PivotFields("合計 / 売上金額")


                '値エリア - 1 つ目の項目が"注文数"、2 つ目の項目が"売上金額"、3 つ目の項目が"粗利率"
                oResult.AddResult(_pFieldCnt.Position < _pFieldSale.Position AndAlso _pFieldSale.Position < _pFieldMargin.Position)
                oResult.AddResult(_pFieldMargin.Function() = Excel.XlConsolidationFunction.xlSum)
                ' Cell contents are compared as formula text, so each one must match its decimal
                ' string digit for digit; a value with different rounding or precision fails.
                oResult.AddResult(CStr(oSheet.Range("D4").Formula) = "0.151095732410611" AndAlso
                                  CStr(oSheet.Range("D5").Formula) = "0.181114130434783" AndAlso
                                  CStr(oSheet.Range("D6").Formula) = "0.187853107344633" AndAlso
                                  CStr(oSheet.Range("D7").Formula) = "0.177461996034369" AndAlso
                                  CStr(oSheet.Range("D8").Formula) = "0.293602103418054" AndAlso
                                  CStr(oSheet.Range("D9").Formula) = "0.29195700318695" AndAlso
                                  CStr(oSheet.Range("D10").Formula) = "0.247292340884574" AndAlso
                                  CStr(oSheet.Range("D11").Formula) = "0.230293819655522" AndAlso
                                  CStr(oSheet.Range("D12").Formula) = "0.230535587729067" AndAlso
                                  CStr(oSheet.Range("D13").Formula) = "0.248269896193772" AndAlso
                                  CStr(oSheet.Range("D14").Formula) = "0.211049094291827")
            Else
                oResult.AddResult(0)
            End If
        Catch ex As Exception
            ' Any COM error, such as a missing pivot table or field, records a 0 entry and is not
            ' passed on to the caller.
            oResult.AddResult(0)
            logger.Warn("QE03")
        End Try
        logger.Info("QE02")
        Return oResult.IsRight
    End Function
End Class
