' Checks that the active workbook is set to manual calculation. It does this by reading
' workbook.xml from a folder on the desktop rather than asking Excel. The folder location is
' derived from the workbook's name. A missing folder, a missing calcPr element or any read error
' records False.
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' superior_022_15 のためのクラス
''' </summary>
Public Class Q4_21
    Inherits Q4Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Dim sWorkPath As String = ""
        Try
            logger.Info("QE01")
            Dim _wb As Excel.Workbook = _Excel.App.ActiveWorkbook

            'workbook.xmlの読み込み
            Dim _xml As New Xml.XmlDocument()
            Dim nt As Xml.XmlNameTable = _xml.NameTable
            Dim nspm As New Xml.XmlNamespaceManager(nt)
            clsXml.AddNamespace(nspm)
            nspm.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")

            ' The path is Desktop, then the two study folder names, then "__" plus the workbook
            ' name. For a workbook named Book1.xlsx the last part is "__Book1.xlsx", and that
            ' folder must contain xl\workbook.xml.
            sWorkPath = IO.Path.Combine(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName), "__" & _wb.Name)
            If IO.Directory.Exists(sWorkPath) = True Then

                _xml.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(sWorkPath, "xl\workbook.xml")))
                Dim xelRoot As Xml.XmlElement = _xml.DocumentElement

                Dim xelsRoot As Xml.XmlNodeList = xelRoot.GetElementsByTagName("calcPr")
                ' Only the first calcPr element is read. If there is none, Item(0) is Nothing and
                ' GetAttribute throws, which is caught below as False. An absent calcMode
                ' attribute reads as an empty string, so it fails the check.
                Dim calcMode As String = CType(xelsRoot.Item(0), Xml.XmlElement).GetAttribute("calcMode")
                'calcMode="manual"
                result.AddResult(calcMode = "manual")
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
