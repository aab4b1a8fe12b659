' Grades a conditional-formatting task on the sheet named 貸出明細 of the active workbook, in two
' stages. First it inspects the live workbook through Excel interop. The checked range must hold
' exactly one rule: an expression equivalent to $L4>=80000, with set fill colour values and no
' font colour, italic or bold. Only if every check so far passed does it read the saved workbook's
' extracted sheet1.xml from the study folder. That file must have a single conditionalFormatting
' element with sqref B4:L139. Any exception records a failure.
Imports log4net
Imports log4net.Repository
Imports System.Xml

Imports Excel = Microsoft.Office.Interop.Excel
Imports System.IO
#Region " Q1_02 (QE02 / QE07) "
Public Class Q1_02
    Inherits Q1Base
#Region "Fields（クラス変数）"
    Private logger As ILog = LogManager.GetLogger("LQ102")
#End Region

#Region "Methods（コンストラクタ/前･後処理）"

#End Region

#Region "Methods（採点処理関連）"

    ''' <summary>
    ''' マークシート採点
    ''' </summary>
    ''' <returns></returns>
    Protected Overrides Function Mark() As Boolean
        ' 戻り値宣言
        Dim result = New clsResult

        ' 初期処理
        Dim studyFolderPath As String = ""

        Try
            logger.Info("QE01")
            Dim xs As Excel._Worksheet

            ' A result of 0 or less means the sheet was not found, which records a single failure
            ' and skips every format check.
            Dim xsIndex As Integer = findSheetNumber("貸出明細")

            If xsIndex > 0 Then
                ' Sheets is a 1-based COM collection, so the index is used as returned.
                xs = _Excel.App.ActiveWorkbook.Sheets(xsIndex)
                Dim rm As Excel.Range = xs.Range("A4:L144")
                '条件付き書式の数
                Dim actFormatConditionsCount As Integer = rm.FormatConditions.Count()
                result.AddResult(actFormatConditionsCount = 1)

                ' FormatConditions is also 1-based; when no rule exists this call throws and the
                ' catch records a failure.
                Dim formatCondition As Excel.FormatCondition = xs.Range("A4:L144").FormatConditions(1)
                ' Either operand order passes, so "=$L4>=80000" and "=80000<=$L4" are treated
                ' alike.
                result.AddResult(clsExcelQuest.CompFormula(formatCondition.Formula1, "=$L4>=80000") _
                                 OrElse clsExcelQuest.CompFormula(formatCondition.Formula1, "=80000<=$L4"))

                ' Both the Color and the ColorIndex form of the fill must equal these exact
                ' literals.
                result.AddResult(CDbl(formatCondition.Interior.Color) = 5296274)
                result.AddResult(CDbl(formatCondition.Interior.ColorIndex) = 43)
                result.AddResult(formatCondition.Type = Excel.XlFormatConditionType.xlExpression)
                ' A DBNull font property counts the same as 0 or False, so only an explicitly set
                ' colour, italic or bold fails.
                result.AddResult(IsDBNull(formatCondition.Font.Color) OrElse CInt(formatCondition.Font.Color) = 0)
                result.AddResult(IsDBNull(formatCondition.Font.Italic) OrElse Not CBool(formatCondition.Font.Italic))
                result.AddResult(IsDBNull(formatCondition.Font.Bold) OrElse Not CBool(formatCondition.Font.Bold))
                ' The range and rule COM references are released explicitly once their checks are
                ' done.
                If System.Runtime.InteropServices.Marshal.IsComObject(rm) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(rm)
                If System.Runtime.InteropServices.Marshal.IsComObject(formatCondition) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(formatCondition)

            Else
                result.AddResult(False)

            End If

            ' The file-based check runs only when all interop checks so far passed.
            If result.IsRight Then

                '●xmlのロード
                Dim xmlDoc_sheet As New XmlDocument
                Dim xNamespaceName As XmlNameTable = xmlDoc_sheet.NameTable
                Dim xNsManager As New XmlNamespaceManager(xNamespaceName)
                clsXml.AddNamespace(xNsManager)
                ' XPath cannot address default-namespace elements without a prefix, so the prefix
                ' xl is mapped to the SpreadsheetML main namespace.
                xNsManager.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")

                Dim xlWorkbook As Excel.Workbook = _Excel.App.ActiveWorkbook
                ' For a workbook named Book.xlsx this gives <Desktop>\<study documents>\<study
                ' folder>\__Book.xlsx, a folder holding the extracted package.
                studyFolderPath = Path.Combine(System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory),
                                               clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName), "__" & xlWorkbook.Name)
                If IO.Directory.Exists(studyFolderPath) Then
                    ' Always reads worksheets\sheet1.xml, whatever index findSheetNumber returned
                    ' above.
                    xmlDoc_sheet.LoadXml(My.Computer.FileSystem.ReadAllText(Path.Combine(studyFolderPath, "xl\worksheets\sheet1.xml")))

                    Dim xNode As XmlNode
                    '条件付き書式の判定
                    xNode = xmlDoc_sheet.SelectSingleNode("//xl:worksheet/xl:conditionalFormatting", xNsManager)
                    ' Requires one conditionalFormatting element in the whole document, and the
                    ' first one's sqref must equal the string B4:L139 exactly.
                    result.AddResult(xmlDoc_sheet.DocumentElement.GetElementsByTagName("conditionalFormatting").Count = 1 _
                                         AndAlso xNode.Attributes("sqref").Value = "B4:L139")
                Else

                    ' A missing extracted folder counts as a failure.
                    result.AddResult(False)
                End If
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")
        ' 戻り処理
        Return result.IsRight
    End Function

#End Region

End Class
#End Region
