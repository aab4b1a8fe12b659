Imports System.Xml
Imports Excel = Microsoft.Office.Interop.Excel
Imports VBIDE = Microsoft.Vbe.Interop
#Region "Task2"
Public Class Q2_10
  Inherits Q2Base
  Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
  Protected Overrides Function Mark() As Boolean

        '結果確認用結果セット
        Dim res As clsResult = New clsResult()
        Dim ret As String = ""
        Try
            logger.Info("QE01")
            Dim sheetNumber As Integer = 0
            '★取得対象のシート番号を取得★
            sheetNumber = findSheetNumber("開催日")
            If sheetNumber > 0 Then
                Dim work_sheet As Microsoft.Office.Interop.Excel._Worksheet
                work_sheet = _Excel.App.ActiveWorkbook.Sheets(sheetNumber)
                For row As Integer = 4 To 35
                    ' Row 4, for example, accepts =WEEKDAY(B4,2), =WEEKDAY(B4,11) or the same two
                    ' with the structured reference; types 2 and 11 both number Monday as 1 and
                    ' Sunday as 7.
                    res.AddResult(clsExcelQuest.CompFormula(work_sheet.Range("C" & row).Formula, "=WEEKDAY(B" & row & ",2)") _
                                  OrElse clsExcelQuest.CompFormula(work_sheet.Range("C" & row).Formula, "=WEEKDAY(B" & row & ",11)") _
                                  OrElse clsExcelQuest.CompFormula(work_sheet.Range("C" & row).Formula, "=WEEKDAY([@開催日],2)") _
                                  OrElse clsExcelQuest.CompFormula(work_sheet.Range("C" & row).Formula, "=WEEKDAY([@開催日],11)"))
                    ' Each pass checks the formatting of the next row's C cell, so formatting is
                    ' checked for C5 to C35 but never for C4. At row 35 the cell below, C36, must
                    ' have no formula, so the column must not run past row 35.
                    If row <> 35 Then
                        '最終行ではない場合、次の行の書式を確認する
                        res.AddResult(work_sheet.Range("C" & row + 1).Font.Color = 0)
                        ' All eight borders must have no line style, yet the top edge must still
                        ' report thin weight.
                        res.AddResult(work_sheet.Range("C" & row + 1).Borders(Excel.XlBordersIndex.xlDiagonalDown).LineStyle = Excel.XlLineStyle.xlLineStyleNone AndAlso
                             work_sheet.Range("C" & row + 1).Borders(Excel.XlBordersIndex.xlDiagonalUp).LineStyle = Excel.XlLineStyle.xlLineStyleNone AndAlso
                             work_sheet.Range("C" & row + 1).Borders(Excel.XlBordersIndex.xlEdgeBottom).LineStyle = Excel.XlLineStyle.xlLineStyleNone AndAlso
                             work_sheet.Range("C" & row + 1).Borders(Excel.XlBordersIndex.xlEdgeLeft).LineStyle = Excel.XlLineStyle.xlLineStyleNone AndAlso
                             work_sheet.Range("C" & row + 1).Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle = Excel.XlLineStyle.xlLineStyleNone AndAlso
                             work_sheet.Range("C" & row + 1).Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle = Excel.XlLineStyle.xlLineStyleNone AndAlso
                             work_sheet.Range("C" & row + 1).Borders(Excel.XlBordersIndex.xlInsideHorizontal).LineStyle = Excel.XlLineStyle.xlLineStyleNone AndAlso
                             work_sheet.Range("C" & row + 1).Borders(Excel.XlBordersIndex.xlInsideVertical).LineStyle = Excel.XlLineStyle.xlLineStyleNone AndAlso
                             work_sheet.Range("C" & row + 1).Borders(Excel.XlBordersIndex.xlEdgeTop).Weight = Excel.XlBorderWeight.xlThin)
                        res.AddResult(work_sheet.Range("C" & row + 1).HorizontalAlignment = Excel.XlHAlign.xlHAlignGeneral)
                        res.AddResult(work_sheet.Range("C" & row + 1).VerticalAlignment = Excel.XlVAlign.xlVAlignCenter)
                        ' With that numbering 6 and 7 are Saturday and Sunday, so those become 休日,
                        ' and a blank weekday number gives a blank. This check runs only for rows
                        ' 4 to 34.
                        res.AddResult(clsExcelQuest.CompFormula(work_sheet.Range("D" & row).Formula, "=IF([@曜日番号]="""",""""," &
                             "IF([@曜日番号]>=6,""休日"",""平日""))"))

                    Else
                        '最終行の場合は値の確認のみ
                        res.AddResult(work_sheet.Range("C" & row + 1).Formula = "")
                    End If
                Next

            Else
                res.AddResult(False)
            End If
        Catch ex As Exception
            res.AddResult(False)
            logger.Warn("QE03")
        Finally
            clsExcelQuest.DeleteExcelXML(ret)
        End Try

        logger.Info("QE02")
        Return res.IsRight
    End Function

End Class
Public Class Q2_11
  Inherits Q2Base
  Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
  Protected Overrides Function Mark() As Boolean

        '結果確認用結果セット
        Dim res As clsResult = New clsResult()
        Try
            logger.Info("QE01")

            Dim sheetNumber As Integer = 0
            '★取得対象のシート番号を取得★                                       
            sheetNumber = findSheetNumber("売上")

            'シートが見つかった場合
            If sheetNumber > 0 Then
                Dim work_sheet As Microsoft.Office.Interop.Excel._Worksheet
                work_sheet = _Excel.App.ActiveWorkbook.Sheets(sheetNumber)

                'WorkSheetに資料があった場合にのみチェック処理を実行
                If (work_sheet.Shapes.Count > 0) Then
                    Dim chartCount As Integer = work_sheet.Shapes.Count
                    For index As Integer = 1 To chartCount
                        ' cnt restarts for every shape, so all three conditions must hold for the
                        ' same chart; the first such chart adds the only passing result and ends
                        ' the search.
                        Dim cnt As Integer = 0
                        If work_sheet.Shapes.Item(index).Type = Microsoft.Office.Core.MsoShapeType.msoChart Then
                            Dim chart_obj As Microsoft.Office.Interop.Excel.Chart = CType(work_sheet.Shapes.Item(index).OLEFormat.Object, Microsoft.Office.Interop.Excel.ChartObject).Chart
                            ' The field checks read whichever pivot table is first on this sheet,
                            ' whatever chart is being looked at.
                            Dim pivotTable As Microsoft.Office.Interop.Excel.PivotTable = work_sheet.PivotTables(1)
                            If CType(chart_obj.SeriesCollection(1), Microsoft.Office.Interop.Excel.Series).ChartType = Microsoft.Office.Interop.Excel.XlChartType.xlBarClustered Then
                                cnt = cnt + 1
                            End If
                            ' Exactly one row field, captioned 区分, is required.
                            If pivotTable.RowFields().item(1).caption = "区分" AndAlso
                                pivotTable.RowFields().count = 1 Then
                                cnt = cnt + 1
                            End If
                            If pivotTable.ColumnFields().item(1).caption = "地区" AndAlso
                                pivotTable.ColumnFields().count = 1 Then
                                cnt = cnt + 1
                            End If
                        End If
                        If cnt = 3 Then
                            res.AddResult(True)
                            Exit For
                        End If
                    Next
                End If
            Else
                res.AddResult(False)
            End If

        Catch ex As Exception
            ' Any interop error, such as the sheet having no pivot table, is recorded as a
            ' failure.
            res.AddResult(False)
            logger.Warn("QE03")
        End Try

        logger.Info("QE02")
        Return res.IsRight
    End Function
End Class
Public Class Q2_12
  Inherits Q2Base
  Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
  Protected Overrides Function Mark() As Boolean

        '結果確認用結果セット
        Dim res As clsResult = New clsResult()
        Dim ret As String = ""
        Try
            logger.Info("QE01")

            Dim sheetNumber As Integer = 0
            '★取得対象のシート番号を取得★                                       
            sheetNumber = findSheetNumber("受講料別")

            'シートが見つかった場合
            If sheetNumber > 0 Then
                Dim work_sheet As Microsoft.Office.Interop.Excel._Worksheet
                work_sheet = _Excel.App.ActiveWorkbook.Sheets(sheetNumber)
                Dim pivotTable As Microsoft.Office.Interop.Excel.PivotTable = work_sheet.PivotTables(1)
                Dim cnt As Integer = pivotTable.RowRange.Count
                Dim num As Integer = 3000

                ' Row 1 and the last row of the row range are not compared; with cnt 5 the loop
                ' reads rows 2 to 4.
                For row As Integer = 2 To cnt - 1
                    Dim cellValue As String = CType(pivotTable.TableRange1(row, 1), Microsoft.Office.Interop.Excel.Range).FormulaLocal.ToString
                    If (String.IsNullOrEmpty(cellValue) = False) Then
                        Dim cd As String() = Split(cellValue, "-")
                        ' Only the lower bound of the first label is compared; from row 3 the
                        ' whole label must match, e.g. row 3 must read 4000-4999.
                        If (row = 2) Then
                            '最初にくる行の始まり値が3000であることを確認
                            res.AddResult(cd(0) = "3000")
                        Else
                            '2行目以降の行条件が1000間隔で増えていることを確認
                            res.AddResult(cellValue = num & "-" & num + 999)
                        End If
                    End If
                    ' num advances on every row, even a blank one, so row r must hold the group
                    ' starting at 3000 + 1000 * (r - 2).
                    num = num + 1000
                Next

                Dim reportXML As XmlDocument = New XmlDocument()
                Dim xmlNameTable As XmlNameTable = reportXML.NameTable
                Dim _xnsmgr As XmlNamespaceManager = New XmlNamespaceManager(xmlNameTable)
                clsXml.AddNamespace(_xnsmgr)
                _xnsmgr.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")
                ' The grouping limits are read from the workbook's XML parts in the folder ret
                ' names. An empty ret ends marking with a fail before the closing log line.
                ret = clsExcelQuest.WriteExcelXML(_Excel.App)

                If ret.Length <= 0 Then Return False

                reportXML.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(ret, "xl\pivotCache\pivotCacheDefinition1.xml")))
                ' Only the first rangePr in the first pivot cache definition is read; the grouping
                ' must end at 5500 and step by 1000.
                res.AddResult(reportXML.DocumentElement.GetElementsByTagName("rangePr").Item(0).Attributes("endNum").Value = "5500")
                res.AddResult(reportXML.DocumentElement.GetElementsByTagName("rangePr").Item(0).Attributes("groupInterval").Value = "1000")
            Else
                res.AddResult(False)
            End If

        Catch ex As Exception
            res.AddResult(False)
            logger.Warn("QE03")
        End Try

        logger.Info("QE02")
        Return res.IsRight
    End Function
End Class
Public Class Q2_13
  Inherits Q2Base
  Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
  Protected Overrides Function Mark() As Boolean

        '結果確認用結果セット
        Dim res As clsResult = New clsResult()
        Dim sheetNumber As Integer = 0
        ' Expected displayed text of C4 to C48 in order, 45 entries indexed by row - 4; row 4 must
        ' show Apr-2022 and row 17 Sep-2022.
        Dim dateArrayList As String() = {
        "Apr-2022", "Apr-2023", "Apr-2023", "Apr-2023", "Apr-2023", "Apr-2021", "Apr-2021", "Apr-2022", "Apr-2023", "Apr-2023",
        "Apr-2023", "Apr-2024", "Apr-2021", "Sep-2022", "Apr-2022", "Apr-2023", "Apr-2021", "Apr-2021", "Apr-2021", "Apr-2022",
        "Apr-2022", "Apr-2022", "Apr-2023", "Apr-2023", "Apr-2023", "Apr-2023", "Apr-2024", "Apr-2024", "Apr-2021", "Apr-2021",
        "Apr-2021", "Apr-2021", "Apr-2022", "Apr-2022", "Apr-2022", "Apr-2023", "Apr-2023", "Apr-2023", "Apr-2023", "Apr-2023",
        "Apr-2024", "Apr-2022", "Apr-2023", "Apr-2023", "Apr-2024"}

        Try
            logger.Info("QE01")

            '★取得対象のシート番号を取得★
            sheetNumber = findSheetNumber("留学希望者")

            'シートが見つかった場合
            If sheetNumber > 0 Then
                Dim work_sheet As Microsoft.Office.Interop.Excel._Worksheet
                work_sheet = _Excel.App.ActiveWorkbook.Sheets(sheetNumber)
                Dim intChangeFrom As Integer = 0
                Dim destination As String = Replace(work_sheet.Range("C4").Formula, " ", "")
                Dim target As String = work_sheet.Range("C4").NumberFormat
                ' C4's format picks which of the four accepted formats every row must then share.
                ' Any other format leaves intChangeFrom at 0, so only the displayed text is
                ' compared.
                Select Case target
                    Case "mmm-yyyy"
                        intChangeFrom = 1
                    Case "[$-409]mmm-yyyy;@"
                        intChangeFrom = 2
                    Case "[$-409]mmm-yyyy"
                        intChangeFrom = 3
                    Case "mmm-yyyy;@"
                        intChangeFrom = 4
                End Select

                'row=4から48
                For row As Integer = 4 To 48
                    '値の種類でNumberFormatの値が異なるので切り替える
                    Select Case intChangeFrom
                        Case 1
                            res.AddResult(work_sheet.Range("C" & row).NumberFormat = "mmm-yyyy")
                        Case 2
                            res.AddResult(work_sheet.Range("C" & row).NumberFormat = "[$-409]mmm-yyyy;@")
                        Case 3
                            res.AddResult(work_sheet.Range("C" & row).NumberFormat = "[$-409]mmm-yyyy")
                        Case 4
                            res.AddResult(work_sheet.Range("C" & row).NumberFormat = "mmm-yyyy;@")
                    End Select

                    ' Text is what Excel displays, so a different format or a column too narrow
                    ' changes it even when the stored date is right.
                    res.AddResult(work_sheet.Range("C" & row).Text.Equals(dateArrayList(row - 4)))
                    'trueの間だけチェックする
                    If Not res.IsRight Then
                        Exit For
                    End If
                Next
                '範囲は全て数値形式である
                If res.IsRight Then
                    ' For a multi-cell range, NumberFormat reads General only when every cell in
                    ' it is General.
                    res.AddResult(work_sheet.Range("B4:B48").NumberFormat = "General")
                    res.AddResult(work_sheet.Range("D4:D48").NumberFormat = "General")
                End If
            Else
                res.AddResult(False)
            End If
        Catch ex As Exception
            res.AddResult(False)
            logger.Warn("QE03")
        End Try
        logger.Info("QE02")
        Return res.IsRight
    End Function

End Class
#End Region
