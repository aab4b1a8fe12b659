''' <summary>
''' 動的配列数式
''' </summary>
Public Class Q1_04
    Inherits Q1Base

    Private logger As log4net.ILog


    Public Sub New()
        logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    End Sub


    Protected Overrides Function Mark() As Boolean
        Dim r As New clsResult

        Try
            logger.Info("QE01")
            Dim sheetNumber As Integer = findSheetNumber("車種一覧")
            If (sheetNumber > 0) then
                Dim sheet As Microsoft.Office.Interop.Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNumber)
                ' The H4 formula is accepted in four spellings. The condition may be written as
                ' F4:F44=6500 or as 6500=F4:F44, each with or without a trailing empty third
                ' argument.
                r.AddResult(CompFormula(sheet.Range("H4").Formula, "=FILTER(B4:F44,F4:F44=6500)") OrElse CompFormula(sheet.Range("H4").Formula, "=FILTER(B4:F44,F4:F44=6500,)") OrElse  CompFormula(sheet.Range("H4").Formula, "=FILTER(B4:F44,6500=F4:F44)") OrElse  CompFormula(sheet.Range("H4").Formula, "=FILTER(B4:F44,6500=F4:F44,)"))
                ' H5, G4, I4 and I5, next to the result cell, must each have an empty formula.
                r.AddResult(CompFormula(sheet.Range("H5").Formula, ""))
                r.AddResult(CompFormula(sheet.Range("G4").Formula, ""))
                r.AddResult(CompFormula(sheet.Range("I4").Formula, ""))
                r.AddResult(CompFormula(sheet.Range("I5").Formula, ""))
                ' The displayed text of H4 must not be Excel's spill error text, which appears
                ' when the spill range is blocked by other content.
                r.AddResult(CStr(sheet.Range("H4").Text) <> "#スピル!")
            Else
                r.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            r.AddResult(False)
        End Try
        logger.Info("QE02")

        Return r.IsRight
    End Function
End Class
