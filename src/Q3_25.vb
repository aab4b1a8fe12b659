' Grades Excel's Watch Window. Exactly two watches must exist, each on the "売上グラフ" sheet of one of
' two accepted workbooks, and together they must cover cells C10 and D10.
Imports log4net
Imports Excel = Microsoft.Office.Interop.Excel

Public Class Q3_25
    Inherits Q3Base

    Private logger As ILog = LogManager.GetLogger(Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim oResult As New clsResult
        Try
            logger.Info("QE01")
            Dim oWatches As Excel.Watches = _Excel.App.Watches()
            Dim ix As Integer = 0
            _App.SetForeground()
            oResult.AddResult(2 = oWatches.Count)
            ' Matched addresses are cleared from this array, so two watches on the same cell count
            ' only once; C10 and C10 gives ix = 1 and fails the final check.
            Dim sAddr() As String = {"$C$10", "$D$10"}
            For i = 0 To 1
                ' Watches are 1-based, hence i + 1.
                Dim rangeW As Excel.Range = CType(oWatches.Item(i + 1).Source, Excel.Range)
                oResult.AddResult("売上グラフ" = rangeW.Worksheet.Name())
                oResult.AddResult("mogi3-project5.xlsx" = CType(rangeW.Worksheet.Parent, Excel.Workbook).Name OrElse
                                  "mogi3-25.xlsx" = CType(rangeW.Worksheet.Parent, Excel.Workbook).Name)
                For x = 0 To sAddr.Length - 1
                    If rangeW.Address() = sAddr(x) Then
                        Array.Clear(sAddr, x, 1)
                        ix = ix + 1
                        Exit For
                    End If
                Next
            Next
            oResult.AddResult(2 = ix)

        Catch ex As Exception
            logger.Warn("QE03")
            oResult.AddResult(0)
        End Try
        logger.Info("QE02")
        Return oResult.IsRight
    End Function
End Class
