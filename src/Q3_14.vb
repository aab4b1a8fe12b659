' Checks the "計画" sheet in three ways. Rows 4 to 6 of columns C to F must hold fixed arithmetic
' sequences, the row 3 headers must use a year/month format, and G4 and G5 must keep the General
' format.
Imports Microsoft.Office.Interop

Public Class Q3_14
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
            Dim wSheetNo As Integer = findSheetNumber("計画")
            If wSheetNo > 0 Then
                ' シートのインスタンスを取得
                wSheet = _Excel.App.ActiveWorkbook.Sheets(wSheetNo)

                Dim expectedRow4 As Integer = 467
                Dim expectedRow5 As Integer = 375
                Dim expectedRow6 As Integer = 310

                ' The expected values step by column. Row 4 is 467, 484, 501, 518 and row 5 is
                ' 375, 392, 409, 426 (step 17); row 6 is 310, 330, 350, 370 (step 20).
                Dim objColum As String() = {"C", "D", "E", "F"}

                For i As Integer = 0 To objColum.Length - 1
                    ' Formula is passed through CInt, so each cell must hold a plain number. A
                    ' formula text such as "=C4+17" makes CInt throw, and the Catch fails the
                    ' question.
                    wRes.AddResult(CInt(wSheet.Range(objColum(i) & "4").Formula) = expectedRow4)
                    wRes.AddResult(CInt(wSheet.Range(objColum(i) & "5").Formula) = expectedRow5)
                    expectedRow4 += 17
                    expectedRow5 += 17
                    ' Row 6 is compared before expectedRow6 is stepped, while rows 4 and 5 are
                    ' stepped just above.
                    wRes.AddResult(CInt(wSheet.Range(objColum(i) & "6").Formula) = expectedRow6)
                    expectedRow6 += 20
                    wRes.AddResult(CStr(wSheet.Range("" & objColum(i) & "3").NumberFormat) = "yyyy/m")
                Next

                wRes.AddResult(CStr(wSheet.Range("G4").NumberFormat) = "General")
                wRes.AddResult(CStr(wSheet.Range("G5").NumberFormat) = "General")
            Else
                wRes.AddResult(False)
            End If

        Catch ex As Exception
            wRes.AddResult(False)
        End Try

        Return wRes.IsRight
    End Function

End Class
