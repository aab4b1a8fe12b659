''' <summary>
''' Checks that the active workbook's structure is protected with a password. It first reads the
''' live ProtectStructure flag, then loads xl\workbook.xml from a per-workbook folder under the
''' desktop study folder and requires a workbookProtection element that carries a workbookHashValue
''' attribute. Only when those checks pass does it unprotect with a fixed password, confirm the
''' structure is no longer protected, and protect it again so the workbook is left as it was. Any
''' exception is logged and recorded as a failed check.
''' </summary>
Public Class Q1_15 : Inherits Q1Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Protected Overrides Function Mark() As Boolean

        Dim xResult As New clsResult
        Dim folderPath As String = ""

        Try
            logger.Info("QE01")

            'ブックを取得()
            Dim objBook As Microsoft.Office.Interop.Excel.Workbook = _Excel.App.ActiveWorkbook

            ' The live protection flag is recorded first, so an unprotected workbook fails even
            ' when the extracted folder is missing.
            xResult.AddResult(objBook.ProtectStructure)

            Dim xmlDoc = New Xml.XmlDocument
            Dim xNameTable = xmlDoc.NameTable
            Dim nameSpaceManager As New System.Xml.XmlNamespaceManager(xNameTable)
            clsXml.AddNamespace(nameSpaceManager)
            nameSpaceManager.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")

            'フォルダパスを取得する
            folderPath = System.IO.Path.Combine(System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName), "__" & objBook.Name)
            ' If the extracted folder does not exist, no XML check is recorded, and the verdict
            ' rests on the live flag alone.
            If IO.Directory.Exists(folderPath) Then
                'XMLファイルの内容を読み込む
                xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(System.IO.Path.Combine(folderPath, "xl\workbook.xml")))

                'ブックの保護解除()
                Dim workbookProtection As System.Xml.XmlNode = xmlDoc.SelectSingleNode("//xl:workbook/xl:workbookProtection", nameSpaceManager)
                If Not IsNothing(workbookProtection) Then
                    ' The hash attribute is required because the file stores it when the
                    ' protection has a password, which separates password protection from
                    ' protection without one.
                    xResult.AddResult(Not IsNothing(workbookProtection.Attributes("workbookHashValue")))
                Else
                    xResult.AddResult(False)
                End If

                If xResult.IsRight Then
                    'ブックの保護解除()
                    Try
                        ' Unprotecting with the expected password proves it is the right one; a
                        ' wrong password throws, and the inner catch records a failure without
                        ' reaching the outer handler.
                        objBook.Unprotect("abc")
                        If Not objBook.ProtectStructure Then
                            'ブックの保護解除()
                            xResult.AddResult(True)
                            'ブックの保護()
                            objBook.Protect("abc", True)
                        End If
                    Catch ex As Exception
                        xResult.AddResult(False)
                    End Try
                End If
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            xResult.AddResult(False)
        End Try


        logger.Info("QE02")

        Return xResult.IsRight
    End Function
End Class
