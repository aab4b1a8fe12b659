' Marks a pivot-table task by inspecting each pivot table in the active workbook in two ways:
' through the Excel object model and through the saved package XML of the same workbook. For each
' table built on the named source, the code loads its pivotTable part, follows the first
' relationship to its cache part, and counts how many of thirteen expected settings hold. A table
' scoring all thirteen replaces the result with a single True and ends the search. Any other
' scored table adds False, and any exception also adds False.
Imports System.Xml
Imports Microsoft.Office.Interop

Public Class Q3_18
    Inherits Q3Base

    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Dim studyFolderPath As String = ""

        Try
            logger.Info("QE01")

            Dim book As Excel.Workbook = _Excel.App.ActiveWorkbook
            ' Running count of pivot tables seen so far, which doubles as the N in the
            ' pivotTableN.xml part names; tables on the two skipped sheets do not advance it.
            Dim pvtNum As Integer = 0
            For sheetNum = 1 To book.Worksheets.Count
                Dim sheet As Excel.Worksheet = book.Sheets(sheetNum)

                ' Sheets with either of these two names are never searched, and their tables are
                ' not counted.
                If sheet.Name = "チケット売上" OrElse sheet.Name = "試算表" Then Continue For

                Dim pvts As Excel.PivotTables = sheet.PivotTables

                For Each pvt As Excel.PivotTable In pvts
                    pvtNum += 1

                    Dim correctSettingNum As Integer = 0

                    ' Only tables whose source is this named range are scored; other tables still
                    ' advance pvtNum but add no result.
                    If pvt.SourceData = "売上" Then
                        Dim defXmlDoc As New XmlDocument()
                        Dim relXmlDoc As New XmlDocument()
                        Dim cacheXmlDoc As New XmlDocument()

                        Dim defNt As XmlNameTable = defXmlDoc.NameTable
                        Dim relNt As XmlNameTable = relXmlDoc.NameTable
                        Dim cacheNt As XmlNameTable = cacheXmlDoc.NameTable

                        Dim defNsMgr As New XmlNamespaceManager(defNt)
                        Dim relNsMgr As New XmlNamespaceManager(relNt)
                        Dim cacheNsMgr As New XmlNamespaceManager(cacheNt)

                        clsXml.AddNamespace(defNsMgr)
                        clsXml.AddNamespace(relNsMgr)
                        clsXml.AddNamespace(cacheNsMgr)

                        defNsMgr.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")
                        relNsMgr.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")
                        cacheNsMgr.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")

                        ' The folder is the Desktop study folder plus "__" and the workbook name,
                        ' so a book named Book1.xlsx maps to __Book1.xlsx, and it must hold that
                        ' workbook's unpacked parts. If the folder is absent, the table adds no
                        ' result at all.
                        studyFolderPath = IO.Path.Combine(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName), "__" & book.Name)
                        If IO.Directory.Exists(studyFolderPath) Then
                            ' Part numbering is taken to follow pvtNum, so the second counted
                            ' table reads pivotTable2.xml and _rels\pivotTable2.xml.rels.
                            Dim defXmlPath As String = IO.Path.Combine(studyFolderPath, "xl\pivotTables\pivotTable" & pvtNum & ".xml")
                            defXmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(defXmlPath))

                            Dim relXmlPath As String = IO.Path.Combine(studyFolderPath, "xl\pivotTables\_rels\pivotTable" & pvtNum & ".xml.rels")
                            relXmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(relXmlPath))

                            Dim relNodes As XmlNodeList = relXmlDoc.DocumentElement.GetElementsByTagName("Relationship")
                            ' Only the first Relationship is followed; it must point at the cache
                            ' definition, or the cache checks below read the wrong part or throw.
                            Dim relNode As XmlNode = relNodes.Item(0)

                            Dim target As String = relNode.Attributes("Target").Value
                            ' Keeps the text after "pivotCache/", so
                            ' "../pivotCache/pivotCacheDefinition1.xml" becomes
                            ' "pivotCacheDefinition1.xml", which is then joined to the folder's
                            ' xl\pivotCache path.
                            target = Mid(target, InStr(target, "pivotCache/") + Len("pivotCache/"))

                            Dim cacheXmlPath As String = IO.Path.Combine(studyFolderPath, "xl\pivotCache\" & target)
                            cacheXmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(cacheXmlPath))

                            ' The field checks run only when the definition declares exactly nine
                            ' pivot fields, with the attribute text converted for the numeric
                            ' comparison. Otherwise the table can score at most the single cache
                            ' point below and cannot reach thirteen.
                            If defXmlDoc.DocumentElement.GetElementsByTagName("pivotFields").Item(0).Attributes("count").Value = 9 Then
                                Dim pvtFld1 As Excel.PivotField = pvt.PivotFields(1)
                                Dim pvtFld2 As Excel.PivotField = pvt.PivotFields(2)
                                Dim pvtFld3 As Excel.PivotField = pvt.PivotFields(3)
                                Dim pvtFld4 As Excel.PivotField = pvt.PivotFields(4)
                                Dim pvtFld5 As Excel.PivotField = pvt.PivotFields(5)
                                Dim pvtFld6 As Excel.PivotField = pvt.PivotFields(6)
                                Dim pvtFld7 As Excel.PivotField = pvt.PivotFields(7)
                                Dim pvtFld8 As Excel.PivotField = pvt.PivotFields(8)
                                Dim pvtFld9 As Excel.PivotField = pvt.PivotFields(9)

                                ' Fields one to eight must keep these captions and be hidden; only
                                ' the ninth, the month field produced by date grouping, must sit
                                ' in the row area.
                                If pvtFld1.Caption = "月日" AndAlso pvtFld1.Orientation = Excel.XlPivotFieldOrientation.xlHidden Then
                                    correctSettingNum += 1
                                End If
                                If pvtFld2.Caption = "曜日" AndAlso pvtFld2.Orientation = Excel.XlPivotFieldOrientation.xlHidden Then
                                    correctSettingNum += 1
                                End If
                                If pvtFld3.Caption = "大人（人）" AndAlso pvtFld3.Orientation = Excel.XlPivotFieldOrientation.xlHidden Then
                                    correctSettingNum += 1
                                End If
                                If pvtFld4.Caption = "子ども（人）" AndAlso pvtFld4.Orientation = Excel.XlPivotFieldOrientation.xlHidden Then
                                    correctSettingNum += 1
                                End If
                                If pvtFld5.Caption = "入場者計" AndAlso pvtFld5.Orientation = Excel.XlPivotFieldOrientation.xlHidden Then
                                    correctSettingNum += 1
                                End If
                                If pvtFld6.Caption = "大人売上金額" AndAlso pvtFld6.Orientation = Excel.XlPivotFieldOrientation.xlHidden Then
                                    correctSettingNum += 1
                                End If
                                If pvtFld7.Caption = "子ども売上金額" AndAlso pvtFld7.Orientation = Excel.XlPivotFieldOrientation.xlHidden Then
                                    correctSettingNum += 1
                                End If
                                If pvtFld8.Caption = "売上金額" AndAlso pvtFld8.Orientation = Excel.XlPivotFieldOrientation.xlHidden Then
                                    correctSettingNum += 1
                                End If
                                If pvtFld9.Caption = "月 (月日)" AndAlso pvtFld9.Orientation = Excel.XlPivotFieldOrientation.xlRowField Then
                                    correctSettingNum += 1
                                End If

                                ' Exactly one data field with this name earns the point; adding a
                                ' second data field loses it even when the first is right.
                                If defXmlDoc.DocumentElement.GetElementsByTagName("dataField").Count = 1 AndAlso _
                                   defXmlDoc.DocumentElement.GetElementsByTagName("dataField").Item(0).Attributes("name").Value = "合計 / 売上金額" Then
                                    correctSettingNum += 1
                                End If

                                ' A single index into a Range runs along the first row first, so
                                ' items 1 and 2 are the two top-left header cells: the row-label
                                ' header and the data-field header.
                                Dim cell1Value As String = CType(pvt.TableRange1(1), Excel.Range).FormulaLocal.ToString()
                                Dim cell2Value As String = CType(pvt.TableRange1(2), Excel.Range).FormulaLocal.ToString()

                                If cell1Value = "行ラベル" Then
                                    correctSettingNum += 1
                                End If

                                If cell2Value = "合計 / 売上金額" Then
                                    correctSettingNum += 1
                                End If
                            End If

                            ' The cache must contain exactly one rangePr grouped by months. This
                            ' check sits outside the nine-field block, so it runs whatever the
                            ' field count.
                            If cacheXmlDoc.DocumentElement.GetElementsByTagName("rangePr").Count = 1 AndAlso _
                               cacheXmlDoc.DocumentElement.GetElementsByTagName("rangePr").Item(0).Attributes("groupBy").Value = "months" Then
                                correctSettingNum += 1
                            End If

                            ' Thirteen is nine field checks, one data field, two header cells and
                            ' one cache grouping. For example, a table that is right in every way
                            ' except that it is grouped by days scores 12 and adds False.
                            If correctSettingNum = 13 Then
                                ' The failures of the tables before it are dropped.
                                result = New clsResult
                                result.AddResult(True)
                                Exit For
                            Else
                                result.AddResult(False)
                            End If
                        End If
                    End If
                Next
                ' Once a table has fully matched, no further sheets are scanned.
                If result.IsRight Then
                    Exit For
                End If
            Next
        Catch ex As Exception
            ' A missing part, element or attribute surfaces here as an exception and is recorded
            ' as False.
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")

        Return result.IsRight
    End Function

End Class
