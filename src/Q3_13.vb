' Checks the data validation on the "新刊一覧" sheet in two ways. First, the sheet XML of an unpacked
' copy of the workbook must hold exactly one dataValidation whose sqref cells all lie in D4:D15.
' Second, the Excel object model must report the same list settings for each cell from D4 to D15.
' A missing unpacked folder fails the question.
Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports Ionic.Zip
Imports Microsoft.Office.Interop

Public Class Q3_13
    Inherits Q3Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' 固有の採点処理
    ''' </summary>
    ''' <returns></returns>
    Protected Overrides Function Mark() As Boolean
        Dim wRes As New clsResult()
        ' シートのインスタンスを取得
        Dim wSheet As Excel.Worksheet
        Dim wBook As Excel.Workbook
        Dim wTempPath As String = ""

        Try
            logger.Info("QE01")
            ' ブックのインスタンスを取得
            Dim wSheetNo As Integer = findSheetNumber("新刊一覧")

            If wSheetNo > 0 Then
                wBook = _Excel.App.ActiveWorkbook
                wSheet = _Excel.App.ActiveWorkbook.Sheets(wSheetNo)
                Dim wreg As New Xml.XmlDocument 'XMLファイルを扱うクラス
                Dim wmg As Xml.XmlNameTable = wreg.NameTable '名前空間を扱うクラス
                Dim nsmgr As New Xml.XmlNamespaceManager(wmg)
                'XmlNameTableを使用してXmlNamespaceManagerのインスタンスを作成する。
                clsXml.AddNamespace(nsmgr)
                nsmgr.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")

                ' The unpacked copy is expected in a folder named "__" plus the workbook name, so
                ' the XML read here reflects that copy, not the live workbook.
                wTempPath = Path.Combine(Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName), "__" &
                                                               wBook.Name)
                If Directory.Exists(wTempPath) Then

                    ' The part file is chosen by sheet position: sheet number 2 reads
                    ' xl\worksheets\sheet2.xml. The check therefore relies on that file numbering
                    ' matching the order of Sheets.
                    wreg.LoadXml(My.Computer.FileSystem.ReadAllText(
                             Path.Combine(wTempPath,
                                          "xl\worksheets\sheet" & wSheetNo & ".xml")))

                    Dim wNodes As Xml.XmlNodeList = wreg.DocumentElement.GetElementsByTagName("dataValidation")
                    ' Zero dataValidation elements, or more than one, fail the question.
                    If wNodes.Count = 1 Then

                        Dim wRanges As String() = {"D4", "D5", "D6", "D7", "D8", "D9", "D10", "D11", "D12", "D13", "D14", "D15"}


                        ' The sqref "D4:D15" becomes "D4 D15" and then {"D4", "D15"}. A multi-area
                        ' value such as "D4:D10 D12" yields three tokens, and each is checked
                        ' separately.
                        Dim wSeqrefs As String() = wNodes.Item(0).Attributes("sqref").Value.Replace(":", " ").Split(" "c)
                        Array.Sort(Of String)(wSeqrefs, StringComparer.OrdinalIgnoreCase)

                        For i As Integer = 0 To wSeqrefs.Length - 1
                            Dim column As String = Regex.Replace(wSeqrefs(i), "[^A-Za-z]", "")
                            ' Each token is split into letters and digits: "D15" gives column "D"
                            ' and row 15. A token with no digits makes CInt throw, and the Catch
                            ' records false.
                            wSeqrefs(i) = Regex.Replace(wSeqrefs(i), "[^0-9]", "")
                            wRes.AddResult(column = "D")
                            wRes.AddResult(CInt(wSeqrefs(i)) >= 4 AndAlso CInt(wSeqrefs(i)) <= 15)
                        Next

                        For i As Integer = 0 To wRanges.Length - 1
                            Dim wRange As Excel.Range = wSheet.Range(wRanges(i))
                            ' The list source may be given either as the name 分類 or as the direct
                            ' range G4:G5.
                            wRes.AddResult(wRange.Validation.Formula1 = "=分類" OrElse wRange.Validation.Formula1 = "=$G$4:$G$5")
                            ' In the Excel enumerations, 3 is xlValidateList; the 1 below is
                            ' xlValidAlertStop and the 0 is xlIMEModeNoControl.
                            wRes.AddResult(wRange.Validation.Type = 3)
                            wRes.AddResult(wRange.Validation.InCellDropdown)
                            wRes.AddResult(wRange.Validation.AlertStyle = 1)
                            wRes.AddResult(wRange.Validation.ErrorMessage = Nothing)
                            wRes.AddResult(wRange.Validation.ErrorTitle = Nothing)
                            wRes.AddResult(wRange.Validation.IMEMode = 0)
                            wRes.AddResult(wRange.Validation.InputMessage = "")
                            wRes.AddResult(wRange.Validation.InputTitle = "")
                            wRes.AddResult(wRange.Validation.ShowInput)
                            wRes.AddResult(wRange.Validation.IgnoreBlank)
                        Next
                    Else
                        wRes.AddResult(False)
                    End If

                Else
                    wRes.AddResult(False)
                End If

            Else
                wRes.AddResult(False)
            End If

        Catch ex As Exception
            wRes.AddResult(False)
            logger.Info("QE03")
        End Try
        logger.Info("QE02")

        Return wRes.IsRight
    End Function

End Class
