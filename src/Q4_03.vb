' Grades the "2023実績合計" sheet. For each row from 4 to 12 it checks three things in column F: the
' formula against several accepted IFS and SWITCH spellings, that the cell does not show an error,
' and its borders. Every check goes to one clsResult through AddResult, and Mark returns
' result.IsRight. A missing sheet, or any exception while reading Excel, records False instead of
' the checks.
Imports log4net
Imports Microsoft.Office.Interop.Excel

Public Class Q4_03
    Inherits Q4Base
    ''' <summary>
    ''' The logger comes from the declaring type through reflection, so each class that copies this
    ''' line logs under its own name.
    ''' </summary>
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult

        Try
            logger.Info("QE01")

            ' findSheetNumber is expected to give an index usable with Sheets(s); any value not
            ' above zero takes the Else branch.
            Dim s As Integer = Me.findSheetNumber("2023実績合計")
            If s > 0 Then
                Dim wsData As _Worksheet
                wsData = _Excel.App.ActiveWorkbook.Sheets(s)
                For row As Integer = 4 To 12
                    ' Eight variants are accepted. Each uses IFS or SWITCH, writes the first test
                    ' as E>=30000 or 30000<=E, and writes the second as E>=15000 or 15000<=E. The
                    ' IFS forms go to CompFormula2 as backslash-escaped patterns with alternatives
                    ' for the final TRUE argument. The SWITCH forms go to CompFormula as plain
                    ' text. For row 4 the first pattern starts "=IFS\(E4\>=30000".
                    result.AddResult(clsExcelQuest.CompFormula2(wsData.Range("F" & row).Formula, "=IFS\(E" & row & "\>=30000\,""AA""\,E" & row & "\>=15000\,""A""\,TRUE|-[0-9\.]|[0-9\.]*\,""""\)") OrElse
                        clsExcelQuest.CompFormula2(wsData.Range("F" & row).Formula, "=IFS\(E" & row & "\>=30000\,""AA""\,15000\<=E" & row & "\,""A""\,TRUE|-[0-9\.]|[0-9\.]*\,"""""& "\)") OrElse
                        clsExcelQuest.CompFormula2(wsData.Range("F" & row).Formula, "=IFS\(30000\<=E" & row & "\,""AA""\,E" & row & "\>=15000\,""A""\,TRUE|-[0-9\.]|[0-9\.]*\,""""\)") OrElse
                        clsExcelQuest.CompFormula2(wsData.Range("F" & row).Formula, "=IFS\(30000\<=E" & row & "\,""AA""\,15000\<=E" & row & "\,""A""\,TRUE|-[0-9\.]|[0-9\.]*\,""""\)") OrElse
                        clsExcelQuest.CompFormula(wsData.Range("F" & row).Formula, "=SWITCH(TRUE,E" & row & ">=30000,""AA"",E" & row & ">=15000,""A"","""")") OrElse
                        clsExcelQuest.CompFormula(wsData.Range("F" & row).Formula, "=SWITCH(TRUE,E" & row & ">=30000,""AA"",15000<=E" & row & ",""A"","""")") OrElse
                        clsExcelQuest.CompFormula(wsData.Range("F" & row).Formula, "=SWITCH(TRUE,30000<=E" & row & ",""AA"",E" & row & ">=15000,""A"","""")") OrElse
                        clsExcelQuest.CompFormula(wsData.Range("F" & row).Formula, "=SWITCH(TRUE,30000<=E" & row & ",""AA"",15000<=E" & row & ",""A"","""")"))
                    ' Matching the formula does not catch a cell that evaluates to an error, so
                    ' the displayed Text is also checked against #VALUE!, #NAME? and #N/A.
                    result.AddResult(CStr(wsData.Range("F" & row).Text) <> "#VALUE!" AndAlso CStr(wsData.Range("F" & row).Text) <> "#NAME?" AndAlso CStr(wsData.Range("F" & row).Text) <> "#N/A")
                    ' The cell must have no diagonal or inside lines and a continuous line on all
                    ' four edges. Bottom and right must also be thin; the top and left weights are
                    ' not read.
                    result.AddResult(CInt(wsData.Range("F" & row).Borders(XlBordersIndex.xlDiagonalDown).LineStyle) = XlLineStyle.xlLineStyleNone AndAlso
                                      CInt(wsData.Range("F" & row).Borders(XlBordersIndex.xlDiagonalUp).LineStyle) = XlLineStyle.xlLineStyleNone AndAlso
                                      CInt(wsData.Range("F" & row).Borders(XlBordersIndex.xlEdgeBottom).LineStyle) = XlLineStyle.xlContinuous AndAlso
                                      CInt(wsData.Range("F" & row).Borders(XlBordersIndex.xlEdgeBottom).Weight) = XlBorderWeight.xlThin AndAlso
                                      CInt(wsData.Range("F" & row).Borders(XlBordersIndex.xlEdgeLeft).LineStyle) = XlLineStyle.xlContinuous AndAlso
                                      CInt(wsData.Range("F" & row).Borders(XlBordersIndex.xlEdgeRight).LineStyle) = XlLineStyle.xlContinuous AndAlso
                                      CInt(wsData.Range("F" & row).Borders(XlBordersIndex.xlEdgeRight).Weight) = XlBorderWeight.xlThin AndAlso
                                      CInt(wsData.Range("F" & row).Borders(XlBordersIndex.xlEdgeTop).LineStyle) = XlLineStyle.xlContinuous AndAlso
                                      CInt(wsData.Range("F" & row).Borders(XlBordersIndex.xlInsideHorizontal).LineStyle) = XlLineStyle.xlLineStyleNone AndAlso
                                      CInt(wsData.Range("F" & row).Borders(XlBordersIndex.xlInsideVertical).LineStyle) = XlLineStyle.xlLineStyleNone)
                Next row
                ' F13 and G4 must stay empty, so a formula filled past row 12 or into column G
                ' fails.
                result.AddResult(clsExcelQuest.CompFormula(wsData.Range("F13").Formula, ""))
                result.AddResult(clsExcelQuest.CompFormula(wsData.Range("G4").Formula, ""))
            Else
                result.AddResult(False)
            End If
        Catch ex As Exception
            '失敗はFalseで記録
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function

End Class
