' Grades a pivot-table task on the 利用区分 sheet by recording a series of pass/fail checks into one
' clsResult. It reads the live pivot table through Excel interop to check its source, the
' orientation of every source field and the text of the header cells. Day grouping is not read
' from the object model; it comes from the pivot cache XML in the workbook's unpacked copy under
' the desktop study folders. A missing sheet, a missing unpacked folder or any exception records
' False, and the method returns what result.IsRight reports.
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Vbe.Interop
Imports Ionic.Zip
Public Class Q4_07
    Inherits Q4Base
    ' ログ出力用
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    ''' <summary>
    ''' 採点
    ''' </summary>
    ''' <returns></returns>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Dim folder As String = ""
        Try
            logger.Info("QE01")
            ' A non-positive index is treated as the sheet being absent and leads to the False
            ' branch at the end.
            Dim targetSheetIndex As Integer = findSheetNumber("利用区分")
            If targetSheetIndex > 0 Then
                Dim targetSheet As _Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(targetSheetIndex), _Worksheet)
                With _Excel.App.ActiveWorkbook
                    Dim pivot As PivotTable
                    ' Only the first pivot table on the sheet is graded; if the sheet has none,
                    ' the access throws and the outer Catch records False.
                    pivot = targetSheet.PivotTables(1)
                    result.AddResult(pivot.SourceData = "利用履歴")
                    ' Fields are looked up by caption, so an unknown name throws and fails the
                    ' whole task. 合計 / 税込代金 is the data field, distinct from the source field
                    ' 税込代金, which must itself stay hidden.
                    Dim f合計税込代金 As PivotField = pivot.PivotFields("合計 / 税込代金")
                    Dim f利用日 As PivotField = pivot.PivotFields("利用日")
                    Dim f会員No As PivotField = pivot.PivotFields("会員No.")
                    Dim f氏名 As PivotField = pivot.PivotFields("氏名")
                    Dim f利用店舗 As PivotField = pivot.PivotFields("利用店舗")
                    Dim f会員種別 As PivotField = pivot.PivotFields("会員種別")
                    Dim f利用区分 As PivotField = pivot.PivotFields("利用区分")
                    Dim f利用代金 As PivotField = pivot.PivotFields("利用代金")
                    Dim f消費税 As PivotField = pivot.PivotFields("消費税")
                    Dim f税込代金 As PivotField = pivot.PivotFields("税込代金")

                    ' 利用区分 must be the row field, 利用日 the column field, and only the summed 税込代金 a
                    ' data field. Every other source field must be left out of the layout.
                    result.AddResult(f合計税込代金.Orientation = XlPivotFieldOrientation.xlDataField)
                    result.AddResult(f利用日.Orientation = XlPivotFieldOrientation.xlColumnField)
                    result.AddResult(f会員No.Orientation = XlPivotFieldOrientation.xlHidden)
                    result.AddResult(f氏名.Orientation = XlPivotFieldOrientation.xlHidden)
                    result.AddResult(f利用店舗.Orientation = XlPivotFieldOrientation.xlHidden)
                    result.AddResult(f会員種別.Orientation = XlPivotFieldOrientation.xlHidden)
                    result.AddResult(f利用区分.Orientation = XlPivotFieldOrientation.xlRowField)
                    result.AddResult(f利用代金.Orientation = XlPivotFieldOrientation.xlHidden)
                    result.AddResult(f消費税.Orientation = XlPivotFieldOrientation.xlHidden)
                    result.AddResult(f税込代金.Orientation = XlPivotFieldOrientation.xlHidden)
                    result.AddResult(targetSheet.Range("A2").Formula = "")
                    result.AddResult(targetSheet.Range("A3").Text = "合計 / 税込代金")
                    result.AddResult(targetSheet.Range("B3").Text = "列ラベル")
                    ' B4 to E4 must hold the grouped day-range headers and F4 the grand-total
                    ' header, so the grouping is confirmed as it appears on the sheet.
                    result.AddResult(targetSheet.Range("B4").Formula = "2024/5/1 - 2024/5/20")
                    result.AddResult(targetSheet.Range("C4").Formula = "2024/5/21 - 2024/6/9")
                    result.AddResult(targetSheet.Range("D4").Formula = "2024/6/10 - 2024/6/29")
                    result.AddResult(targetSheet.Range("E4").Formula = "2024/6/30 - 2024/7/1")
                    result.AddResult(targetSheet.Range("F4").Formula = "総計")
                    ' Column G, rows 3 to 9, must be empty, so nothing extends beyond the 総計
                    ' column.
                    For i As Integer = 3 To 9
                        result.AddResult(targetSheet.Range("G" & i).Formula = "")
                    Next

                    Dim xmlDocument As New Xml.XmlDocument
                    Dim nameTable As Xml.XmlNameTable = xmlDocument.NameTable
                    Dim nsmgr As New Xml.XmlNamespaceManager(nameTable)
                    'Add the namespaces used in the xml file to the with the prefix used in the file 
                    clsXml.AddNamespace(nsmgr)
                    nsmgr.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")
                    ' 展開されたフォルダ
                    folder = IO.Path.Combine(IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName), "__" & .Name)
                    If IO.Directory.Exists(folder) Then
                        ' Grouping lives in the rangePr element of the first pivot cache
                        ' definition. groupBy must be days and groupInterval 20, matching the
                        ' 20-day spans in B4 to D4. If rangePr is absent, Item(0) is Nothing and
                        ' the attribute access throws into the outer Catch.
                        xmlDocument.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(folder, "xl\pivotCache\pivotCacheDefinition1.xml")))
                        result.AddResult(xmlDocument.DocumentElement.GetElementsByTagName("rangePr").Item(0).Attributes("groupBy").Value = "days")
                        result.AddResult(xmlDocument.DocumentElement.GetElementsByTagName("rangePr").Item(0).Attributes("groupInterval").Value = "20")
                    Else
                        ' Without the unpacked folder, the grouping cannot be verified, so the
                        ' task fails.
                        result.AddResult(False)
                    End If
                End With
            Else
                result.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function
End Class
