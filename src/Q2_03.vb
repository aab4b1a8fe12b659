Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

Public Class Q2_03
	Inherits Q2Base

	''' <summary>
	''' The logger is keyed to the type whose field initializer runs this reflection call, so its
	''' entries are tagged with this marking class.
	''' </summary>
	Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

	Protected Overrides Function Mark() As Boolean
		Dim ret As New clsResult

		Try
			logger.Info("QE01")
			' A sheet number of zero or less means 顧客 was not found, so the Else branch records a
			' single False and nothing else is checked.
			Dim sheetNum = findSheetNumber("顧客")
			If sheetNum > 0 Then

				Dim targetWorksheet As _Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNum)
				' FormatConditions.Count on a range counts the rules that apply to that range,
				' including rules that were set up on a wider area covering it.
				Dim fc1count = targetWorksheet.Range("C4:C40").FormatConditions.Count
				Dim fc2count = targetWorksheet.Range("E4:E40").FormatConditions.Count
				' Each column and their union must report exactly one rule. Any extra rule on
				' either column fails the task.
				Dim fc3count = targetWorksheet.Range("C4:C40,E4:E40").FormatConditions.Count

				' If any count is not exactly one, no rule details are read and a single False is
				' recorded instead.
				If fc1count = 1 AndAlso fc2count = 1 AndAlso fc3count = 1 Then

					' Office collections are 1-based, so index 1 is the only rule on each range
					' once the counts above are one.
					Dim fc As FormatCondition = targetWorksheet.Range("C4:C40").FormatConditions(1)
					Dim fc2 As FormatCondition = targetWorksheet.Range("E4:E40").FormatConditions(1)
					Dim fc3 As FormatCondition = targetWorksheet.Range("C4:C40,E4:E40").FormatConditions(1)

					'数式
					ret.AddResult(CompFormula(fc.Formula1, "=$H4>500000") OrElse CompFormula(fc.Formula1, "=500000<$H4"))
					' As with column C, either operand order of the 500000 test is accepted; $H
					' fixes the column while row 4 stays relative, so each row tests its own H
					' value.
					ret.AddResult(CompFormula(fc2.Formula1, "=$H4>500000") OrElse CompFormula(fc2.Formula1, "=500000<$H4"))

					'[フォントの色]
					ret.AddResult(CDbl(fc.Font.Color) = RGB(0, 112, 192) AndAlso CDbl(fc2.Font.Color) = RGB(0, 112, 192))

					'[フォント]の[スタイル]の[斜体]が設定されている
					ret.AddResult(fc.Font.Italic = True AndAlso fc2.Font.Italic = True)

					'セル範囲自体のフォントの色が変更されていない
					ret.AddResult(CDbl(targetWorksheet.Range("C4:C40").Font.Color) = 0 AndAlso CDbl(targetWorksheet.Range("E4:E40").Font.Color) = 0)
					'セル範囲自体に斜体が設定されていない
					ret.AddResult(targetWorksheet.Range("C4:C40").Font.Italic = False AndAlso targetWorksheet.Range("E4:E40").Font.Italic = False)

					'[B4:B40]セル範囲に条件付き書式が設定されていない
					ret.AddResult(CStr(targetWorksheet.Range("B4:B40").FormatConditions.Count) = 0)
					'[D4:D40]セル範囲に条件付き書式が設定されていない
					ret.AddResult(CStr(targetWorksheet.Range("D4:D40").FormatConditions.Count) = 0)
					'[F4:F40]セル範囲に条件付き書式が設定されていない
					ret.AddResult(CStr(targetWorksheet.Range("F4:F40").FormatConditions.Count) = 0)
					'[G4:G40]セル範囲に条件付き書式が設定されていない
					ret.AddResult(CStr(targetWorksheet.Range("G4:G40").FormatConditions.Count) = 0)

				Else
					ret.AddResult(False)
				End If
			Else
				ret.AddResult(False)
			End If

		Catch ex As Exception
			' Any COM or cast error while reading the sheet ends up here and is recorded as a
			' failure.
			ret.AddResult(False)
			logger.Warn("QE03")
		End Try

		logger.Info("QE02")
		Return ret.IsRight

	End Function

End Class
'範囲([C4:C40],[E4:E40])に条件付き書式が１つ設定されていることを確認する
