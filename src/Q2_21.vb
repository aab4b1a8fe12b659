' Grades pivot table settings on the 希望分析 sheet, partly through Excel's object model and partly by
' reading the pivot XML parts from an unpacked copy of the workbook. Mark first checks that empty
' cells show the string 0. It then loads the cache definition and table definition files and
' requires the cache to refresh on load. It also requires that no xpdl extension marks blank rows
' as inserted by default. A missing sheet, a missing folder or any exception records a failure,
' and the combined result is returned.
Imports System.IO
Imports Microsoft.Office.Interop.Excel

Public Class Q2_21
    Inherits Q2Base

#Region "プロパティー"
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

#End Region

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Dim currentdir As String = ""
        Try
            logger.Info("QE01")

            '処理
            Dim sheetNumber As Integer = findSheetNumber("希望分析")

            If sheetNumber > 0 Then
                Dim xlBook1 As Workbook = _Excel.App.ActiveWorkbook
                Dim ssheet As _Worksheet
                ssheet = xlBook1.Sheets(sheetNumber)

                Dim pivotTable As Microsoft.Office.Interop.Excel.PivotTable =
                    CType(ssheet.PivotTables(1), Microsoft.Office.Interop.Excel.PivotTable)

                ' Both the display flag and the string must match, so an empty NullString fails
                ' even with the flag on.
                result.AddResult(pivotTable.DisplayNullString)
                ''クロス集計表に0が表示される
                result.AddResult(pivotTable.NullString = "0")
                Dim pivotCachedef As New System.Xml.XmlDocument
                Dim pivotTabledef As New System.Xml.XmlDocument

                Dim nametableCachedef As Xml.XmlNameTable = pivotCachedef.NameTable

                Dim nametableTabledef As Xml.XmlNameTable = pivotTabledef.NameTable
                Dim xmlNamespaceCachedef As Xml.XmlNamespaceManager = New Xml.XmlNamespaceManager(nametableCachedef)

                Dim xmlNamespaceTabledef As Xml.XmlNamespaceManager = New Xml.XmlNamespaceManager(nametableTabledef)
                clsXml.AddNamespace(xmlNamespaceCachedef)
                clsXml.AddNamespace(xmlNamespaceTabledef)
                xmlNamespaceCachedef.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")
                xmlNamespaceTabledef.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")

                ' The workbook name prefixed with two underscores names the unpacked folder under
                ' the study folder on the desktop.
                currentdir = Path.Combine(
               System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory),
               clsMos._StudyDocumentsFolderName,
               clsMos._StudyFolderName, "__" & xlBook1.Name)
                If IO.Directory.Exists(currentdir) Then
                    ' Both files are located by the pivot table's CacheIndex. With CacheIndex 1,
                    ' the parts read are pivotCacheDefinition1.xml and pivotTable1.xml.
                    pivotCachedef.LoadXml(My.Computer.FileSystem.ReadAllText(Path.Combine(currentdir, "xl\pivotCache\pivotCacheDefinition" & pivotTable.CacheIndex & ".xml")))

                    pivotTabledef.LoadXml(My.Computer.FileSystem.ReadAllText(Path.Combine(currentdir, "xl\pivotTables\pivotTable" & pivotTable.CacheIndex & ".xml")))

                    Dim pivotCache As System.Xml.XmlElement = pivotCachedef.DocumentElement
                    ' Matches elements whose qualified name is exactly ext. An ext with no child
                    ' nodes makes ChildNodes(0) Nothing, and the resulting exception is recorded
                    ' as a failure.
                    Dim nodes As System.Xml.XmlNodeList = pivotTabledef.DocumentElement.GetElementsByTagName("ext")
                    Dim InsertBlankRowDefault As Boolean = False
                    For Each node As System.Xml.XmlNode In nodes
                        If node.ChildNodes(0).Prefix = "xpdl" Then
                            If node.ChildNodes(0).Attributes.Count > 0 Then
                                For i = 0 To node.ChildNodes(0).Attributes.Count - 1
                                    ' Only the value 1 sets the flag. An attribute of 0, or no
                                    ' such attribute, leaves it False and passes the later check.
                                    If node.ChildNodes(0).Attributes(i).Name = "InsertBlankRowDefault" Then
                                        If node.ChildNodes(0).Attributes(i).Value = "1" Then
                                            InsertBlankRowDefault = True
                                        End If
                                    End If

                                Next
                            End If

                        End If
                    Next
                    ' refreshOnLoad is read from the cache definition's root element. A missing
                    ' attribute gives an empty string and fails.
                    result.AddResult(pivotCache.GetAttribute("refreshOnLoad") = "1")
                    result.AddResult(InsertBlankRowDefault = False)
                Else
                    result.AddResult(False)
                End If
            Else
                result.AddResult(False)
            End If

        Catch ex As Exception
            result.AddResult(False)
            logger.Warn("QE03")
        End Try

        logger.Info("QE02")

        Return result.IsRight
    End Function

End Class
