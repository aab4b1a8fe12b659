' Marks a scenario exercise by checking two sheets located by name, "輸送コスト" and "シナリオ情報". The data
' sheet's scenarios are read from its worksheet XML inside an unpacked copy of the active workbook
' under the desktop study folders. The summary sheet is read live through Excel interop. Every
' check is pushed into one clsResult, any exception adds a failing result instead of propagating,
' and the method returns IsRight from that object.
Imports Microsoft.Office.Interop

Public Class Q5_20
    Inherits Q5Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim ret As New clsResult()
        Dim xlBook As Excel.Workbook
        Dim xlDataSheet, xlInfoSheet As Excel._Worksheet
        Dim folder As String = ""

        Dim CountA As Integer = 0
        Dim CountB As Integer = 0

        Try
            logger.Info("QE01")

            ' A sheet counts as found only when findSheetNumber returns more than zero; the data
            ' sheet number is also reused to name the worksheet XML part.
            Dim SheetNumberData As Integer = findSheetNumber("輸送コスト")
            Dim SheetNumberInfo As Integer = findSheetNumber("シナリオ情報")

            If SheetNumberData > 0 AndAlso SheetNumberInfo > 0 Then
                xlBook = _Excel.App.ActiveWorkbook
                xlDataSheet = _Excel.App.ActiveWorkbook.Sheets(SheetNumberData)

                Dim oDoc As New Xml.XmlDocument()
                Dim oNameTable As Xml.XmlNameTable = oDoc.NameTable
                Dim oNsmgr As New Xml.XmlNamespaceManager(oNameTable)
                AddNamespace(oNsmgr)
                oNsmgr.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")

                ' The unpacked workbook contents are expected in a folder named "__" plus the
                ' workbook name; without it the scenario checks fail, but the summary sheet is
                ' still checked below.
                folder = IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), _StudyDocumentsFolderName, _StudyFolderName, "__" & xlBook.Name)

                If IO.Directory.Exists(folder) Then
                    oDoc.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(folder, "xl\worksheets\sheet" & SheetNumberData & ".xml")))
                    Dim oScenarios As System.Xml.XmlNodeList = oDoc.DocumentElement.GetElementsByTagName("scenarios")

                    ' Exactly two scenario entries are required; a missing scenarios element leads
                    ' to an exception, which the Catch turns into a failure.
                    If oScenarios(0).ChildNodes.Count = 2 Then
                        ' The sqref attribute of the scenarios element must be exactly "G8".
                        ret.AddResult(oScenarios(0).Attributes("sqref").Value = "G8")

                        For i = 0 To oScenarios(0).ChildNodes.Count - 1
                            Dim val As String = oScenarios(0).ChildNodes(i).Attributes("name").Value
                            ' Keeps the first four characters and narrows the rest, so a
                            ' full-width suffix as in "シナリオＡ" becomes "シナリオA" while the katakana
                            ' prefix is left as it is; a name shorter than four characters makes
                            ' Substring throw and ends in the Catch.
                            val = Strings.Left(val, 4) & StrConv(val.Substring(4, val.Length - 4), VbStrConv.Narrow)

                            ' CountA gets one for the scenario itself plus one per matching input
                            ' cell, so scenario A with D4=300, D5=0 and D6=200 reaches 1+3=4; any
                            ' other cell or value adds a failure.
                            If val = "シナリオA" Then
                                CountA += 1
                                For j = 0 To oScenarios(0).ChildNodes(i).ChildNodes.Count - 1
                                    If (oScenarios(0).ChildNodes(i).ChildNodes(j).Attributes("r").Value = "D4" AndAlso oScenarios(0).ChildNodes(i).ChildNodes(j).Attributes("val").Value = "300") _
                                        OrElse (oScenarios(0).ChildNodes(i).ChildNodes(j).Attributes("r").Value = "D5" AndAlso oScenarios(0).ChildNodes(i).ChildNodes(j).Attributes("val").Value = "0") _
                                        OrElse (oScenarios(0).ChildNodes(i).ChildNodes(j).Attributes("r").Value = "D6" AndAlso oScenarios(0).ChildNodes(i).ChildNodes(j).Attributes("val").Value = "200") Then
                                        CountA += 1
                                    Else
                                        ret.AddResult(False)
                                    End If
                                    ' Stops scanning this scenario's cells as soon as ret no
                                    ' longer reports right.
                                    If Not ret.IsRight Then Exit For
                                Next
                            ElseIf val = "シナリオB" Then
                                ' Scenario B is counted the same way, expecting D4=0, D5=300 and
                                ' D6=200.
                                CountB += 1
                                For j = 0 To oScenarios(0).ChildNodes(i).ChildNodes.Count - 1
                                    If (oScenarios(0).ChildNodes(i).ChildNodes(j).Attributes("r").Value = "D4" AndAlso oScenarios(0).ChildNodes(i).ChildNodes(j).Attributes("val").Value = "0") _
                                        OrElse (oScenarios(0).ChildNodes(i).ChildNodes(j).Attributes("r").Value = "D5" AndAlso oScenarios(0).ChildNodes(i).ChildNodes(j).Attributes("val").Value = "300") _
                                        OrElse (oScenarios(0).ChildNodes(i).ChildNodes(j).Attributes("r").Value = "D6" AndAlso oScenarios(0).ChildNodes(i).ChildNodes(j).Attributes("val").Value = "200") Then
                                        CountB += 1
                                    Else
                                        ret.AddResult(False)
                                    End If
                                    If Not ret.IsRight Then Exit For
                                Next
                            End If
                        Next
                        ' Both counts must be exactly 4, so two entries of the same scenario
                        ' (counts 8 and 0) or a scenario missing one input cell (count 3) fail.
                        ret.AddResult(CountA = 4 AndAlso CountB = 4)
                    Else
                        ret.AddResult(False)
                    End If
                Else
                    ret.AddResult(False)
                End If

                ' Formula on a constant cell returns its text, so the summary values are compared
                ' as strings such as "300".
                xlInfoSheet = _Excel.App.ActiveWorkbook.Sheets(SheetNumberInfo)
                ret.AddResult(xlInfoSheet.Range("E3").Formula = "シナリオA" _
                    AndAlso xlInfoSheet.Range("F3").Formula = "シナリオB" _
                    AndAlso xlInfoSheet.Range("E6").Formula = "300" _
                    AndAlso xlInfoSheet.Range("E7").Formula = "0" _
                    AndAlso xlInfoSheet.Range("E8").Formula = "200" _
                    AndAlso xlInfoSheet.Range("F6").Formula = "0" _
                    AndAlso xlInfoSheet.Range("F7").Formula = "300" _
                    AndAlso xlInfoSheet.Range("F8").Formula = "200")
            Else
                ret.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            ret.AddResult(False)
        End Try
        logger.Info("QE02")

        Return ret.IsRight
    End Function
End Class
