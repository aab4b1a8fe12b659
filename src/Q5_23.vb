' Marks date grouping in the pivot table on "関東分析". The first pivot table's CacheIndex picks the
' pivot cache definition part in the unpacked copy of the workbook. That XML must contain exactly
' one rangePr element, and its groupBy must be "quarters". Failures and exceptions add a false
' result, and IsRight is returned.
Imports Microsoft.Office.Interop

Public Class Q5_23
    Inherits Q5Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim ret As New clsResult()
        Dim xlBook As Excel.Workbook
        Dim xlPivot As Excel.PivotTable
        Dim folder As String = ""

        Try
            logger.Info("QE01")
            Dim SheetNumber As Integer = findSheetNumber("関東分析")

            If SheetNumber > 0 Then
                xlBook = _Excel.App.ActiveWorkbook

                ' Only the first pivot table on the sheet is examined; if the sheet has none, the
                ' call raises and the Catch records a failure.
                xlPivot = CType(_Excel.App.ActiveWorkbook.Sheets(SheetNumber), Excel._Worksheet).PivotTables(1)

                Dim oDoc As New Xml.XmlDocument()
                Dim oNameTable As Xml.XmlNameTable = oDoc.NameTable
                Dim oNsmgr As New Xml.XmlNamespaceManager(oNameTable)
                AddNamespace(oNsmgr)
                oNsmgr.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")

                folder = IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), _StudyDocumentsFolderName, _StudyFolderName, "__" & xlBook.Name)

                If IO.Directory.Exists(folder) Then
                    ' CacheIndex links the pivot table to its cache, so cache 2 is read from
                    ' pivotCacheDefinition2.xml.
                    oDoc.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(folder, "xl\pivotCache\pivotCacheDefinition" & xlPivot.CacheIndex & ".xml")))
                    Dim rangePrList As System.Xml.XmlNodeList = oDoc.DocumentElement.GetElementsByTagName("rangePr")
                    ' Zero rangePr elements means no field is grouped, and more than one means
                    ' several grouped fields; both fail.
                    If Not rangePrList.Count = 1 Then
                        ret.AddResult(False)
                        ' Jumps past the Catch to the closing log line, so the failure is returned
                        ' without further checks.
                        GoTo BAIL
                    End If
                    ret.AddResult(rangePrList.Item(0).Attributes("groupBy").Value = "quarters")
                Else
                    ret.AddResult(False)
                End If
            Else
                ret.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            ret.AddResult(False)
        End Try
BAIL:
        logger.Info("QE02")

        Return ret.IsRight
    End Function
End Class
