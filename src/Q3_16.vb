' Checks the two conditional-formatting rules on I4:I45 of the "チケット売上" sheet. One rule colours
' values at or below 300000, the other values at or above 800000, each with its own font colour,
' and both must apply to exactly that range. The rule count on the range and on the whole sheet
' must both be 2, so extra rules anywhere else fail.
Imports Microsoft.Office.Interop

Public Class Q3_16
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
            Dim wSheetNo As Integer = findSheetNumber("チケット売上")

            If wSheetNo > 0 Then
                ' シートのインスタンスを取得
                wSheet = _Excel.App.ActiveWorkbook.Sheets(wSheetNo)

                If wSheet.Range("I4:I45").FormatConditions.Count = 2 Then

                    Dim fc As Excel.FormatCondition
                    ' Rules are matched by Formula1 rather than by position, so their order in the
                    ' collection does not matter. Any other threshold adds false.
                    For i = 1 To wSheet.Range("I4:I45").FormatConditions.Count
                        fc = wSheet.Range("I4:I45").FormatConditions(i)
                        If fc.Formula1 = "=300000" Then
                            wRes.AddResult(fc.Type = Excel.XlFormatConditionType.xlCellValue)
                            wRes.AddResult(fc.Operator = Excel.XlFormatConditionOperator.xlLessEqual)
                            ' RGB packs red + green*256 + blue*65536, so RGB(255, 192, 0) is 49407
                            ' and RGB(0, 176, 240) is 15773696.
                            wRes.AddResult(CDbl(fc.Font.Color) = RGB(255, 192, 0))
                            wRes.AddResult(CDbl(fc.Interior.Color) = 0)
                            wRes.AddResult(fc.Font.ThemeFont = Excel.XlThemeFont.xlThemeFontNone)
                            ' The style name is compared as a Japanese literal, so it matches only
                            ' when Excel reports font style names in Japanese.
                            wRes.AddResult(fc.Font.FontStyle.ToString = "標準")
                        ElseIf fc.Formula1 = "=800000" Then
                            wRes.AddResult(fc.Type = Excel.XlFormatConditionType.xlCellValue)
                            wRes.AddResult(fc.Operator = Excel.XlFormatConditionOperator.xlGreaterEqual)
                            wRes.AddResult(CDbl(fc.Font.Color) = RGB(0, 176, 240))
                            wRes.AddResult(CDbl(fc.Interior.Color) = 0)
                            wRes.AddResult(fc.Font.ThemeFont = Excel.XlThemeFont.xlThemeFontNone)
                            wRes.AddResult(fc.Font.FontStyle.ToString = "標準")
                        Else
                            wRes.AddResult(False)
                        End If
                        wRes.AddResult(fc.AppliesTo.Address = "$I$4:$I$45")
                    Next
                Else
                    wRes.AddResult(False)
                End If

                ' Columns and Rows each span the whole sheet, so these counts catch rules placed
                ' anywhere, even when the I4:I45 checks already passed.
                wRes.AddResult(wSheet.Columns.FormatConditions.Count = 2)
                wRes.AddResult(wSheet.Rows.FormatConditions.Count = 2)
            Else
                wRes.AddResult(False)
            End If

        Catch ex As Exception
            wRes.AddResult(False)
            logger.Warn("QE03")
        End Try
        logger.Info("QE02")

        Return wRes.IsRight
    End Function


End Class
