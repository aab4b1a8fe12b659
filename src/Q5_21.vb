' Marks a data-validation task on the sheet "店舗". The unpacked worksheet XML is used to confirm
' that the sheet holds exactly one validation rule covering the expected range. Only then is the
' rule's IME mode read through Excel interop on B4:B24. Each failed condition, or any exception,
' adds a false result, and IsRight is returned.
Imports Microsoft.Office.Interop

Public Class Q5_21
    Inherits Q5Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim ret As New clsResult()
        Dim xlBook As Excel.Workbook
        Dim xlSheet As Excel._Worksheet
        Dim folder As String = ""

        Try
            logger.Info("QE01")
            Dim SheetNumber As Integer = findSheetNumber("店舗")

            If SheetNumber > 0 Then
                xlBook = _Excel.App.ActiveWorkbook
                xlSheet = _Excel.App.ActiveWorkbook.Sheets(SheetNumber)

                Dim oDoc As New Xml.XmlDocument()
                Dim oNameTable As Xml.XmlNameTable = oDoc.NameTable
                Dim oNsmgr As New Xml.XmlNamespaceManager(oNameTable)
                AddNamespace(oNsmgr)
                oNsmgr.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")

                folder = IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), _StudyDocumentsFolderName, _StudyFolderName, "__" & xlBook.Name)

                If IO.Directory.Exists(folder) Then
                    ' The sheet number from findSheetNumber selects the worksheet part file inside
                    ' the unpacked folder.
                    oDoc.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(folder, "xl\worksheets\sheet" & SheetNumber & ".xml")))
                    Dim oValid As System.Xml.XmlNodeList = oDoc.DocumentElement.GetElementsByTagName("dataValidation")

                    ' More than one dataValidation element means extra rules exist, which fails
                    ' just like having none.
                    If oValid.Count = 1 Then
                        ' Only the ends of sqref are tested, so "B4:B24" passes, and so would a
                        ' space-separated multi-area list that starts at B4 and ends at B24.
                        If oValid(0).Attributes("sqref").Value.StartsWith("B4") AndAlso oValid(0).Attributes("sqref").Value.EndsWith("B24") Then
                            Dim xlPrefectures As Excel.Range = xlSheet.Range("B4:B24")
                            ' IME mode is read from the live range, because the XML test above
                            ' only settled where the rule applies.
                            ret.AddResult(xlPrefectures.Validation.IMEMode = Excel.XlIMEMode.xlIMEModeOff)
                        Else
                            ret.AddResult(False)
                        End If
                    Else
                        ret.AddResult(False)
                    End If
                Else
                    ret.AddResult(False)
                End If
            Else
                ret.AddResult(False)
            End If
        Catch ex As Exception
            ret.AddResult(False)
            logger.Warn("QE03")
        End Try
        logger.Info("QE02")

        Return ret.IsRight
    End Function
End Class
