' Grades a pivot chart on the 成績分析 sheet, combining checks through Excel's object model with a
' check of the chart XML in an unpacked copy of the workbook. Mark walks the sheet's shapes and
' awards up to four points for the first chart it finds. The points cover field-button visibility,
' the name of the fourth pivot field, that field's filtering and orientation, and the absence of
' an expand/collapse buttons element in the chart XML. The task passes only with all four points
' and exactly one chart. A missing sheet, a missing folder or any exception records a failure.
Imports System.IO
Imports Microsoft.Office.Interop.Excel

Public Class Q2_20
    Inherits Q2Base

#Region "プロパティー"
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

#End Region

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Dim currentdir As String = ""
        Dim chartCount As Integer = 0
        Try
            logger.Info("QE01")

            '処理

            Dim sheetNumber As Integer = findSheetNumber("成績分析")

            If sheetNumber > 0 Then
                Dim xlBook1 As Workbook = _Excel.App.ActiveWorkbook
                Dim ssheet As _Worksheet
                ssheet = xlBook1.Sheets(sheetNumber)

                Dim chartOK As Integer = 0

                ' With no shapes at all, no result is added in this method.
                If ssheet.Shapes.Count > 0 Then
                    Dim pivotTable As Microsoft.Office.Interop.Excel.PivotTable =
                        CType(ssheet.PivotTables(1), Microsoft.Office.Interop.Excel.PivotTable)
                    For i = 1 To ssheet.Shapes.Count
                        Dim shape As Microsoft.Office.Interop.Excel.Shape = ssheet.Shapes.Item(i)
                        If shape.Type = Microsoft.Office.Core.MsoShapeType.msoChart Then
                            ' chartCount serves as both the ChartObjects index and the number in
                            ' the chart XML file name. So the first chart shape is paired with
                            ' ChartObjects(1) and chart1.xml.
                            chartCount += 1
                            Dim chartsheet As Chart = ssheet.ChartObjects(chartCount).Chart
                            ' All six button flags must match together to earn one point.
                            If chartsheet.ShowReportFilterFieldButtons = False _
                                And chartsheet.ShowLegendFieldButtons = True _
                                And chartsheet.ShowAxisFieldButtons = False _
                                And chartsheet.ShowValueFieldButtons = False _
                                And chartsheet.ShowDataLabelsOverMaximum = False _
                                And chartsheet.ShowAllFieldButtons = True Then
                                chartOK += 1
                            End If
                            Dim field As Microsoft.Office.Interop.Excel.PivotField =
                                CType(pivotTable.PivotFields(4), Microsoft.Office.Interop.Excel.PivotField)
                            If field.Name = "学年" Then
                                chartOK += 1
                            End If
                            ' Requires a filtered field whose first item is 2年 and which sits in
                            ' the column area.
                            If field.AllItemsVisible = False And
                                CType(field.PivotItems(1), Microsoft.Office.Interop.Excel.PivotItem).Name = "2年" _
                                And field.Orientation = Microsoft.Office.Interop.Excel.XlPivotFieldOrientation.xlColumnField Then
                                chartOK += 1
                            End If

                            Dim chart As New System.Xml.XmlDocument

                            Dim nametableChart As Xml.XmlNameTable = chart.NameTable
                            Dim xmlNamespaceChart As Xml.XmlNamespaceManager = New Xml.XmlNamespaceManager(nametableChart)
                            clsXml.AddNamespace(xmlNamespaceChart)
                            xmlNamespaceChart.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")

                            ' The folder name is the workbook name prefixed with two underscores,
                            ' placed under the study folder on the desktop.
                            currentdir = Path.Combine(
                           System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory),
                           clsMos._StudyDocumentsFolderName,
                           clsMos._StudyFolderName, "__" & xlBook1.Name)
                            If IO.Directory.Exists(currentdir) Then
                                chart.LoadXml(My.Computer.FileSystem.ReadAllText(Path.Combine(currentdir, "xl\charts\chart" & chartCount & ".xml")))
                                ' Passing means the c16 element is absent entirely, whatever value
                                ' it might have held.
                                If chart.DocumentElement.GetElementsByTagName("c16:showExpandCollapseFieldButtons").Count() = 0 Then
                                    chartOK += 1
                                End If
                            Else
                                result.AddResult(False)
                            End If
                            ' On reaching a second chart the loop stops, and chartCount = 2 then
                            ' fails the final check. For example, one chart scoring 4 passes, but
                            ' two charts fail even if the first scored 4.
                            If chartCount > 1 Then
                                Exit For
                            End If
                        End If
                    Next
                    result.AddResult(chartOK = 4 And chartCount = 1)
                End If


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
