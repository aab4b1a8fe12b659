' Grades a pivot table on the sheet "第1四半期集計" whose source is "受注明細". It checks two sum fields,
' the header texts of the table, and the sheet's used extent as stored in its worksheet XML. The
' XML is read from a folder named "__" plus the workbook name under the study folder, which must
' already hold the workbook's unpacked parts; without that folder the mark fails.
Imports System.IO
Imports System.Xml
Imports Excel = Microsoft.Office.Interop.Excel

Public Class Q1_10
    Inherits Q1Base

#Region "ログ出力宣言"
    Private logger As log4net.ILog =
           log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
#End Region

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Try
            logger.Info("QE01")
            Dim sheetNo As Integer = findSheetNumber("受注明細 (4-6月)")
            Dim sheetNo2 As Integer = findSheetNumber("第1四半期集計")

            ' Both sheets must exist before anything is checked.
            If (sheetNo > 0 AndAlso sheetNo2 > 0) Then
                Dim workbook As Excel.Workbook = _Excel.App.ActiveWorkbook
                Dim wsTarget As Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNo)
                Dim wsTarget2 As Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNo2)
                Dim pivot As Excel.PivotTable = wsTarget2.PivotTables(1)
                result.AddResult(CStr(pivot.SourceData) = "受注明細")
                Dim data1 As Excel.PivotField = pivot.PivotFields("合計 / 数量")
                Dim data2 As Excel.PivotField = pivot.PivotFields("合計 / 金額")
                result.AddResult(data1.Caption = "合計 / 数量")
                result.AddResult(data2.Caption = "合計 / 金額")
                result.AddResult(data1.Orientation = Excel.XlPivotFieldOrientation.xlDataField)
                result.AddResult(data2.Orientation = Excel.XlPivotFieldOrientation.xlDataField)
                ' A Range indexed by a single number walks across the top row first. For a table
                ' three or more columns wide, items 1 to 3 are the first three cells of its header
                ' row.
                result.AddResult(CStr(CType(pivot.TableRange1(1), Excel.Range).Text) = "行ラベル")
                result.AddResult(CStr(CType(pivot.TableRange1(2), Excel.Range).Text) = "合計 / 数量")
                result.AddResult(CStr(CType(pivot.TableRange1(3), Excel.Range).Text) = "合計 / 金額")

                Dim xdoc As XmlDocument = New XmlDocument()
                Dim nt As XmlNameTable = xdoc.NameTable
                Dim xnm As XmlNamespaceManager = New XmlNamespaceManager(nt)
                clsXml.AddNamespace(xnm)
                xnm.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")
                Dim userFolderName = Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory),
                                          clsMos._StudyDocumentsFolderName,
                                          clsMos._StudyFolderName)
                Dim fullPathName = Path.Combine(userFolderName, "__" & workbook.Name)
                Dim check As Boolean = False
                If Directory.Exists(fullPathName) Then
                    ' The part is chosen by the sheet's position; for example, position 3 reads
                    ' xl\worksheets\sheet3.xml. This requires the part numbering to follow sheet
                    ' order.
                    xdoc.LoadXml(My.Computer.FileSystem.ReadAllText(Path.Combine(fullPathName, "xl\worksheets\sheet" & CStr(sheetNo2) & ".xml")))
                    ' The ref attribute of the first dimension element gives the sheet's used
                    ' range. B3:D8 is 3 columns by 6 rows.
                    Dim refx As String = xdoc.DocumentElement.GetElementsByTagName("dimension").Item(0).Attributes("ref").Value
                    If refx = "B3:D8" Then
                        check = True
                    End If
                Else
                    ' A missing folder adds False here, and check also stays False, so two
                    ' failures are recorded.
                    result.AddResult(False)
                End If
                result.AddResult(check)
            Else
                result.AddResult(False)
            End If

        Catch ex As Exception
            result.AddResult(False)
            '[QE03] 例外発生
            logger.Warn("QE03")
        End Try

        '[QE02] チェック終了
        logger.Info("QE02")
        Return result.IsRight
    End Function

End Class
