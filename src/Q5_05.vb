' Grades number formatting on the 商品 sheet. Each cell in I4:I30 must carry a two-decimal dollar
' accounting format, and only after that passes are the whole-dollar formats of G4:G30 and H4:H30
' and the untouched General format of J4:J30 and I31 checked.
Imports Microsoft.Office.Interop

Public Class Q5_05
    Inherits Q5Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Try
            logger.Info("QE01")
            Dim idxSheet = Me.findSheetNumber("商品")
            If idxSheet > 0 Then
                '** Sheetあり
                Dim ws As Excel.Worksheet = Me._Excel.App.ActiveWorkbook.Sheets(idxSheet)

                ' Cells are checked one at a time, which adds 27 results for rows 4 to 30.
                For i = 4 To 30
                    result.AddResult(CStr(ws.Range("I" & i).NumberFormat) = "_-\$* #,##0.00_ ;_-\$* -#,##0.00 ;_-\$* ""-""??_ ;_-@_ ")
                Next
                If result.IsRight Then
                    result.AddResult(CStr(ws.Range("H4:H30").NumberFormat) = "_($* #,##0_);_($* (#,##0);_($* ""-""_);_(@_)")
                    result.AddResult(CStr(ws.Range("G4:G30").NumberFormat) = "_($* #,##0_);_($* (#,##0);_($* ""-""_);_(@_)")
                    ' J4:J30 and I31 border the target range, and requiring General there shows
                    ' the format was not applied beyond it.
                    result.AddResult(CStr(ws.Range("J4:J30").NumberFormat) = "General")
                    result.AddResult(CStr(ws.Range("I31").NumberFormat) = "General")
                End If
            Else
                result.AddResult(False)
            End If
        Catch ex As Exception
            result.AddResult(False)
            logger.Warn("QE03")
        End Try

        logger.Info("QE02")
        Return result.IsRight()
    End Function
End Class
