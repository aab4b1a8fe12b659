' Marks the 注文書 sheet, whose position findSheetNumber returns (zero or less means absent). It
' first reads the extracted sheet XML under the desktop study folder, in a folder named "__" plus
' the workbook name, to confirm there is one data validation and that it covers only G14 to G18.
' It then checks each of those five cells through the live Excel object for a whole-number 1 to 20
' rule with a warning alert, a message and a title. Every check adds one Boolean to clsResult, and
' Mark returns its IsRight.
Imports System.Xml
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports System.IO
Imports System.Text.RegularExpressions

Public Class Q2_01
	Inherits Q2Base

	Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

	Protected Overrides Function Mark() As Boolean
		Dim ret As New clsResult
		Dim xmlFolder As String = ""

		Try
			logger.Info("QE01")
			Dim sheetNum = findSheetNumber("注文書")
			If sheetNum > 0 Then

				Dim targetWorkbook As Workbook = _Excel.App.ActiveWorkbook
				Dim targetWorksheet As _Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNum)
				Dim xmlDoc As New XmlDocument
				Dim xmlNameTable As XmlNameTable = xmlDoc.NameTable
				Dim xMgr As New XmlNamespaceManager(xmlNameTable)
				clsXml.AddNamespace(xMgr)
				xMgr.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")

				'フォルダ
				xmlFolder = System.IO.Path.Combine(System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName), "__" + targetWorkbook.Name)

				If System.IO.Directory.Exists(xmlFolder) Then				'Hiddenフォルダの存在チェック

					' The sheet part is picked by position, so sheet 2 reads
					' xl\worksheets\sheet2.xml.
					xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(System.IO.Path.Combine(xmlFolder, "xl\worksheets\sheet" & sheetNum & ".xml")))		'注文書シートのsheetN.xmlを取得

					Dim dataValidation As XmlNodeList = xmlDoc.DocumentElement.GetElementsByTagName("dataValidation")	'dataValidationの数を取得
					If dataValidation.Count = 1 Then

						Dim address() As String = {"G14", "G15", "G16", "G17", "G18"}

						' For sqref "G14:G18" the colon becomes a space, giving "G14" and "G18". A
						' list such as "G14 G15 G16 G17 G18" splits the same way. Each piece must
						' then be in column G with a row from 14 to 18.
						Dim Item() As String = dataValidation(0).Attributes("sqref").Value.Replace(":", " ").Split(" ")	'入力規則に設定されている範囲を分割し配列に格納
						Array.Sort(Item, System.StringComparer.OrdinalIgnoreCase)	'配列を並べ替えする
						For i As Integer = 0 To Item.Length - 1
							Dim column As String = Regex.Replace(Item(i), "[^A-Za-z]", "")	'列アドレス取り出し
							Item(i) = Regex.Replace(Item(i), "[^0-9]", "")				'行アドレス取り出し
							ret.AddResult(column = "G")
							ret.AddResult(CType(Item(i), Integer) >= 14 AndAlso CType(Item(i), Integer) <= 18)
						Next

						For i As Integer = 0 To address.Length - 1

							Dim _Range As Range = targetWorksheet.Range(address(i))

							'データの入力規則が１以上２０以下の整数である
							ret.AddResult(_Range.Validation.Type = XlDVType.xlValidateWholeNumber)
							ret.AddResult(_Range.Validation.Operator = XlFormatConditionOperator.xlBetween)
							' A formula that is not a number fails the Integer conversion, and the
							' Catch below records that as a failure.
							ret.AddResult(CType(_Range.Validation.Formula1, Integer) = 1)
							ret.AddResult(CType(_Range.Validation.Formula2, Integer) = 20)

							'[エラーメッセージ]タブ
							ret.AddResult(_Range.Validation.AlertStyle = XlDVAlertStyle.xlValidAlertWarning)	'[スタイル]
							ret.AddResult(_Range.Validation.ErrorMessage = "数量を確認してください。")		'[エラーメッセージ]
							ret.AddResult(_Range.Validation.ErrorTitle = "数量確認")							'[タイトル]

						Next

					Else
						ret.AddResult(False)
					End If
				Else
					ret.AddResult(False)
				End If
			Else
				ret.AddResult(False)
			End If

		Catch ex As Exception
			ret.AddResult(False)
			logger.Warn("QE03")
		End Try

		logger.Info("QE02")
		Return ret.IsRight

	End Function

End Class

'範囲([G14],[G15],[G16],[G17],[G18])にデータの入力規則が１以上２０以下の整数であることを確認する
