' Grades a two-color scale on column E of the "2023実績合計" sheet. The scale needs exactly two
' criteria, lowest value and highest value, each with a fixed color integer, and must apply only
' to E4:E12. No rule may sit on columns B, C, D or F, on E13, or anywhere else on the sheet.
Imports log4net
Imports Excel = Microsoft.Office.Interop.Excel

Public Class Q4_02
    Inherits Q4Base

    Private logger As ILog = LogManager.GetLogger(Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim oResult As New clsResult
        Try
            logger.Info("QE01")
            Dim sn As Integer = Me.findSheetNumber("2023実績合計")
            If 0 < sn Then
                Dim oSheet As Excel._Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(sn), Excel._Worksheet)
                ' The first condition is cast to ColorScale; a rule of another type makes the cast
                ' fail into the Catch.
                Dim oColorScale As Excel.ColorScale = oSheet.Range("E4：E12").FormatConditions.Item(1)
                'カラースケール(2色)
                oResult.AddResult(oColorScale.ColorScaleCriteria.Count = 2)
                ' Criteria are 1-based: item 1 is the low end and item 2 the high end.
                oResult.AddResult(oColorScale.ColorScaleCriteria(1).Type = Excel.XlConditionValueTypes.xlConditionValueLowestValue)
                oResult.AddResult(CType(oColorScale.ColorScaleCriteria(1).FormatColor.Color, Integer) = 15917529)
                oResult.AddResult(oColorScale.ColorScaleCriteria(2).Type = Excel.XlConditionValueTypes.xlConditionValueHighestValue)
                oResult.AddResult(CType(oColorScale.ColorScaleCriteria(2).FormatColor.Color, Integer) = 12611584)
                ' Reading the first rule of the wider A4:F12 block and requiring $E$4:$E$12
                ' rejects a scale stretched over extra columns or rows.
                oResult.AddResult(CStr(oSheet.Range("A4:F12").FormatConditions(1).AppliesTo.Address()) = "$E$4:$E$12")
                oResult.AddResult(oSheet.Range("B4：B12").FormatConditions.Count() = 0)
                oResult.AddResult(oSheet.Range("C4：C12").FormatConditions.Count() = 0)
                oResult.AddResult(oSheet.Range("D4：D12").FormatConditions.Count() = 0)
                oResult.AddResult(oSheet.Range("F4：F12").FormatConditions.Count() = 0)

                oResult.AddResult(oSheet.Range("E13").FormatConditions.Count() = 0)
                ' Both sheet-wide counts must be 1, so the color scale is the only rule on the
                ' sheet.
                oResult.AddResult(oSheet.Columns.FormatConditions.Count = 1)
                oResult.AddResult(oSheet.Rows.FormatConditions.Count = 1)
            Else
                oResult.AddResult(0)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            oResult.AddResult(0)
        End Try
        logger.Info("QE02")
        Return oResult.IsRight
    End Function
End Class
