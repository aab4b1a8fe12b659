' Grades the protection settings of the 担当者一覧 sheet using two sources: the worksheet XML in an
' extracted copy of the workbook under the desktop, and live Excel interop calls. The XML must
' contain a protected range with sqref E4:E7 that carries hash and salt attributes, and it must
' have no sheetProtection element. Only when every result so far passes does the code protect the
' sheet, unlock the first allow-edit range with a password, and check that the range is editable.
' It then unprotects the sheet again.
Imports log4net
Imports System.IO
Imports System.Xml

Public Class Q4_14 : Inherits Q4Base
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Protected Overrides Function Mark() As Boolean
        Dim _Result As New clsResult()
        Dim _path As String = ""
        Dim _SheetNumber As Integer


        Try
            logger.Info("QE01")

            ''シート数'シートインデックス取得
            _SheetNumber = findSheetNumber("担当者一覧")
            'フラグ確認
            If _SheetNumber > 0 Then
                '読み取り専用シートに保護無し
                Dim book As Microsoft.Office.Interop.Excel.Workbook = _Excel.App.ActiveWorkbook
                Dim Xlsheetdata As Microsoft.Office.Interop.Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets(_SheetNumber)
                Dim editRangeOk As Boolean = True
                Dim xmlbook As New XmlDocument()
                Dim xmlNameTable As XmlNameTable = xmlbook.NameTable
                Dim _nameSpace As New XmlNamespaceManager(xmlNameTable)
                clsXml.AddNamespace(_nameSpace)
                'XMLファイルを開く
                _path = System.IO.Path.Combine(System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName), "__" & book.Name)
                If Directory.Exists(_path) Then
                    xmlbook.LoadXml(My.Computer.FileSystem.ReadAllText(Path.Combine(_path, "xl\worksheets\sheet" & _SheetNumber & ".xml")))
                    'シート保護
                    Dim root As XmlElement = xmlbook.DocumentElement
                    Dim protectedRanges = root.GetElementsByTagName("protectedRanges")
                    Dim xmlsheet = root.GetElementsByTagName("sheetProtection")
                    '編集可能範囲の設定
                    If protectedRanges.Item(0).LastChild.LocalName <> "protectedRange" Then
                        editRangeOk = False
                    Else

                        _Result.AddResult(protectedRanges.Item(0).ChildNodes(0).Attributes("sqref").Value = "E4:E7")

                    End If
                    '編集のセキュリティ設定
                    If protectedRanges.Item(0).ChildNodes(0).Attributes("hashValue") Is Nothing Or protectedRanges.Item(0).ChildNodes(0).Attributes("saltValue") Is Nothing Then
                        editRangeOk = False
                    End If
                    'シート保護を標準に戻す
                    _Result.AddResult(xmlsheet.Count() = 0)
                    _Result.AddResult(editRangeOk)
                    If _Result.IsRight = True Then
                        Try
                            ' The sheet is protected before the edit range is unlocked, so that
                            ' AllowEdit reports on a protected sheet. Finally unprotects the sheet
                            ' whether or not the check throws, and a throw is recorded as a
                            ' failure.
                            Xlsheetdata.Protect()

                            Xlsheetdata.Protection.AllowEditRanges(1).Unprotect("123")
                            If Xlsheetdata.Protection.AllowEditRanges(1).Range.AllowEdit = True Then
                                _Result.AddResult(True)
                            Else
                                _Result.AddResult(False)

                            End If
                        Catch ex As Exception
                            _Result.AddResult(False)

                        Finally
                            Xlsheetdata.Unprotect()
                        End Try


                    End If
                End If


            Else
                _Result.AddResult(False)

            End If

        Catch ex As Exception
            logger.Warn("QE03")
            _Result.AddResult(False)
        End Try

        logger.Info("QE02")
        Return _Result.IsRight

    End Function
End Class
