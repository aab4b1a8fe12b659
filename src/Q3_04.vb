Imports Excel = Microsoft.Office.Interop.Excel
Imports System.IO
Imports System.Xml
Imports log4net
Imports System.Reflection

Public Class Q3_04
    Inherits MOS365.Q3Base

    Dim logger As ILog

    Sub New()
        logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Dim decompressionDir As String = ""
        Try
            logger.Info("QE01")

            Dim book = _Excel.App.ActiveWorkbook
            'ブックが保護されている
            result.AddResult(
                _
                ' The structure-protection flag is read from the open workbook. The saved file's
                ' XML is checked separately below.
                book.ProtectStructure = True
                )

            'xlsxを解凍して検査
            Dim doc As New XmlDocument
            ' The namespace manager lets XPath use prefixes. Below, "xl" is bound to the
            ' SpreadsheetML main namespace because the elements in workbook.xml live in that
            ' namespace, so unprefixed names would not match them.
            Dim nmTable As XmlNameTable = doc.NameTable
            Dim nsman As New XmlNamespaceManager(nmTable)
            clsXml.AddNamespace(nsman)
            nsman.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")

            ' The unpacked copy is looked up on the desktop as <study documents folder>\<study
            ' folder>\__<book name>. For a book named Q.xlsx, the last part is __Q.xlsx. The
            ' folder must already exist, since this method only reads from it.
            decompressionDir = Path.Combine(
                Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName) _
                , "__" + book.Name
                )

            If Directory.Exists(decompressionDir) = True Then
                'xl\workbook.xml
                'workbookは保護されていない
                doc.LoadXml(My.Computer.FileSystem.ReadAllText(Path.Combine(decompressionDir, "xl\workbook.xml")))
                ' Protection settings sit in a workbookProtection element directly under the
                ' workbook root.
                Dim node As XmlNode = doc.SelectSingleNode("//xl:workbook/xl:workbookProtection", nsman)
                If Microsoft.VisualBasic.IsNothing(node) = False Then
                    result.AddResult(
                        _
                        ' Passes only when that element exists and carries no workbookHashValue
                        ' attribute. A missing element is recorded as a failure.
                        IsNothing(node.Attributes("workbookHashValue"))
                        )
                Else
                    result.AddResult(False)
                End If
            Else
                'フォルダが存在しない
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
