' Grades one answer by inspecting the workbook open in Excel. It finds the worksheet named 売上4月
' and records a series of pass/fail checks on cell text and formulas in a clsResult, then returns
' that object's IsRight verdict. The checks confirm that column D shows a label on each of six
' group average rows and on an overall row below them, that column L on those rows holds
' SUBTOTAL(1, …) over the matching block, and that columns B to K on those rows do not hold that
' formula. A missing sheet or any exception adds one failed entry instead.
Imports Microsoft.Office.Interop

Public Class Q5_01
    Inherits Q5Base
    ''' <summary>
    ''' GetCurrentMethod runs inside the field initializer, which is part of this class's
    ''' constructor, so DeclaringType is Q5_01 and log lines are tagged with this class.
    ''' </summary>
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' Each path that reaches the return has added at least one entry to result, so IsRight is
    ''' never read from an empty result.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result As clsResult = New clsResult()

        Try
            ' QE01 and QE02 bracket the grading run, and QE03 marks the exception path.
            logger.Info("QE01")
            ' A value of zero or below is taken to mean the sheet was not found. A positive value
            ' is used directly as the index into Sheets, which Excel numbers from 1.
            Dim num As Integer = findSheetNumber("売上4月")
            If num > 0 Then
                ' The sheet is read through the application's active workbook, so the answer
                ' workbook must be the active one when Mark runs.
                Dim sheet As Excel._Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(num), Excel._Worksheet)

                ' Range.Text is the string the cell displays, so a label matches only if it shows
                ' exactly this text, including the space before 平均. Each label sits in column D on
                ' the row that holds that group's average.
                result.AddResult(CType(sheet.Range("D23").Text, String) = "横浜 平均")
                result.AddResult(CType(sheet.Range("D36").Text, String) = "吉祥寺 平均")
                result.AddResult(CType(sheet.Range("D58").Text, String) = "錦糸町 平均")
                result.AddResult(CType(sheet.Range("D73").Text, String) = "秋葉原 平均")
                result.AddResult(CType(sheet.Range("D92").Text, String) = "新宿 平均")
                result.AddResult(CType(sheet.Range("D106").Text, String) = "八王子 平均")
                ' The overall label is on row 107, directly under the last group's average row
                ' 106.
                result.AddResult(CType(sheet.Range("D107").Text, String) = "全体の平均")

                ' SUBTOTAL function 1 is AVERAGE. Each block starts on the row after the previous
                ' average row, so the first is L4:L22 (19 rows), then L24:L35, and so on down to
                ' L93:L105.
                result.AddResult(clsExcelQuest.CompFormula(sheet.Range("L23").Formula, "=SUBTOTAL(1,L4:L22)"))
                result.AddResult(clsExcelQuest.CompFormula(sheet.Range("L36").Formula, "=SUBTOTAL(1,L24:L35)"))
                result.AddResult(clsExcelQuest.CompFormula(sheet.Range("L58").Formula, "=SUBTOTAL(1,L37:L57)"))
                result.AddResult(clsExcelQuest.CompFormula(sheet.Range("L73").Formula, "=SUBTOTAL(1,L59:L72)"))
                result.AddResult(clsExcelQuest.CompFormula(sheet.Range("L92").Formula, "=SUBTOTAL(1,L74:L91)"))
                result.AddResult(clsExcelQuest.CompFormula(sheet.Range("L106").Formula, "=SUBTOTAL(1,L93:L105)"))
                ' The overall range L4:L105 contains the six group-average cells. SUBTOTAL skips
                ' other SUBTOTAL results inside its range, so this figure averages only the detail
                ' rows.
                result.AddResult(clsExcelQuest.CompFormula(sheet.Range("L107").Formula, "=SUBTOTAL(1,L4:L105)"))

                ' From here on, each check is negated. It passes only when a cell in columns B to
                ' K on one of the seven average rows does not hold SUBTOTAL(1, …) over that
                ' column's block, so an average copied across the whole row fails.
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("B23").Formula, "=SUBTOTAL(1,B4:B22)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("B36").Formula, "=SUBTOTAL(1,B24:B35)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("B58").Formula, "=SUBTOTAL(1,B37:B57)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("B73").Formula, "=SUBTOTAL(1,B59:B72)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("B92").Formula, "=SUBTOTAL(1,B74:B91)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("B106").Formula, "=SUBTOTAL(1,B93:B105)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("B107").Formula, "=SUBTOTAL(1,B4:B105)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("C23").Formula, "=SUBTOTAL(1,C4:C22)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("C36").Formula, "=SUBTOTAL(1,C24:C35)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("C58").Formula, "=SUBTOTAL(1,C37:C57)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("C73").Formula, "=SUBTOTAL(1,C59:C72)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("C92").Formula, "=SUBTOTAL(1,C74:C91)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("C106").Formula, "=SUBTOTAL(1,C93:C105)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("C107").Formula, "=SUBTOTAL(1,C4:C105)"))
                ' Column D on these rows must already display the group labels. A label typed as
                ' plain text has no SUBTOTAL formula, so it also passes these negated checks.
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("D23").Formula, "=SUBTOTAL(1,D4:D22)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("D36").Formula, "=SUBTOTAL(1,D24:D35)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("D58").Formula, "=SUBTOTAL(1,D37:D57)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("D73").Formula, "=SUBTOTAL(1,D59:D72)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("D92").Formula, "=SUBTOTAL(1,D74:D91)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("D106").Formula, "=SUBTOTAL(1,D93:D105)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("D107").Formula, "=SUBTOTAL(1,D4:D105)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("E23").Formula, "=SUBTOTAL(1,E4:E22)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("E36").Formula, "=SUBTOTAL(1,E24:E35)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("E58").Formula, "=SUBTOTAL(1,E37:E57)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("E73").Formula, "=SUBTOTAL(1,E59:E72)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("E92").Formula, "=SUBTOTAL(1,E74:E91)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("E106").Formula, "=SUBTOTAL(1,E93:E105)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("E107").Formula, "=SUBTOTAL(1,E4:E105)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("F23").Formula, "=SUBTOTAL(1,F4:F22)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("F36").Formula, "=SUBTOTAL(1,F24:F35)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("F58").Formula, "=SUBTOTAL(1,F37:F57)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("F73").Formula, "=SUBTOTAL(1,F59:F72)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("F92").Formula, "=SUBTOTAL(1,F74:F91)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("F106").Formula, "=SUBTOTAL(1,F93:F105)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("F107").Formula, "=SUBTOTAL(1,F4:F105)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("G23").Formula, "=SUBTOTAL(1,G4:G22)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("G36").Formula, "=SUBTOTAL(1,G24:G35)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("G58").Formula, "=SUBTOTAL(1,G37:G57)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("G73").Formula, "=SUBTOTAL(1,G59:G72)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("G92").Formula, "=SUBTOTAL(1,G74:G91)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("G106").Formula, "=SUBTOTAL(1,G93:G105)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("G107").Formula, "=SUBTOTAL(1,G4:G105)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("H23").Formula, "=SUBTOTAL(1,H4:H22)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("H36").Formula, "=SUBTOTAL(1,H24:H35)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("H58").Formula, "=SUBTOTAL(1,H37:H57)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("H73").Formula, "=SUBTOTAL(1,H59:H72)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("H92").Formula, "=SUBTOTAL(1,H74:H91)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("H106").Formula, "=SUBTOTAL(1,H93:H105)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("H107").Formula, "=SUBTOTAL(1,H4:H105)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("I23").Formula, "=SUBTOTAL(1,I4:I22)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("I36").Formula, "=SUBTOTAL(1,I24:I35)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("I58").Formula, "=SUBTOTAL(1,I37:I57)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("I73").Formula, "=SUBTOTAL(1,I59:I72)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("I92").Formula, "=SUBTOTAL(1,I74:I91)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("I106").Formula, "=SUBTOTAL(1,I93:I105)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("I107").Formula, "=SUBTOTAL(1,I4:I105)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("J23").Formula, "=SUBTOTAL(1,J4:J22)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("J36").Formula, "=SUBTOTAL(1,J24:J35)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("J58").Formula, "=SUBTOTAL(1,J37:J57)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("J73").Formula, "=SUBTOTAL(1,J59:J72)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("J92").Formula, "=SUBTOTAL(1,J74:J91)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("J106").Formula, "=SUBTOTAL(1,J93:J105)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("J107").Formula, "=SUBTOTAL(1,J4:J105)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("K23").Formula, "=SUBTOTAL(1,K4:K22)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("K36").Formula, "=SUBTOTAL(1,K24:K35)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("K58").Formula, "=SUBTOTAL(1,K37:K57)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("K73").Formula, "=SUBTOTAL(1,K59:K72)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("K92").Formula, "=SUBTOTAL(1,K74:K91)"))
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("K106").Formula, "=SUBTOTAL(1,K93:K105)"))
                ' This is the last of the 70 negated checks (ten columns times seven rows). With
                ' the seven label checks and the seven column L checks, the found-sheet path adds
                ' 84 entries.
                result.AddResult(Not clsExcelQuest.CompFormula(sheet.Range("K107").Formula, "=SUBTOTAL(1,K4:K105)"))
            Else
                ' A missing sheet yields a single failed entry, and no cell checks run.
                result.AddResult(False)

            End If

        Catch ex As Exception
            ' Any exception, such as a COM error or a failed cast, is logged and becomes a failed
            ' entry instead of propagating. Entries added before the exception stay in the result.
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        ' This follows the Try block, so it is logged on both the normal path and the exception
        ' path.
        logger.Info("QE02")

        ' The verdict comes entirely from clsResult.IsRight over the collected entries.
        Return result.IsRight
    End Function
End Class
