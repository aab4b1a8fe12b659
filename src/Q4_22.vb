' Grades conditional formatting on column E of the "利用明細" sheet in two passes. First, through
' Excel interop, it counts the rules on E4:E101 and on the whole sheet, then checks each of the
' three rules for formula, fill colour, type and absence of font formatting. It then releases
' those COM objects. Second, it reads the same sheet's XML part from a desktop folder and checks
' that the rules, ordered by priority, carry the expected formulas. Each check records one result,
' and a missing sheet or any exception records False.
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' superior_023_16 のためのクラス
''' </summary>
Public Class Q4_22
    Inherits Q4Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Dim sWorkPath As String = ""
        Dim _wb As Excel.Workbook = _Excel.App.ActiveWorkbook
        Try
            logger.Info("QE01")

            ' This position is both the Sheets index and the number in the sheet's XML part name
            ' used later.
            Dim iSheetNumber As Integer = findSheetNumber("利用明細")
            If iSheetNumber > 0 Then
                'シートを取得
                Dim _ws As Excel._Worksheet = _Excel.App.ActiveWorkbook.Sheets(iSheetNumber)

                '条件付き書式の設定数（３つ）
                Dim _fcs As Excel.FormatConditions = _ws.Range("E4:E101").FormatConditions
                ' Exactly three conditions must apply to E4:E101.
                Dim intFcCount As Integer = _fcs.Count
                result.AddResult(intFcCount = 3)

                'シートに中で3つある
                result.AddResult(_ws.Columns.FormatConditions.Count = 3)
                ' Counting through Columns and Rows covers conditions anywhere on the sheet. An
                ' extra rule outside column E therefore fails these two checks even when E4:E101
                ' is correct.
                result.AddResult(_ws.Rows.FormatConditions.Count = 3)

                'セルの値を含む-300以上(条件1)
                'セルの値を含む-200以上(条件2)
                'セルの値を含む-100以上(条件3)
                Dim _fc1 As Excel.FormatCondition = _ws.Range("E4:E101").FormatConditions(1)
                ' The conditions are taken by collection index 1 to 3. Through the object model,
                ' Formula1 includes the leading "=", unlike the XML formulas checked later.
                Dim _fc2 As Excel.FormatCondition = _ws.Range("E4:E101").FormatConditions(2)
                Dim _fc3 As Excel.FormatCondition = _ws.Range("E4:E101").FormatConditions(3)
                result.AddResult(_fc1.Formula1 = "=E4>=300")
                result.AddResult(_fc2.Formula1 = "=E4>=200")
                result.AddResult(_fc3.Formula1 = "=E4>=100")

                'セルの色　レッド　アクセント2　ゴールド　60%　と同色（条件1）
                'セルの色　レッド　アクセント2　白　+　基本色60%　と同色（条件2）
                'セルの色　青　アクセント1　ゴールド　60%　と同色（条件3）
                result.AddResult(_fc1.Interior.Color = 3243501L)
                ' Both the RGB Color and the palette ColorIndex of each fill must equal the
                ' expected values, giving two results per rule.
                result.AddResult(_fc1.Interior.ColorIndex = 46.0)

                result.AddResult(_fc2.Interior.Color = 8696052L)
                result.AddResult(_fc2.Interior.ColorIndex = 40.0)

                result.AddResult(_fc3.Interior.Color = 14083324L)
                result.AddResult(_fc3.Interior.ColorIndex = 19.0)

                'すべてのセルに書式指定する
                result.AddResult(_fc1.Type = Excel.XlFormatConditionType.xlExpression)

                '書式なしを確認
                result.AddResult(IsDBNull(_fc1.Font.Color) OrElse CInt(_fc1.Font.Color) = 0)
                ' An unset font property reads as DBNull and passes. A set property passes only
                ' when the colour is 0 or italic or bold is False.
                result.AddResult(IsDBNull(_fc1.Font.Italic) OrElse CBool(_fc1.Font.Italic) = False)
                result.AddResult(IsDBNull(_fc1.Font.Bold) OrElse CBool(_fc1.Font.Bold) = False)

                '書式なしを確認
                result.AddResult(_fc2.Type = Excel.XlFormatConditionType.xlExpression)
                result.AddResult(IsDBNull(_fc2.Font.Color) OrElse CInt(_fc2.Font.Color) = 0)
                result.AddResult(IsDBNull(_fc2.Font.Italic) OrElse CBool(_fc2.Font.Italic) = False)
                result.AddResult(IsDBNull(_fc2.Font.Bold) OrElse CBool(_fc2.Font.Bold) = False)

                '書式なしを確認
                result.AddResult(_fc3.Type = Excel.XlFormatConditionType.xlExpression)
                result.AddResult(IsDBNull(_fc3.Font.Color) OrElse CInt(_fc3.Font.Color) = 0)
                result.AddResult(IsDBNull(_fc3.Font.Italic) OrElse CBool(_fc3.Font.Italic) = False)
                result.AddResult(IsDBNull(_fc3.Font.Bold) OrElse CBool(_fc3.Font.Bold) = False)

                'Foreign Objectを抹消する
                If System.Runtime.InteropServices.Marshal.IsComObject(_fc3) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(_fc3)
                ' The objects are released in reverse order of acquisition. After this point none
                ' of these variables may be touched again.
                If System.Runtime.InteropServices.Marshal.IsComObject(_fc2) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(_fc2)
                If System.Runtime.InteropServices.Marshal.IsComObject(_fc1) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(_fc1)
                If System.Runtime.InteropServices.Marshal.IsComObject(_fcs) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(_fcs)

                Dim _xml As New Xml.XmlDocument()
                Dim nt As Xml.XmlNameTable = _xml.NameTable
                Dim nspm As New Xml.XmlNamespaceManager(nt)
                clsXml.AddNamespace(nspm)
                nspm.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")

                sWorkPath = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName, "__" & _wb.Name)
                ' If the folder is missing, no XML checks are recorded at all, and the outcome
                ' rests on the interop checks alone.
                If IO.Directory.Exists(sWorkPath) = True Then
                    ' The part name comes from the sheet's position, so this relies on the
                    ' package's sheetN.xml numbering following that position.
                    _xml.LoadXml(My.Computer.FileSystem.ReadAllText(IO.Path.Combine(sWorkPath, "xl\worksheets\sheet" & iSheetNumber.ToString & ".xml")))

                    Dim xelRoot As Xml.XmlElement = _xml.DocumentElement
                    Dim xelsRoot As Xml.XmlNodeList = xelRoot.GetElementsByTagName("conditionalFormatting")

                    ' Only the first conditionalFormatting element is examined, and it must have
                    ' exactly three child rules.
                    result.AddResult(xelsRoot.Item(0).ChildNodes.Count = 3)

                    Dim bF1 As Boolean = False
                    Dim bF2 As Boolean = False
                    Dim bF3 As Boolean = False
                    Dim lstPri As New List(Of Integer)
                    Dim lstFor As New List(Of String)
                    Dim arrP As Integer() = Array.Empty(Of Integer)()
                    Dim arrF As String() = Array.Empty(Of String)()

                    For i As Integer = 0 To xelsRoot.Item(0).ChildNodes.Count - 1
                        ' Each rule contributes its priority attribute, parsed as an Integer, and
                        ' the text of its first child, which is the formula without a leading "=".
                        ' A non-numeric priority throws and ends in False.
                        lstPri.Add(CType(xelsRoot.Item(0).ChildNodes.Item(i).Attributes("priority").Value, Integer))
                        lstFor.Add(xelsRoot.Item(0).ChildNodes.Item(i).ChildNodes.Item(0).InnerText)
                    Next
                    arrP = lstPri.ToArray
                    arrF = lstFor.ToArray
                    ' Sorting with two arrays orders the priorities ascending and moves each
                    ' formula along with its priority. arrF(0) is then the rule with the lowest
                    ' priority number, which must be E4>=300.
                    System.Array.Sort(arrP, arrF)

                    For i As Integer = 0 To xelsRoot.Item(0).ChildNodes.Count - 1
                        ' IndexOf returns the first position holding a value, which equals i when
                        ' priorities are distinct. With priorities {1,1,2} the positions are 0, 0
                        ' and 2, so Case 1 never occurs and bF2 stays False.
                        Select Case Array.IndexOf(arrP, arrP(i))
                            Case 0
                                If arrF(i) = "E4>=300" Then
                                    bF1 = True
                                End If
                            Case 1
                                If arrF(i) = "E4>=200" Then
                                    bF2 = True
                                End If
                            Case 2
                                If arrF(i) = "E4>=100" Then
                                    bF3 = True
                                End If
                        End Select
                    Next
                    ' The three formulas yield a single combined result, so any one of them out of
                    ' place fails it.
                    result.AddResult(If(bF1 = True AndAlso bF2 = True AndAlso bF3 = True, True, False))
                    '<conditionalFormatting sqref="E4:E101">
                    '    <cfRule type="expression" dxfId="4" priority="3">
                    '        <formula>E4&gt;=300</formula>
                    '    </cfRule>
                    '    <cfRule type="expression" dxfId="5" priority="2">
                    '        <formula>E4&gt;=200</formula>
                    '    </cfRule>
                    '    <cfRule type="expression" dxfId="6" priority="1">
                    '        <formula>E4&gt;=100</formula>
                    '    </cfRule>
                    '</conditionalFormatting>
                End If

            Else
                ' The sheet was not found; none of the checks above are recorded.
                result.AddResult(False)
            End If
        Catch ex As Exception
            ' An interop, file or parse failure anywhere above lands here and records False.
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")
        Return result.IsRight
    End Function

End Class
