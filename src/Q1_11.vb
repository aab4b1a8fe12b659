Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' Overrides Mark from Q1Base to check the text in column G of one worksheet against fixed values.
''' </summary>
Public Class Q1_11
    Inherits Q1Base

#Region "ログ出力宣言"
    ''' <summary>
    ''' The logger is keyed to the declaring type found by reflection, so its log lines carry this
    ''' class's name.
    ''' </summary>
    Private logger As log4net.ILog =
           log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
#End Region

    ''' <summary>
    ''' Every path reaches AddResult before result.IsRight is returned: the cell comparison, a
    ''' missing sheet, or an exception.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Try
            logger.Info("QE01")
            ' The sheet is found by its tab name, so a renamed tab fails the check instead of
            ' reading another sheet.
            Dim sheetNo As Integer = findSheetNumber("受注明細 (7月)")
            ' Only a positive number counts as found, and zero or less goes to the failing branch.
            If (sheetNo > 0) Then
                ' Excel's Sheets collection is indexed from 1, which fits the rule that sheetNo
                ' must be above zero.
                Dim wsTarget As Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNo)
                ' Formula returns the stored constant for plain text, so each cell from G4 to G22
                ' must hold exactly this text, and a formula that yields the same text does not
                ' match. All 19 cells together give one result, so a single wrong cell fails it.
                result.AddResult(CStr(wsTarget.Range("G4").Formula) = "オーク" AndAlso
                                 CStr(wsTarget.Range("G5").Formula) = "ウォールナット" AndAlso
                                 CStr(wsTarget.Range("G6").Formula) = "ブラックチェリー" AndAlso
                                 CStr(wsTarget.Range("G7").Formula) = "オーク" AndAlso
                                 CStr(wsTarget.Range("G8").Formula) = "オーク" AndAlso
                                 CStr(wsTarget.Range("G9").Formula) = "ブラックチェリー" AndAlso
                                 CStr(wsTarget.Range("G10").Formula) = "ブラックチェリー" AndAlso
                                 CStr(wsTarget.Range("G11").Formula) = "ブラックチェリー" AndAlso
                                 CStr(wsTarget.Range("G12").Formula) = "ブラックチェリー" AndAlso
                                 CStr(wsTarget.Range("G13").Formula) = "オーク" AndAlso
                                 CStr(wsTarget.Range("G14").Formula) = "ブラックチェリー" AndAlso
                                 CStr(wsTarget.Range("G15").Formula) = "ブラックチェリー" AndAlso
                                 CStr(wsTarget.Range("G16").Formula) = "オーク" AndAlso
                                 CStr(wsTarget.Range("G17").Formula) = "オーク" AndAlso
                                 CStr(wsTarget.Range("G18").Formula) = "オーク" AndAlso
                                 CStr(wsTarget.Range("G19").Formula) = "ブラックチェリー" AndAlso
                                 CStr(wsTarget.Range("G20").Formula) = "オーク" AndAlso
                                 CStr(wsTarget.Range("G21").Formula) = "ウォールナット" AndAlso
                                 CStr(wsTarget.Range("G22").Formula) = "ウォールナット")
            Else
                ' A missing sheet is scored as a wrong answer instead of raising an error.
                result.AddResult(False)
            End If
        Catch ex As Exception
            '[QE03] 例外発生
            result.AddResult(False)
            ' Any failure while opening the sheet or reading cells is logged and scored False, and
            ' execution continues to the closing log and return.
            logger.Warn("QE03")
        End Try

        '[QE02] チェック終了
        logger.Info("QE02")
        ' The QE02 log comes before this return, so the end message is written on every path.
        Return result.IsRight
    End Function

End Class
