' Marks a worksheet's protection by reading the sheet's XML from an extracted copy of the
' workbook, then testing the protection through Excel. The XML supplies the protected range's
' name, address, algorithm attribute and count, plus the sheet's hash and salt. Only if those
' checks pass is the edit range unlocked with a password, and the sheet is unprotected and
' re-protected when bFlg holds. Alerts and screen updating are off during marking and are restored
' in Finally, along with the active sheet.
Imports System.Xml
Imports System.IO
Imports log4net
Imports Microsoft.Office.Interop

Public Class Q5_19
    Inherits Q5Base

    Dim logger As ILog

    Public Sub New()
        MyBase.New()

        logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    End Sub


    Protected Overrides Function Mark() As Boolean
        '****************************************************************************

        Dim OriginalIdx As Integer
        Dim mr As New clsResult()
        Dim bFlg As Boolean = True
        Dim bookDir As String = ""
        Dim DispAlert As Boolean = True

        logger.Info("QE01")
        Try

            Dim intIdx As Integer = findSheetNumber("出庫")

            Dim wb As Excel.Workbook = _Excel.App.ActiveWorkbook
            Dim wssum As Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets(intIdx)
            ' The active sheet and alert setting are captured before anything changes, so Finally
            ' can restore them even when marking throws.
            OriginalIdx = wb.ActiveSheet.Index
            DispAlert = _Excel.App.DisplayAlerts
            _Excel.App.DisplayAlerts = False
            If intIdx > 0 Then


                _Excel.App.ScreenUpdating = False

                wssum.Activate()

                Dim xmlDoc As XmlDocument = New XmlDocument

                Dim xNameTable As XmlNameTable = xmlDoc.NameTable
                Dim xns As XmlNamespaceManager = New XmlNamespaceManager(xNameTable)
                clsXml.AddNamespace(xns)
                xns.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")


                ' The extracted package sits in the study folder under a double underscore plus
                ' the workbook name. The part is chosen by sheet position, so index 3 reads
                ' xl\worksheets\sheet3.xml.
                bookDir = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName, "__" & wb.Name)
                'xmlファイル読み込み
                xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(Path.Combine(bookDir, "xl\worksheets\sheet" & intIdx & ".xml")))
                Dim par As XmlElement = xmlDoc.DocumentElement
                Dim sheetProtectionNodes As XmlNodeList = par.GetElementsByTagName("sheetProtection")
                Dim protectedRangesNodes As XmlNodeList = par.GetElementsByTagName("protectedRanges")
                Dim sheetViewNodes As XmlNodeList = par.GetElementsByTagName("sheetView")
                If sheetProtectionNodes Is Nothing AndAlso sheetViewNodes Is Nothing Then
                    bFlg = False
                Else
                    ' Only the first range under the first protectedRanges element is examined;
                    ' its address must be exactly C4:N8 and it must be the only one.
                    mr.AddResult(protectedRangesNodes.Item(0).ChildNodes(0).Attributes("name").Value =
                            "データ範囲")
                    mr.AddResult(protectedRangesNodes.Item(0).ChildNodes(0).Attributes("sqref").Value =
                            "C4:N8")
                    mr.AddResult(Not IsNothing(protectedRangesNodes.Item(0).ChildNodes(0).Attributes("algorithmName")))
                    mr.AddResult(protectedRangesNodes.Item(0).ChildNodes.Count = 1)
                    If sheetProtectionNodes.Item(0).Attributes("hashValue").Value Is Nothing AndAlso sheetProtectionNodes.Item(0).Attributes("saltValue").Value Is Nothing Then
                        bFlg = False
                    End If
                    mr.AddResult(bFlg)

                End If

                If mr.IsRight Then
                    Try
                        ' Unlocking the edit range tests that the expected password was set on it;
                        ' a wrong password throws and records a failure.
                        wssum.Protection.AllowEditRanges(1).Unprotect("123")
                    Catch ex As Exception
                        mr.AddResult(False)
                    End Try

                End If

                If bFlg Then
                    Try
                        wssum.Unprotect("123")

                        ' A successful Unprotect leaves ProtectContents False, which passes, and
                        ' the sheet is protected again with the same password so the workbook is
                        ' left as found.
                        If wssum.ProtectContents = False Then
                            mr.AddResult(True)
                            wssum.Protect("123")
                        End If


                    Catch ex As Exception
                        mr.AddResult(False)
                    End Try
                End If

            End If

        Catch ex As Exception
CMN_CATCH_FUN:
            logger.Warn("QE03")

            mr.AddResult(False)

        Finally
            Try
                ' Restore errors are ignored so they cannot change the mark.
                _Excel.App.ActiveWorkbook.Sheets(OriginalIdx).Activate()
                _Excel.App.ScreenUpdating = True
                _Excel.App.DisplayAlerts = DispAlert
            Catch ex As Exception

            End Try
        End Try

        logger.Info("QE02")
        Return mr.IsRight


        '****************************************************************************

    End Function
End Class
