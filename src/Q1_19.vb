''' <summary>
''' Checks the workbook's calculation settings by reading xl\workbook.xml from the per-workbook
''' folder under the desktop study folder. The first calcPr element must have calcMode "manual" and
''' no calcOnSave value. A missing folder, a missing calcPr element or any exception is recorded as
''' a failure.
''' </summary>
Public Class Q1_19 : Inherits Q1Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Protected Overrides Function Mark() As Boolean

        Dim xResult As New clsResult
        Dim folderPath As String = ""

        Try
            logger.Info("QE01")

            'ブックを取得()
            Dim objBook As Microsoft.Office.Interop.Excel.Workbook = _Excel.App.ActiveWorkbook

            Dim xmlDoc = New Xml.XmlDocument
            Dim xNameTable = xmlDoc.NameTable
            Dim nameSpaceManager As New System.Xml.XmlNamespaceManager(xNameTable)
            clsXml.AddNamespace(nameSpaceManager)
            nameSpaceManager.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")

            'フォルダパスを取得する
            folderPath = System.IO.Path.Combine(System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName), "__" & objBook.Name)
            If IO.Directory.Exists(folderPath) Then
                'XMLファイルの内容を読み込む
                xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(System.IO.Path.Combine(folderPath, "xl\workbook.xml")))
                Dim xRoot As Xml.XmlElement = xmlDoc.DocumentElement

                ' Item(0) is Nothing when the file has no calcPr element, so the member access
                ' throws and the catch records the failure.
                xResult.AddResult(CType(xRoot.GetElementsByTagName("calcPr").Item(0), Xml.XmlElement).GetAttribute("calcMode") = "manual")
                ' GetAttribute yields an empty string for an absent attribute, so this passes when
                ' calcOnSave is not written at all.
                xResult.AddResult(CType(xRoot.GetElementsByTagName("calcPr").Item(0), Xml.XmlElement).GetAttribute("calcOnSave") = "")

            Else
                xResult.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            xResult.AddResult(False)
        End Try


        logger.Info("QE02")

        Return xResult.IsRight

    End Function

End Class
