Imports Excel = Microsoft.Office.Interop.Excel
Imports log4net
Imports System.Reflection

Public Class Q3_02
    Inherits MOS365.Q3Base

    ''' <summary>
    ''' Per-class log4net logger, set in the constructor. Mark writes its start, end and exception
    ''' codes through it.
    ''' </summary>
    Dim logger As ILog

    Sub New()
        ' GetCurrentMethod().DeclaringType resolves to Q3_02 here, so log entries carry this
        ' class's name.
        logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    End Sub

    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult
        Try
            logger.Info("QE01")

            ' A sheetNo of zero or less means the sheet was not found. In that case this marker
            ' records no check at all.
            Dim sheetNo As Integer = findSheetNumber("海外赴任者")
            If sheetNo > 0 Then

                With _Excel.App.ActiveWorkbook.Sheets(sheetNo)
                    'F1: NOW関数が入力されているか
                    result.AddResult(CompFormula(.Range("F1").Formula, "=NOW()"))
                    'E1: "東京現在日時"
                    result.AddResult(.Range("E1").Formula = "東京現在日時")
                    'G1
                    result.AddResult(.Range("G1").Formula = "")
                    'F2
                    result.AddResult(.Range("F2").Formula = "")
                End With
            End If
        Catch ex As Exception
            ' Any COM or conversion exception raised while reading the sheet is recorded as a
            ' failed check and not rethrown.
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")

        Return result.IsRight
    End Function
End Class
