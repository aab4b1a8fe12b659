' Grades a chart on the 販売分析 sheet by matching the live chart objects against the chartEx parts of
' an extracted copy of the workbook under the desktop. It counts the chartEx files first. Then,
' for each chart shape of type value 118, it reads workbook.xml and each chartEx file and scores
' four points: the type match, a _xlchart.v1.0 defined name pointing at D3 or D4:D103, binning
' underflow 5000 with overflow 8000, and a bin count of 6. A file scoring exactly 4 adds a passing
' result and ends the search. An empty sheet, no chartEx files or a missing folder each add a
' failing result.
Imports log4net
Imports System.IO
Imports System.Xml

Public Class Q4_17 : Inherits Q4Base
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Protected Overrides Function Mark() As Boolean
        Dim _Result As New clsResult()
        Dim _path As String = ""
        Dim _chartlednum As Integer = 0

        Try
            logger.Info("QE01")
            ' フラグ確認
            Dim _SheetNumber403 As Integer = findSheetNumber("販売分析")
            If _SheetNumber403 > 0 Then

                Dim _Book403 As Microsoft.Office.Interop.Excel.Workbook = _Excel.App.ActiveWorkbook
                Dim _Sheet403 As Microsoft.Office.Interop.Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets(_SheetNumber403)
                Dim _chartnum As Integer = 0
                Dim _haven As Boolean = False
                Dim xmlbook As New XmlDocument()
                Dim xmldata As New XmlDocument()
                Dim xmlNameTable As XmlNameTable = xmlbook.NameTable
                Dim _nameSpace As New XmlNamespaceManager(xmlNameTable)
                clsXml.AddNamespace(_nameSpace)
                _nameSpace.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")
                _path = System.IO.Path.Combine(System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName), "__" & _Book403.Name)
                ' Only top-level files whose names begin with chartEx are counted. A missing
                ' xl\charts folder throws, and the Catch block records that.
                For Each item As String In Directory.GetFiles(System.IO.Path.Combine(_path, "xl\charts"), "*", IO.SearchOption.TopDirectoryOnly)
                    If IO.Path.GetFileName(item).StartsWith("chartEx") Then
                        _chartnum += 1
                    End If
                Next
                If _Sheet403.Shapes.Count > 0 AndAlso _chartnum > 0 Then
                    For a2 = 1 To _Sheet403.Shapes.Count
                        ' Each shape that is not a chart adds a failing result of its own.
                        If _Sheet403.Shapes.Item(a2).Type = Microsoft.Office.Core.MsoShapeType.msoChart Then
                            Dim _sheetd As Microsoft.Office.Interop.Excel.ChartObject = _Sheet403.Shapes.Item(a2).OLEFormat.Object
                            Dim _Chart As Microsoft.Office.Interop.Excel.Chart = _sheetd.Chart
                            If Directory.Exists(_path) Then


                                ' Every chartEx file number is tried against the same chart
                                ' object. The chart type does not change between passes, so a
                                ' chart with another type leaves on the first pass.
                                For a3 = 1 To _chartnum
                                    'ヒストグラム
                                    If _Chart.ChartType = CType(118, Microsoft.Office.Interop.Excel.XlChartType) Then

                                        ' The type match is the first point. _chartlednum is reset
                                        ' to 0 after any file that falls short, so points never
                                        ' carry over between files.
                                        _chartlednum += 1
                                        ''workbook読み込み
                                        xmlbook.LoadXml(My.Computer.FileSystem.ReadAllText(Path.Combine(_path, "xl\workbook.xml")))
                                        xmldata.LoadXml(My.Computer.FileSystem.ReadAllText(Path.Combine(_path, "xl\charts\chartEx" & a3 & ".xml")))
                                        Dim root As XmlElement = xmlbook.DocumentElement
                                        Dim chartExRoot As XmlElement = xmldata.DocumentElement
                                        Dim definedNames = root.GetElementsByTagName("definedNames")
                                        '系列データ
                                        Dim numDims = chartExRoot.GetElementsByTagName("cx:numDim")
                                        Dim binnings = chartExRoot.GetElementsByTagName("cx:binning")
                                        '階級数
                                        Dim binCounts = chartExRoot.GetElementsByTagName("cx:binCount")
                                        ' If the file has no cx:numDim, numDims(0) is Nothing, and
                                        ' the exception goes to the Catch block.
                                        Dim _numDimValue As String = numDims(0).ChildNodes(0).InnerText


                                        For b1 = 0 To definedNames.Item(0).ChildNodes.Count - 1
                                            ' Only entries named _xlchart.v1.0 are examined. Each
                                            ' one whose text is D3 or D4:D103 adds a point, so two
                                            ' matching entries add two points.
                                            If definedNames.Item(0).ChildNodes(b1).Attributes("name").Value = "_xlchart.v1.0" Then
                                                If definedNames.Item(0).ChildNodes(b1).InnerText = "販売分析!$D$3" OrElse definedNames.Item(0).ChildNodes(b1).InnerText = "販売分析!$D$4:$D$103" Then

                                                    _chartlednum += 1
                                                End If
                                            End If
                                        Next
                                        'グラフオプションの境界値の確認
                                        If binnings.Count <> 0 Then

                                            ' The attributes are compared as exact strings, so a
                                            ' value such as 5000.0 does not match.
                                            If CType(binnings.Item(0), System.Xml.XmlElement).GetAttribute("underflow") = "5000" AndAlso CType(binnings.Item(0), System.Xml.XmlElement).GetAttribute("overflow") = "8000" Then
                                                _chartlednum = _chartlednum + 1


                                            End If
                                        End If
                                        'グラフオプションの階級数
                                        If binnings.Count <> 0 AndAlso binCounts.Count <> 0 Then

                                            If CType(binCounts.Item(0), System.Xml.XmlElement).GetAttribute("val") = "6" Then
                                                _chartlednum += 1

                                            End If
                                        End If
                                        ' Exactly 4 is required, so a file scoring 5 through a
                                        ' second matching defined name does not pass.
                                        If _chartlednum = 4 Then

                                            _Result.AddResult(True)
                                            _haven = True
                                            Exit For
                                        End If
                                        _chartlednum = 0
                                    Else
                                        Exit For
                                    End If


                                Next
                                ' A chart without a full match moves the scan on to the next
                                ' shape, while a match stops the shape scan.
                                If Not _haven Then
                                    'グラフの有り無し確認
                                    Continue For


                                End If
                                Exit For

                            Else
                                _Result.AddResult(False)

                            End If

                        Else
                            _Result.AddResult(False)

                        End If

                    Next

                Else
                    _Result.AddResult(False)

                End If

            Else
                _Result.AddResult(False)
            End If

        Catch ex As Exception
            _Result.AddResult(False)
            logger.Warn("QE03")
        End Try

        logger.Info("QE02")
        Return _Result.IsRight
    End Function

End Class
