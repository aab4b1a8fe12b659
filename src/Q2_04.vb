Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

Public Class Q2_04
	Inherits Q2Base

	Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

	Protected Overrides Function Mark() As Boolean
		Dim ret As New clsResult

		Try
			logger.Info("QE01")
			Dim sheetNum = findSheetNumber("販売品")
			If sheetNum > 0 Then

				' G4 may use the table's structured references or the plain B4:E16 ranges, and the
				' ascending order may be given as 1 or left empty, since SORTBY treats an omitted
				' order as ascending; 型番 must use -1 for descending.
				Dim targetWorksheet As _Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNum)

				'[価格]の昇順、[型番]の降順で並べ替えるSORTBY関数の数式が入力されている

				ret.AddResult(
							  CompFormula(targetWorksheet.Range("G4").Formula, "=SORTBY(販売品,販売品[価格],1,販売品[型番],-1)") OrElse
							  CompFormula(targetWorksheet.Range("G4").Formula, "=SORTBY(販売品,販売品[価格],,販売品[型番],-1)") OrElse
							  CompFormula(targetWorksheet.Range("G4").Formula, "=SORTBY(B4:E16,E4:E16,1,B4:B16,-1)") OrElse
							  CompFormula(targetWorksheet.Range("G4").Formula, "=SORTBY(B4:E16,E4:E16,,B4:B16,-1)")
							 )

				'周囲のセルに余計な入力がなく、見出しが残っている
				ret.AddResult(targetWorksheet.Range("F" & 4).Formula = "")	'F4セルの内容が "" である
				' G5 and H4 must hold no entry of their own, so the only input near the result is
				' the formula in G4.
				ret.AddResult(targetWorksheet.Range("G" & 5).Formula = "")
				ret.AddResult(targetWorksheet.Range("H" & 4).Formula = "")
				' The heading in G3 must still read 型番, which shows the formula was not typed over
				' the header row.
				ret.AddResult(targetWorksheet.Range("G" & 3).Formula = "型番")
			Else
				ret.AddResult(False)
			End If

		Catch ex As Exception
			' A failed COM call is logged as QE03 and recorded as a False result.
			ret.AddResult(False)
			logger.Warn("QE03")
		End Try

		logger.Info("QE02")
		Return ret.IsRight

	End Function

End Class
'[販売品]を[価格]の昇順、[型番]の降順で並べ替える
