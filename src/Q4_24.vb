' Checks that cell F5 of the "利用料金" sheet holds 2750. A missing sheet or any exception records
' False.
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' industry_109_28 のためのクラス
''' </summary>
Public Class Q4_24
    Inherits Q4Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Try
            logger.Info("QE01")

            Dim iSheetNumber As Integer = findSheetNumber("利用料金")
            If iSheetNumber > 0 Then
                ' Value comes back as Object, so the comparison with "2750" below is late-bound. A
                ' numeric 2750 in the cell compares equal because the string is converted to a
                ' number.
                Dim _ws As Excel._Worksheet = _Excel.App.ActiveWorkbook.Sheets(iSheetNumber)

                'F5セルの確認(データ)
                result.AddResult(_ws.Range("F5").Value = "2750")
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
