' Marks the 返品件数 sheet. It counts the chartEx parts in the extracted workbook folder, then walks
' the sheet's shapes. For each chart shape of Pareto type, it compares every chartEx part's first
' string and numeric dimension names against the workbook's defined names. A part passes when one
' name matching the category reference points to 返品件数!$B$4:$B$8 and one matching the value
' reference points to $C$4:$C$8. The first part that passes adds True and ends the search.
Imports System.Xml
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports System.IO

Public Class Q2_05
	Inherits Q2Base

	Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

	Protected Overrides Function Mark() As Boolean
		Dim ret As New clsResult
		Dim xmlFolder As String = ""
		Dim matchCount As Integer = 0

		Try
			logger.Info("QE01")
			Dim sheetNum = findSheetNumber("返品件数")
			If sheetNum > 0 Then

				Dim targetWorkbook As Workbook = _Excel.App.ActiveWorkbook
				Dim targetWorksheet As _Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNum)
				Dim ChartNum = 0
				Dim Res As Boolean = False
				Dim xmlDoc As New XmlDocument
				Dim xmlDoc2 As New XmlDocument
				Dim xmlNameTable As XmlNameTable = xmlDoc.NameTable
				Dim xMgr As New XmlNamespaceManager(xmlNameTable)
				clsXml.AddNamespace(xMgr)
				xMgr.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")

				'フォルダ
				xmlFolder = System.IO.Path.Combine(System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName), "__" & targetWorkbook.Name)

				' A missing xl\charts folder makes GetFiles throw, which the Catch turns into a
				' failure.
				Dim files = Directory.GetFiles(System.IO.Path.Combine(xmlFolder, "xl\charts"), "*", SearchOption.TopDirectoryOnly)

				For Each i In files
					Dim FileName = IO.Path.GetFileName(i)
					' Only parts named chartEx are counted, and the loop below reads them as
					' chartEx1.xml up to chartExN.xml.
					If FileName.StartsWith("chartEx") Then
						ChartNum += 1
					End If
				Next

				'パレート図の系列が正しいセル範囲を参照していることを確認する
				If targetWorksheet.Shapes.Count > 0 AndAlso ChartNum > 0 Then	'グラフがある
					For i = 1 To targetWorksheet.Shapes.Count
						If targetWorksheet.Shapes.Item(i).Type = Microsoft.Office.Core.MsoShapeType.msoChart Then
							Dim targetChart As Chart = CType(targetWorksheet.Shapes.Item(i).OLEFormat.Object, ChartObject).Chart
							Dim targetSeriesCollection As SeriesCollection = targetChart.SeriesCollection()
							If Directory.Exists(xmlFolder) Then
								For ii = 1 To ChartNum
									' A non-Pareto chart leaves this loop before reading any XML
									' and adds no result, so the next shape is tried.
									If targetChart.ChartType <> XlChartType.xlPareto Then
										Exit For
									End If

									' matchCount starts each part at 1, so it reaches 3 only when
									' both the category name and the value name match. For
									' example, a match on X alone gives 2 and fails.
									matchCount += 1
									'ブックに定義されている名前XML
									xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(System.IO.Path.Combine(xmlFolder, "xl\workbook.xml")))
									'チャートXML
									xmlDoc2.LoadXml(My.Computer.FileSystem.ReadAllText(System.IO.Path.Combine(xmlFolder, "xl\charts\chartEx" & ii & ".xml")))

									Dim workbookNodes As XmlElement = xmlDoc.DocumentElement()
									Dim chartNodes As XmlElement = xmlDoc2.DocumentElement()

									'定義されている名前を取得する
									Dim definedNodes As XmlNodeList = workbookNodes.GetElementsByTagName("definedNames")
									'系列1X値 と 系列１の値を取得する
									Dim chartex_Node_X As XmlNodeList = chartNodes.GetElementsByTagName("cx:strDim")
									Dim chartex_Node_y As XmlNodeList = chartNodes.GetElementsByTagName("cx:numDim")

									' The first child's text of each dimension is taken as the
									' name the series uses. Contains below makes this a substring
									' test against each defined name.
									Dim NameDef_X As String = chartex_Node_X(0).ChildNodes(0).InnerText
									Dim NameDef_y As String = chartex_Node_y(0).ChildNodes(0).InnerText
									'定義されている名称の数だけ回す
									For definedName = 0 To definedNodes.Item(0).ChildNodes.Count - 1
										'系列で使用されている名前が正しい範囲を参照していればカウントを１上げる
										If definedNodes.Item(0).ChildNodes(definedName).Attributes("name").Value.Contains(NameDef_X) AndAlso
										definedNodes.Item(0).ChildNodes(definedName).InnerText = "返品件数!$B$4:$B$8" Then
											matchCount += 1
										ElseIf definedNodes.Item(0).ChildNodes(definedName).Attributes("name").Value.Contains(NameDef_y) AndAlso
											definedNodes.Item(0).ChildNodes(definedName).InnerText = "返品件数!$C$4:$C$8" Then
											matchCount += 1
										End If
									Next
									'判定
									If matchCount = 3 Then	'系列のX値と値の両方が正しい範囲を参照している
										ret.AddResult(True)
										Res = True
										Exit For
									Else
										' Reset before the next chartEx part is tested.
										matchCount = 0
									End If
								Next
								' Res stays False when no part matched, so scanning continues with
								' the next shape.
								If Res = False Then
									'次のグラフを確認する
									Continue For
								Else
									Exit For
								End If
							Else
								ret.AddResult(False)
							End If
						End If
					Next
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
'パレート図の系列が[返品件数]シートの範囲を参照していることを確認する
