' Grades a pivot-chart task on the 集計グラフ sheet. Every chart shape is scored on five points, and
' the task passes only when exactly one chart exists and it scored all five. For each chart, the
' code checks the chart type through interop. It then reads the matching pivot table XML from the
' workbook's unpacked copy and confirms the pivot has nine fields. After that it checks field
' positions, subtotal placement, field names and the 店舗名 page filter on the chart's own
' PivotTable. If the unpacked copy is missing, that chart records False; any exception also
' records False.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Vbe.Interop
Imports Ionic.Zip
''' <summary>
''' Q4_11
''' </summary>
Public Class Q4_11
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
            Dim targetSheetIndex As Integer = findSheetNumber("集計グラフ")
            If targetSheetIndex > 0 Then
                With _Excel.App.ActiveWorkbook
                    Dim targetSheet As _Worksheet = CType(.Sheets(targetSheetIndex), _Worksheet)
                    Dim chartCount As Integer = 0
                    Dim pointCount As Integer = 0
                    ' Shapes that are not charts are ignored, so other drawings on the sheet do
                    ' not affect chartCount.
                    For Each s As Shape In targetSheet.Shapes
                        If s.Type = MsoShapeType.msoChart Then
                            ' The count restarts for every chart, so the final check uses the value
                            ' left by the last chart visited.
                            pointCount = 0
                            chartCount += 1
                            ' The embedded chart is reached through the shape's OLE object, a
                            ' ChartObject, and its PivotLayout gives the pivot table that drives
                            ' it.
                            Dim targetChart As Chart = CType(s.OLEFormat.Object, ChartObject).Chart

                            ' Point 1: the chart must be a clustered column chart.
                            If targetChart.ChartType = XlChartType.xlColumnClustered Then
                                pointCount += 1
                            End If
                            Dim pv As PivotTable = targetChart.PivotLayout.PivotTable

                            Dim xmlDocument As New Xml.XmlDocument
                            Dim nameTable As Xml.XmlNameTable = xmlDocument.NameTable
                            Dim nsmgr As New Xml.XmlNamespaceManager(nameTable)
                            'Add the namespaces used in the xml file to the with the prefix used in the file 
                            clsXml.AddNamespace(nsmgr)
                            nsmgr.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")
                            ' 展開されたフォルダ
                            folder = IO.Path.Combine(IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName), "__" & .Name)

                            If IO.Directory.Exists(folder) Then
                                ' The Nth chart visited reads pivotTableN.xml, so the file name
                                ' follows chartCount rather than any link stored in the chart.
                                xmlDocument.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(folder, "xl\pivotTables\pivotTable" & chartCount & ".xml")))
                                ' The count attribute of pivotFields is the number of pivot
                                ' fields. When it is not 9, points 2 to 5 are skipped and
                                ' pointCount cannot reach 5.
                                Dim fieldCount As Integer = CInt(xmlDocument.DocumentElement.GetElementsByTagName("pivotFields").Item(0).Attributes("count").Value)
                                If fieldCount = 9 Then

                                    ' Fields are taken by index, so their names are checked
                                    ' separately below. The fields at index 5 and 3 must occupy
                                    ' the first and second positions in their area.
                                    Dim pvItem As PivotField = pv.PivotFields(5)
                                    Dim pvProduct As PivotField = pv.PivotFields(3)
                                    Dim pvStore As PivotField = pv.PivotFields(2)
                                    ' 合計 / 金額　X軸
                                    ' 分類名　５位
                                    ' 商品コード　３位
                                    ' 店舗名　ページフィルタ
                                    If pvItem.Position = 1 AndAlso
                                    pvProduct.Position = 2 Then
                                        pointCount += 1
                                    End If

                                    ' Point 3: both fields must show subtotals at the top of each
                                    ' group.
                                    If pvItem.LayoutSubtotalLocation = XlSubtototalLocationType.xlAtTop AndAlso
                                        pvProduct.LayoutSubtotalLocation = XlSubtototalLocationType.xlAtTop Then
                                        pointCount += 1
                                    End If

                                    ' Point 4: the indexed fields must actually be 分類名 and 商品コード.
                                    If pvItem.Name = "分類名" AndAlso
                                        pvProduct.Name = "商品コード" Then
                                        pointCount += 1
                                    End If

                                    Dim result5 As Boolean = True
                                    ' Point 5: 店舗名 must be a page field. When its first item is
                                    ' 池袋店, only the orientation is checked. Otherwise,
                                    ' multiple-item selection must be on, not every item may be
                                    ' visible, and the filter cell must read 池袋店.
                                    If CType(pvStore(1), PivotItem).Name = "池袋店" Then
                                        If pvStore.Orientation <> XlPivotFieldOrientation.xlPageField Then
                                            result5 = False
                                        End If
                                    Else
                                        If pvStore.AllItemsVisible Then
                                            result5 = False
                                        End If
                                        If pvStore.EnableMultiplePageItems = False Then
                                            result5 = False
                                        End If
                                        If pvStore.DataRange.Formula <> "池袋店" Then
                                            result5 = False
                                        End If
                                        If pvStore.Orientation <> XlPivotFieldOrientation.xlPageField Then
                                            result5 = False
                                        End If
                                    End If
                                    If result5 Then
                                        pointCount += 1
                                    End If


                                End If
                            Else
                                result.AddResult(False)
                            End If
                        End If
                    Next
                    ' Worked case: one clustered column chart that passes every check gives
                    ' 1+1+1+1+1 = 5 with chartCount 1. A second chart, even a perfect one, fails
                    ' on chartCount.
                    result.AddResult(pointCount = 5 AndAlso chartCount = 1)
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
