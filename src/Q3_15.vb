' Checks the workbook's calculation mode by reading xl\workbook.xml from an unpacked copy of the
' workbook, rather than asking Excel. The copy sits in a "__"-prefixed folder under the study
' folders on the desktop, and if that folder is missing the question fails. The calcPr element's
' calcMode must be "autoNoTable", the setting for automatic calculation except data tables.
Imports System.IO
Imports System.Reflection
Imports Ionic.Zip
Imports Microsoft.Office.Interop

Public Class Q3_15
    Inherits Q3Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' 固有の採点処理
    ''' </summary>
    ''' <returns></returns>
    Protected Overrides Function Mark() As Boolean
        Dim wRes As New clsResult()
        Dim wBook As Excel.Workbook
        Dim wTempPath As String = ""

        Try
            logger.Info("QE01")
            wBook = _Excel.App.ActiveWorkbook
            Dim wreg As New Xml.XmlDocument 'XMLファイルを扱うクラス
            Dim wmg As Xml.XmlNameTable = wreg.NameTable '名前空間を扱うクラス
            Dim nsmgr As New Xml.XmlNamespaceManager(wmg)
            'XmlNameTableを使用してXmlNamespaceManagerのインスタンスを作成する。
            clsXml.AddNamespace(nsmgr)
            nsmgr.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")

            wTempPath = Path.Combine(Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName), "__" &
                                                               wBook.Name)
            If Directory.Exists(wTempPath) Then

                wreg.LoadXml(My.Computer.FileSystem.ReadAllText(
                             Path.Combine(wTempPath,
                                          "xl\workbook.xml")))
                ' Only the first calcPr element is read. If none exists, Item(0) gives Nothing,
                ' GetAttribute throws, and the Catch records false.
                Dim calcPrElement As Xml.XmlElement = wreg.DocumentElement.GetElementsByTagName("calcPr").Item(0)
                ' If the calcMode attribute is absent, the value does not match and the check
                ' fails.
                wRes.AddResult(calcPrElement.GetAttribute("calcMode") = "autoNoTable")
            Else
                wRes.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            wRes.AddResult(False)
        End Try
        logger.Info("QE02")

        Return wRes.IsRight

    End Function

End Class
