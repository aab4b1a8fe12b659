''' <summary>
''' シナリオ作成
''' </summary>
Public Class Q1_05
    Inherits Q1Base

    Private logger As log4net.ILog


    Public Sub New()
        logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    End Sub


    Protected Overrides Function Mark() As Boolean
        Dim r As New clsResult

        Try
            logger.Info("QE01")
            Dim sheetNumber As Integer = findSheetNumber("売上実績")
            If (sheetNumber > 0) then
                Dim sheet As Microsoft.Office.Interop.Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNumber)
                ' Exactly one scenario must exist. It is then fetched by name, and if that name is
                ' missing the indexer throws and the catch records False.
                If (sheet.Scenarios().Count = 1) Then
                    Dim scenario As Microsoft.Office.Interop.Excel.Scenario = sheet.Scenarios("115%")
                    r.AddResult(scenario.ChangingCells.Address = "$F$1")
                    r.AddResult(scenario.Locked)
                    ' Values(1) is read only when there is a single changing cell, and its value
                    ' must convert to the string 1.15.
                    If (scenario.ChangingCells.Count = 1) Then
                        r.AddResult(CStr(scenario.Values(1)) = "1.15")
                    Else
                        r.AddResult(False)
                    End If
                    ' F1 must display 115% under the format 0%. For example, a stored value of
                    ' 1.15 shown with 0% reads as 115%.
                    r.AddResult(CStr(sheet.Range("F1").Text) = "115%")
                    r.AddResult(CStr(sheet.Range("F1").NumberFormat) = "0%")
                Else
                    r.AddResult(False)
                End If
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            r.AddResult(False)
        End Try
        logger.Info("QE02")

        Return r.IsRight
    End Function
End Class
