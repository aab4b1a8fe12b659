' Grades the 売上5月 worksheet in the active workbook. The sheet must have exactly one conditional
' format in its used range: a solid-fill data bar on L4:L100 with a set fill colour and a solid
' border in a set colour. Cells L3, M4 and K4 must have no rule.
Imports Microsoft.Office.Interop

Public Class Q5_02
    Inherits Q5Base
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim result As clsResult = New clsResult()

        Try
            logger.Info("QE01")
            Dim num As Integer = findSheetNumber("売上5月")
            If num > 0 Then
                Dim sheet As Excel._Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(num), Excel._Worksheet)

                'condition format count
                result.AddResult(sheet.UsedRange.FormatConditions.Count = 1)

                ' The Count guard avoids indexing an empty collection, and a missing rule adds one
                ' failed entry instead.
                If sheet.Range("L4:L100").FormatConditions.Count > 0 Then
                    ' The first rule is cast to Databar. If it is another rule type, the cast
                    ' throws and the catch records a failure.
                    Dim databar As Excel.Databar = CType(sheet.Range("L4:L100").FormatConditions(1), Excel.Databar)
                    Dim color As Excel.FormatColor = CType(databar.BarColor, Excel.FormatColor)
                    Dim border As Excel.FormatColor = CType(databar.BarBorder.Color, Excel.FormatColor)

                    result.AddResult(databar.BarFillType = Excel.XlDataBarFillType.xlDataBarFillSolid)
                    result.AddResult(databar.AppliesTo.Address = "$L$4:$L$100")
                    ' RGB packs red + green×256 + blue×65536, so RGB(252, 228, 214) is 14083324.
                    result.AddResult(CDbl(color.Color) = RGB(252, 228, 214))
                    result.AddResult(databar.BarBorder.Type = Excel.XlDataBarBorderType.xlDataBarBorderSolid)
                    result.AddResult(CDbl(border.Color) = RGB(255, 192, 0))
                Else
                    result.AddResult(False)
                End If

                ' These cells sit just outside L4:L100, so a rule stretched to the header row or
                ' the adjacent columns fails here.
                result.AddResult(sheet.Range("L3").FormatConditions.Count = 0)
                result.AddResult(sheet.Range("M4").FormatConditions.Count = 0)
                result.AddResult(sheet.Range("K4").FormatConditions.Count = 0)

            Else
                result.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")

        Return result.IsRight
    End Function
End Class
