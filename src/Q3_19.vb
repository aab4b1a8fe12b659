' Marks one value: cell H5 on the named sheet of the active workbook must equal 923.0769 after
' rounding to four decimals.
Imports Microsoft.Office.Interop

Public Class Q3_19
    Inherits Q3Base

    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Try
            logger.Info("QE01")

            Const sheetName As String = "試算表"
            ' A result of zero or less means the sheet was not found, which counts as wrong.
            Dim sheetNum As Integer = findSheetNumber(sheetName)

            If sheetNum > 0 Then
                Dim sheet As Excel.Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(sheetNum), Excel.Worksheet)

                ' For example, 923.07692 rounds to 923.0769 and passes; an empty cell converts to
                ' 0 and fails.
                result.AddResult(Math.Round(CDbl(sheet.Range("H5").Value), 4) = 923.0769)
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
