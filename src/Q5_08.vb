' Grades the 計画 sheet. C4 to C7 must hold constants that grow by 20 percent from 22000, and C8
' must be empty with no bottom border.
Imports Microsoft.Office.Interop

Public Class Q5_08
    Inherits Q5Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Try
            logger.Info("QE01")
            Dim idxSheet = Me.findSheetNumber("計画")
            If idxSheet > 0 Then
                '** Sheetあり
                Dim ws As Excel.Worksheet = Me._Excel.App.ActiveWorkbook.Sheets(idxSheet)
                Dim val As Integer = 22000
                For i = 4 To 7
                    ' CInt of the formula text fails for a formula such as =C4*1.2, and the Catch
                    ' then records False, so these cells must contain plain numbers.
                    result.AddResult(CInt(ws.Range("C" & i).Formula) = val)
                    ' The Double product is rounded back into the Integer, giving expected values
                    ' of 22000, 26400, 31680 and 38016 for rows 4 to 7.
                    val = val * 1.2
                Next
                ' C8 must be empty with no bottom border.
                result.AddResult(CStr(ws.Range("C8").Value) = "" AndAlso CInt(ws.Range("C8").Borders(Excel.XlBordersIndex.xlEdgeBottom).LineStyle) = Excel.XlLineStyle.xlLineStyleNone)
            Else
                result.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")
        Return result.IsRight()
    End Function
End Class
