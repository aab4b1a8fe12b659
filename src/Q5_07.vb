' Grades the 種類別 sheet by looking for a clustered 3D column chart whose series name and categories
' come from the expected cells. The chart type is read through Excel. The series source is read
' from the chart XML of an unzipped copy of the workbook. The shape loop numbers only chart shapes
' and stops at the first chart that passes both tests.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Public Class Q5_07
    Inherits Q5Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Dim unzipPath As String = ""

        Try
            logger.Info("QE01")
            Dim idxSheet = Me.findSheetNumber("種類別")
            If idxSheet > 0 Then
                '** Sheetあり
                Dim wb As Excel.Workbook = Me._Excel.App.ActiveWorkbook
                Dim sheet As Excel.Worksheet = Me._Excel.App.ActiveWorkbook.Sheets(idxSheet)
                If sheet.Shapes.Count > 0 Then
                    Dim chartNo As Integer = 0
                    Dim chart As Excel.Chart
                    Dim catResult As Boolean = False
                    Dim cntResult As Integer = 0
                    For i = 1 To sheet.Shapes.Count
                        If sheet.Shapes.Item(i).Type = MsoShapeType.msoChart Then
                            '** グラフあり

                            chartNo += 1
                            ' catResult is reset for each chart, so a source match on an earlier
                            ' chart of the wrong type cannot carry over.
                            catResult = False
                            ' chartNo counts chart shapes only, and it both indexes ChartObjects
                            ' and names the XML part. For example, the second chart shape uses
                            ' ChartObjects(2) and xl\charts\chart2.xml.
                            Dim chartObj As Excel.ChartObject = sheet.ChartObjects(chartNo)
                            chart = chartObj.Chart
                            Dim xmlDoc As New System.Xml.XmlDocument
                            Dim xmlDoc2 As New System.Xml.XmlDocument
                            Dim nameTable As Xml.XmlNameTable = xmlDoc.NameTable
                            Dim nsmgr As New Xml.XmlNamespaceManager(nameTable)
                            Call clsXml.AddNamespace(nsmgr)
                            nsmgr.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")

                            ' The unzipped copy is expected under Desktop, then the study
                            ' documents folder, then the study folder, in a folder named "__" plus
                            ' the workbook name. For example, Book1.xlsx is looked up as
                            ' __Book1.xlsx.
                            unzipPath = System.IO.Path.Combine(
                            System.IO.Path.Combine(
                            Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory),
                            clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName), "__" & wb.Name)
                            If System.IO.Directory.Exists(unzipPath) Then
                                xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(System.IO.Path.Combine(unzipPath, "xl\workbook.xml")))
                                xmlDoc2.LoadXml(My.Computer.FileSystem.ReadAllText(System.IO.Path.Combine(unzipPath, "xl\charts\chart" & chartNo & ".xml")))
                                Dim root2 As System.Xml.XmlElement = xmlDoc2.DocumentElement
                                Dim elmS As System.Xml.XmlNodeList      '** シリーズ　名前・項目
                                ' In chart XML, c:tx holds the series name reference and c:cat
                                ' holds the category reference. The InnerText of their first child
                                ' joins the cell reference and its cached values, which is why the
                                ' expected strings run the address and the text together.
                                elmS = root2.GetElementsByTagName("c:tx")
                                Dim elmV As System.Xml.XmlNodeList      '** シリーズ　値
                                elmV = root2.GetElementsByTagName("c:cat")

                                '** 1: 名前
                                '** 2: 項目
                                If elmS(0).ChildNodes(0).InnerText = "種類別!$B$3集計" Then
                                    ' Only the first series in the chart part is inspected, and
                                    ' its categories are checked only once its name matches.
                                    If elmV(0).ChildNodes(0).InnerText = "種類別!$A$4:$A$9吟醸酒純米酒大吟醸酒普通酒本醸造酒" Then
                                        catResult = True
                                    End If
                                End If
                            Else
                                ' Without the unzipped folder, a False is recorded for this chart
                                ' and catResult stays False, so the loop moves on to the next
                                ' shape.
                                result.AddResult(False)
                            End If

                            If catResult Then
                                If chart.ChartType = Excel.XlChartType.xl3DColumnClustered Then
                                    cntResult += 1
                                End If
                            End If
                            ' The loop exits as soon as cntResult reaches 1, so it never exceeds
                            ' 1, and the final test only asks whether any chart matched.
                            If cntResult = 1 Then
                                '** 複数のグラフに含まれてる場合
                                '** 1つ見つかればＯＫ
                                Exit For
                            End If
                        End If
                    Next
                    If cntResult = 1 Then
                        result.AddResult(True)
                    Else
                        result.AddResult(False)
                    End If
                Else
                    result.AddResult(False)
                End If
            Else
                result.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")
        Return result.IsRight()
    End Function
End Class
