' Grades a sheet-protection task on the 会員名簿 sheet in three stages that feed one clsResult. First,
' the interop Protection object must show contents, scenarios and drawing objects protected, free
' cell selection, filtering allowed and every other permission denied. Next, the sheet's XML in
' the unpacked workbook copy must carry hashValue and saltValue on sheetProtection, which shows a
' password was set. Only if everything so far passed does it unprotect with the expected password
' and then protect the sheet again.
Imports Microsoft.Office.Interop.Excel
Public Class Q4_09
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
            Dim targetSheetIndex As Integer = findSheetNumber("会員名簿")
            If targetSheetIndex > 0 Then
                With _Excel.App.ActiveWorkbook
                    Dim targetSheet As _Worksheet = CType(.Sheets(targetSheetIndex), _Worksheet)
                    result.AddResult(targetSheet.ProtectContents)
                    result.AddResult(targetSheet.EnableSelection = XlEnableSelection.xlNoRestrictions)
                    ' Filtering is the one permission that must be granted; every Allow flag that
                    ' follows must be off.
                    result.AddResult(targetSheet.Protection.AllowFiltering)
                    result.AddResult(targetSheet.Protection.AllowDeletingColumns = False)
                    result.AddResult(targetSheet.Protection.AllowDeletingRows = False)
                    result.AddResult(targetSheet.Protection.AllowFormattingCells = False)
                    result.AddResult(targetSheet.Protection.AllowFormattingColumns = False)
                    result.AddResult(targetSheet.Protection.AllowFormattingRows = False)
                    result.AddResult(targetSheet.Protection.AllowInsertingColumns = False)
                    result.AddResult(targetSheet.Protection.AllowInsertingHyperlinks = False)
                    result.AddResult(targetSheet.Protection.AllowInsertingRows = False)
                    result.AddResult(targetSheet.Protection.AllowSorting = False)
                    result.AddResult(targetSheet.Protection.AllowUsingPivotTables = False)
                    result.AddResult(targetSheet.ProtectScenarios)
                    result.AddResult(targetSheet.ProtectDrawingObjects)

                    Dim xmlDocument As New Xml.XmlDocument
                    Dim nameTable As Xml.XmlNameTable = xmlDocument.NameTable
                    Dim nsmgr As New Xml.XmlNamespaceManager(nameTable)
                    'Add the namespaces used in the xml file to the with the prefix used in the file 
                    clsXml.AddNamespace(nsmgr)
                    nsmgr.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")
                    ' 展開されたフォルダ
                    folder = IO.Path.Combine(IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName), "__" & .Name)
                    If IO.Directory.Exists(folder) Then
                        ' The XML file is chosen by the same index findSheetNumber returned, so
                        ' the Nth sheet reads sheetN.xml. If sheetProtection is missing, Item(0)
                        ' is Nothing and the attribute access throws into the outer Catch.
                        xmlDocument.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(folder, "xl\worksheets\sheet" & targetSheetIndex & ".xml")))
                        Dim sheetProtection As Xml.XmlNodeList = xmlDocument.DocumentElement.GetElementsByTagName("sheetProtection")
                        If (Not IsNothing(sheetProtection.Item(0).Attributes("hashValue")) AndAlso Not IsNothing(sheetProtection.Item(0).Attributes("saltValue"))) Then
                            result.AddResult(True)
                        Else
                            result.AddResult(False)
                        End If

                        ' IsRight is consulted mid-run, so the password test is skipped once any
                        ' earlier check has failed.
                        If result.IsRight Then
                            Try
                                ' A wrong password makes Unprotect throw, and the inner Catch
                                ' records False without reaching the outer handler.
                                targetSheet.Unprotect("abc")
                                If Not targetSheet.ProtectContents Then
                                    result.AddResult(True) ' 保護が解除できる場合は、過去に設定ができていることの証明
                                    ' The sheet is protected again straight away with filtering
                                    ' allowed, so grading does not leave the workbook unprotected.
                                    targetSheet.Protect("abc", AllowFiltering:=True)
                                End If
                            Catch ex As Exception
                                result.AddResult(False)
                            End Try
                        End If
                    Else
                        result.AddResult(False)
                    End If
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
