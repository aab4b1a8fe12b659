Imports System.Xml
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports System.IO

Public Class Q2_02
	Inherits Q2Base

	Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

	Protected Overrides Function Mark() As Boolean
		Dim ret As New clsResult
		Dim xmlFolder As String = ""

		Try
			logger.Info("QE01")
			Dim sheetNum = findSheetNumber("納品書")
			If sheetNum > 0 Then

				Dim targetWorkbook As Workbook = _Excel.App.ActiveWorkbook
				Dim targetWorksheet As _Worksheet = targetWorkbook.Sheets(sheetNum)

				'セルのロック
				ret.AddResult(Not CBool(targetWorksheet.Range("D9").Locked))						'[D9]セルがロックされていない
				ret.AddResult(Not CBool(targetWorksheet.Range("C14:C18").Locked))					'セル範囲(C14:C18)がロックされていない
				ret.AddResult(Not CBool(targetWorksheet.Range("G14:G18").Locked))					'[G14:G18]セル範囲がロックされていない

				ret.AddResult(targetWorksheet.Range("A1:I8").Locked)								'セル範囲(A1:I8)にロックが設定されている
				ret.AddResult(targetWorksheet.Range("A9:C9").Locked)								'[A9:C9]セル範囲にロックが設定されている
				ret.AddResult(targetWorksheet.Range("A10:D12").Locked)							'セル範囲(A10:D12)にロックが設定されている
				ret.AddResult(targetWorksheet.Range("E9:I12").Locked)								'[E9:I12]セル範囲にロックが設定されている
				ret.AddResult(targetWorksheet.Range("A13:I13").Locked)							'[A13:I13]セル範囲にロックが設定されている
				ret.AddResult(targetWorksheet.Range("A14:B18").Locked)							'セル範囲(A14:B18)にロックが設定されている
				ret.AddResult(targetWorksheet.Range("D14:F18").Locked)							'セル範囲(D14:F18)にロックが設定されている
				ret.AddResult(targetWorksheet.Range("H14:I18").Locked)							'[H14:I18]セル範囲にロックが設定されている
				ret.AddResult(targetWorksheet.Range("A19:I22").Locked)							'[A19:I22]セル範囲にロックが設定されている

				' Cells(1, 9) is I1, and the far corner uses the sheet's full row and column
				' counts, so the range runs from I1 to the sheet's last cell. The next line does
				' the same starting from A20.
				ret.AddResult(targetWorksheet.Range(targetWorksheet.Cells(1, 9), targetWorksheet.Cells(targetWorksheet.Cells.Rows.CountLarge, targetWorksheet.Cells.Columns.CountLarge)).Locked)	'I列以降にロックが設定されている
				ret.AddResult(targetWorksheet.Range(targetWorksheet.Cells(20, 1), targetWorksheet.Cells(targetWorksheet.Cells.Rows.CountLarge, targetWorksheet.Cells.Columns.CountLarge)).Locked)	'２０行目以降にロックが設定されている

				'シート保護
				ret.AddResult(targetWorksheet.ProtectContents)												'シートが保護されている
				' xlNoRestrictions lets both locked and unlocked cells be selected.
				ret.AddResult(targetWorksheet.EnableSelection = XlEnableSelection.xlNoRestrictions)			'保護対象として[ロックされているセル]が選択されている
				ret.AddResult(targetWorksheet.Protection.AllowDeletingColumns = False)						'[列の削除]の使用が禁止されている
				ret.AddResult(targetWorksheet.Protection.AllowDeletingRows = False)							'[行の削除]の使用が禁止されている
				ret.AddResult(targetWorksheet.Protection.AllowFiltering = False)							'[オートフィルタ]の使用が禁止されている
				ret.AddResult(targetWorksheet.Protection.AllowFormattingCells = False)						'[セルの書式設定変更]の使用が禁止されている
				ret.AddResult(targetWorksheet.Protection.AllowFormattingColumns = False)					'[列の幅や非表示、再表示]の使用が禁止されている
				ret.AddResult(targetWorksheet.Protection.AllowFormattingRows = False)						'[行の高さや非表示、再表示]の使用が禁止されている
				ret.AddResult(targetWorksheet.Protection.AllowInsertingColumns = False)						'[列の挿入]の使用が禁止されている
				ret.AddResult(targetWorksheet.Protection.AllowInsertingHyperlinks = False)					'[ハイパーリンクの挿入]の使用が禁止されている
				ret.AddResult(targetWorksheet.Protection.AllowInsertingRows = False)						'[行の挿入]の使用が禁止されている
				ret.AddResult(targetWorksheet.Protection.AllowSorting = False)								'[並べ替え]が禁止されている
				ret.AddResult(targetWorksheet.Protection.AllowUsingPivotTables = False)						'[ピボットテーブルの使用]が禁止されている

				ret.AddResult(targetWorksheet.ProtectScenarios)												'[シナリオ]が保護されている
				ret.AddResult(targetWorksheet.ProtectDrawingObjects)										'[図形]が保護されている

				'---- 以下はXMLから取得を行う ----
				xmlFolder = ""
				Dim xmlDoc As New XmlDocument
				Dim xmlNameTable As XmlNameTable = xmlDoc.NameTable
				Dim xMgr As New XmlNamespaceManager(xmlNameTable)
				clsXml.AddNamespace(xMgr)

				Dim ans = True

				'フォルダ
				xmlFolder = System.IO.Path.Combine(System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName), "__" + targetWorkbook.Name)

				'sheetProtectionタグにsaltValueがある場合はパスワードが設定されている
				xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(System.IO.Path.Combine(xmlFolder, "xl\worksheets\sheet" & sheetNum & ".xml")))

				Dim protectionNodes As XmlNodeList = xmlDoc.DocumentElement.GetElementsByTagName("sheetProtection")
				' GetElementsByTagName returns a list, possibly empty, rather than Nothing. With
				' no sheetProtection element, Item(0) is Nothing, the attribute read throws, and
				' the Catch records a failure.
				If Not protectionNodes Is Nothing Then
					' ans starts True, and only a saltValue attribute on the first sheetProtection
					' element turns it False.
					If protectionNodes.Item(0).Attributes("saltValue") IsNot Nothing Then
						ans = False
					End If
				End If

				ret.AddResult(ans)	'シートの保護を解除するためのパスワードが設定されていない
			Else
				' A missing 納品書 sheet adds one failing result.
				ret.AddResult(False)
			End If

		Catch ex As Exception
			logger.Warn("QE03")
			ret.AddResult(False)
		End Try

		logger.Info("QE02")
		Return ret.IsRight
	End Function
End Class
'シートの保護を解除するためのパスワードが設定されていないかを確認する
