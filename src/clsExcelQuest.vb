' Drives a running Excel through _Excel.App around each project's lifecycle, and supplies shared
' static helpers that compare an answer workbook's cells, formulas, validation rules and comments
' with expected values. The lifecycle overrides pair up through two XML files in the history
' folder. AfterLoad records autocomplete and turns it off, and BeforeClose puts it back.
' AfterProject stores two error-check options, and the next BeforeProject reloads them.
' WriteExcelXML saves the workbook and unzips a copy into a folder; GetSheetXmlPath reads that
' folder and DeleteExcelXML removes it. The nested CustomMargin and MacroRegValues classes record
' registry values in Escape and write them back in Restore, so Escape has to run first.
Imports System.IO
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Text

Public MustInherit Class clsExcelQuest
    Inherits clsOfficeQuest
#Region "プロパティ(オーバーライド可)"
    ''' <summary>
    ''' [TEST]"オートコンプリート機能を使用する"エスケープ対象の項目がある場合に値を設定する
    ''' </summary>
    Private _AutoComplete As Boolean
    ''' <summary>
    ''' [TEST]"セル内に入力した文字列を数式とみなさない"エスケープ対象の項目がある場合に値を設定する
    ''' </summary>
    Private _EscEvaluateToError As Boolean
    ''' <summary>
    ''' [TEST]テーマ(テーマの色)のエスケープ対象の項目がある場合にそのファイル名の配列を設定する
    ''' </summary>
    Private _EscapeThemeColors As New Generic.Dictionary(Of String, EscapeFile)
    ''' <summary>
    ''' [TEST]テーマとテンプレートの同時エスケープが必要な場合にテンプレート側のファイル名の配列を設定する
    ''' </summary>
    Private _EscapeThemeTemplate As New Generic.Dictionary(Of String, EscapeFile)
    ''' <summary>
    ''' [TEST]テーマ(テーマのフォント)のエスケープ対象の項目がある場合にそのファイル名の配列を設定する
    ''' </summary>
    Private _EscapeThemeFonts As New Generic.Dictionary(Of String, EscapeFile)
    ''' <summary>
    ''' [TEST]Excelグラフのエスケープ対象の項目がある場合にそのファイル名の配列を設定する
    ''' </summary>
    Private _EscapeCharts As New Generic.Dictionary(Of String, EscapeFile)
    ''' <summary>
    ''' [TEST]ユーザー設定のエスケープで数式エラーチェックを対応する場合に値を設定する
    ''' </summary>
    Private _EscapeErrorCheck As New clsCommon.EscapeRegValue
    ''' <summary>
    ''' [TEST]ユーザー設定のエスケープでVBA関連の設定を対応する場合に値を設定する
    ''' </summary>
    Private _EscapeMacroSecurity As New clsCommon.EscapeRegValue
    ''' <summary>
    ''' [TEST]ユーザー設定のエスケープでVBA関連の設定を対応する場合に値を設定する
    ''' </summary>
    Private _EscapeVbaAccess As New clsCommon.EscapeRegValue

#End Region

#Region "メンバー変数"
    ''' <summary>
    ''' Shared path of the XML where AfterLoad records the user's EnableAutoComplete setting and
    ''' BeforeClose reads it back. MacroRegValues writes its own keys into a file at this same path,
    ''' so both sets of keys live side by side.
    ''' </summary>
    Private Shared _FilePath As String = Path.Combine(clsMosBase.GetHistoryFolderPath, "userSettings.xml")
    ''' <summary>
    ''' Shared path of the XML that carries NumberAsText and InconsistentFormula from one project to
    ''' the next. AfterProject writes it, and BeforeProject reads it only when the file already
    ''' exists.
    ''' </summary>
    Private Shared _ErrorCheckFilePath As String = Path.Combine(clsMosBase.GetHistoryFolderPath, "errorCheck.xml")
#End Region

#Region "メンバープロパティ(オーバーライド可)"

    ''' <summary>
    ''' These four overridable name lists each return an empty array here. Unless a derived quest
    ''' overrides them, no theme colour, template, theme font or chart file names are supplied.
    ''' </summary>
    Protected Overridable ReadOnly Property _EscapeThemesThemeColorsFileNames As String()
        Get
            Return {}
        End Get
    End Property
    Protected Overridable ReadOnly Property _EscapeTemplateFileNames As String()
        Get
            Return {}
        End Get
    End Property
    Protected Overridable ReadOnly Property _EscapeThemesThemeFontsFileNames As String()
        Get
            Return {}
        End Get
    End Property
    Protected Overridable ReadOnly Property _EscapeThemesChartsFileNames As String()
        Get
            Return {}
        End Get
    End Property
#End Region
#Region "Publicメソッド"
    ''' <summary>
    ''' 上書き保存処理
    ''' </summary>
    Public Overrides Sub Save()
        ' Makes up to ten attempts. A failure in any step waits 100 ms and retries, and a full
        ' success leaves the loop. After the tenth failure the method returns without raising
        ' anything, so a caller cannot tell from here that the save did not happen.
        For i = 0 To 9
            Try
                SendEsc()
                _Excel.App.ActiveWorkbook.Save()
                ' Each attempt repeats the whole sequence. If the workbook save succeeded but
                ' MyBase.Save threw, the workbook is saved again on the next pass.
                MyBase.Save()
            Catch ex As Exception
                System.Threading.Thread.Sleep(100)
                Continue For
            End Try
            ' Reached only when SendEsc, the workbook Save and MyBase.Save all completed without
            ' an exception.
            Exit For
        Next
    End Sub
    Public Overrides Sub SetMark(ByVal isTimeOut As Boolean)
        MyBase.SetMark(isTimeOut)
    End Sub
    Public Sub SendEsc()
        Try
            ' A zero window handle leaves nothing to send to, so the native call is skipped. Any
            ' exception, such as from an Excel instance that is no longer reachable, is swallowed
            ' so that callers like Save carry on.
            If _Excel.App.Hwnd <> 0 Then
                NativeMethods.ECISKUtilSendEsc(_Excel.App.Hwnd)
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' 採点される前に実行する処理を実装する
    ''' </summary>
    ''' <remarks>テスト対象ファイルの書き換えではなく、変数や入力時に起動しているウィンドウなどの状態を変更する</remarks>
    Public Overrides Sub BeforeProject(ByVal isTask As Boolean)
        '"ウォッチウィンドウ"を非表示にする
        _Excel.App.Watches.Application.CommandBars("Watch Window").Visible = False
        ' データの自動更新を行う。
        Me._Excel.App.ActiveWorkbook.EnableConnections()

        '数式エラーチェックを対応する設定を実装する
        _Excel.App.ErrorCheckingOptions.EvaluateToError = True


        ' Without the file, as on the very first project, Excel keeps its current NumberAsText and
        ' InconsistentFormula values. With it, the values stored by the previous AfterProject are
        ' applied again.
        If File.Exists(_ErrorCheckFilePath) Then
            ' If the stored value cannot convert to Boolean, CType throws and nothing here catches
            ' it, so BeforeProject stops at this point.
            _Excel.App.ErrorCheckingOptions.NumberAsText = CType(clsCommon.ReadUserSettingsXml(_ErrorCheckFilePath, "NumberAsText"), Boolean)
            _Excel.App.ErrorCheckingOptions.InconsistentFormula = CType(clsCommon.ReadUserSettingsXml(_ErrorCheckFilePath, "InconsistentFormula"), Boolean)
        End If
    End Sub
    Public Overrides Sub AfterProject(ByVal isTask As Boolean)
        ' Writes both options as they stand when the project ends. Any change made during the
        ' project becomes the starting state for the next BeforeProject.
        clsCommon.WriteUserSettingsXml(_ErrorCheckFilePath, "NumberAsText", _Excel.App.ErrorCheckingOptions.NumberAsText)
        clsCommon.WriteUserSettingsXml(_ErrorCheckFilePath, "InconsistentFormula", _Excel.App.ErrorCheckingOptions.InconsistentFormula)
    End Sub

    ''' <summary>
    ''' Microsoft Office が起動される前に実行する処理を実装する
    ''' </summary>
    ''' <remarks>レジストリ書き換えなど</remarks>
    Public Overrides Sub BeforeOpen(Optional isRestore As Boolean = False)

        ' Sets AccessVBOM to 1 as a DWORD under the Office security key, ahead of the base class's
        ' BeforeOpen steps. The previous registry value is not recorded by this method.
        clsCommon.SetRegValue(clsMos.OfficeSecurityKey, "AccessVBOM", 1, RegistryValueKind.DWord)


        MyBase.BeforeOpen(isRestore)
    End Sub
    Public Overrides Sub AfterLoad(Optional isRestore As Boolean = False)
        ' When no Excel application object is present, everything is skipped, MyBase.AfterLoad
        ' included.
        If IsNothing(_Excel.App) = False Then
            If IsNothing(_Excel.App.EnableAutoComplete) = False Then
                ' The current setting is recorded before it is switched off, so BeforeClose can
                ' put the user's own value back.
                clsCommon.WriteUserSettingsXml(_FilePath, "EnableAutoComplete", _Excel.App.EnableAutoComplete)
            End If
            ' Autocomplete then stays off for the rest of the session, until BeforeClose restores
            ' the recorded value.
            _Excel.App.EnableAutoComplete = False
            MyBase.AfterLoad()
        End If
    End Sub
    Public Overrides Sub AfterOpen(Optional isRestore As Boolean = False)
        MyBase.AfterOpen()
    End Sub

    Public Overrides Sub BeforeClose()
        If IsNothing(_Excel.App) = False Then
            ' Restores the value AfterLoad recorded in userSettings.xml, and does so before
            ' MyBase.BeforeClose runs.
            _Excel.App.EnableAutoComplete = CType(clsCommon.ReadUserSettingsXml(_FilePath, "EnableAutoComplete"), Boolean)
        End If
        MyBase.BeforeClose()
    End Sub
    Public Overrides Sub AfterClose()
        MyBase.AfterClose()
    End Sub
    ''' <summary>
    ''' Empty hook that derived quests may override.
    ''' </summary>
    Public Overridable Sub AfterProjectNext(Optional delFlag As Boolean = False)
    End Sub

#End Region

#Region "コンストラクタ"
    ''' <summary>
    ''' Protected because the class is MustInherit, so only derived quests construct it.
    ''' </summary>
    Protected Sub New()
    End Sub

#End Region

    ''' <summary>
    ''' The 26 letters act as the digits of the base-26 column naming in GetRangeString. That method
    ''' uses the array length, not a literal 26, in its arithmetic.
    ''' </summary>
    Private Shared Property _ColStringList() As String() = {"A", "B", "C", "D", "E", "F", "G", "H", "I", "J",
                                                                 "K", "L", "M", "N", "O", "P", "Q", "R", "S", "T",
                                                                 "U", "V", "W", "X", "Y", "Z"}
    ''' <summary>
    ''' Every instance method reaches Excel through this property, which returns the base class's
    ''' _App typed as clsExcelWindow.
    ''' </summary>
    Protected ReadOnly Property _Excel As clsExcelWindow
        Get
            Return MyBase._App
        End Get

    End Property

    ''' <summary>
    ''' 列と行の表示番号から範囲文字列を取得する
    ''' </summary>
    ''' <param name="colNum">列番号(1始まり)</param>
    ''' <param name="rowNum">行番号(1始まり)</param>
    ''' <returns>A1形式の文字列</returns>
    ''' <remarks></remarks>
    Public Shared Function GetRangeString(ByVal colNum As Integer, ByVal rowNum As Integer) As String
        ' Gives a fully relative reference; for example, GetRangeString(3, 5) returns C5.
        Return GetRangeString(colNum, rowNum, False, False)
    End Function
    ''' <summary>
    ''' 列と行の表示番号から範囲文字列を取得する
    ''' </summary>
    ''' <param name="colNum">開始列番号</param>
    ''' <param name="rowNum">開始行番号</param>
    ''' <returns>A1形式の文字列</returns>
    ''' <remarks></remarks>
    Public Shared Function GetRangeString(ByVal colNum As Integer, ByVal rowNum As Integer, _
                         ByVal isAbsolute As Boolean) As String

        ' One flag applies to both the column and the row, so GetRangeString(3, 5, True) returns
        ' $C$5.
        Return GetRangeString(colNum, rowNum, isAbsolute, isAbsolute)
    End Function

    ''' <summary>
    ''' 列と行の表示番号から範囲文字列を取得する
    ''' </summary>
    ''' <param name="colNum">開始列番号</param>
    ''' <param name="rowNum">開始行番号</param>
    ''' <returns>A1形式の文字列</returns>
    ''' <remarks></remarks>
    Public Shared Function GetRangeString(ByVal colNum As Integer, ByVal rowNum As Integer, _
                         ByVal isAbsoluteCol As Boolean, ByVal isAbsoluteRow As Boolean) As String
        Dim sb As New System.Text.StringBuilder("")
        Dim arrayLength As Integer = _ColStringList.Length
        Dim tmpNum As Integer = colNum
        ' Turns the 1-based column number into letters in a numbering with no zero digit. Each
        ' pass subtracts 1, uses the remainder as the next letter from the right, and divides the
        ' rest by 26. For 28: 27 Mod 26 = 1 gives B and (27 - 1) / 26 = 1, then 0 Mod 26 = 0 gives
        ' A, leaving AB. For 26, only Z results. A colNum of 0 or less adds no letters, so only
        ' the row number is returned.
        Do While tmpNum >= 1
            tmpNum = tmpNum - 1
            sb.Insert(0, _ColStringList(tmpNum Mod arrayLength))
            ' Subtracting the remainder makes the division exact, so CInt's rounding of the Double
            ' quotient never changes the result.
            tmpNum = tmpNum - (tmpNum Mod arrayLength)
            tmpNum = CInt(tmpNum / arrayLength)
        Loop
        ' The column $ is put in front only after all letters exist, and the row $ is appended
        ' before the digits. This gives forms such as $C5 or C$5.
        If isAbsoluteCol Then
            sb.Insert(0, "$")
        End If
        If isAbsoluteRow Then
            sb.Append("$")
        End If
        sb.Append(rowNum.ToString)
        Return sb.ToString
    End Function

    ''' <summary>
    ''' ウィンドウ表示の確認処理
    ''' </summary>
    ''' <param name="excelWindow">チェック対象のExcelウィンドウオブジェクト</param>
    ''' <param name="workSheet">チェック時表示対象のシート</param>
    ''' <param name="windowView">比較設定値</param>
    ''' <returns>true:確認ＯＫ / false:確認ＮＧ</returns>
    ''' <remarks>単一のシート構成では screenUpdating = False が意味を持つ. </remarks>
    Public Shared Function CompWindowView(ByVal excelWindow As Window, ByVal workSheet As Worksheet, _
                                          ByVal windowView As XlWindowView) As Boolean
        Dim result As Boolean = False

        ' The window's active sheet is cast to Worksheet, so an active chart sheet makes this cast
        ' throw before anything is compared.
        Dim activeWorksheet As Worksheet = CType(excelWindow.ActiveSheet, Worksheet)
        ' View is read with the target sheet active, and afterwards the sheet that was active
        ' before is activated again. The caller therefore ends with the same active sheet it
        ' started with.
        If workSheet.Equals(activeWorksheet) = False Then
            workSheet.Activate()
        End If
        If excelWindow.View = windowView Then
            result = True
        End If
        If workSheet.Equals(activeWorksheet) = False Then
            activeWorksheet.Activate()
        End If

        Return result
    End Function

    ''' <summary>
    ''' 数式チェック処理
    ''' </summary>
    ''' <param name="formulaString1">解答者数式</param>
    ''' <param name="formulaString2">正解の数式</param>
    ''' <returns>数式における空白以外が一致した場合true</returns>
    ''' <remarks></remarks>
    Public Shared Function CompFormula(ByVal formulaString1 As String, ByVal formulaString2 As String) As Boolean
        ' Both formulas lose their spaces outside double quotes before being compared, so =SUM(A1,
        ' B1) and =SUM(A1,B1) count as the same formula.
        Return _RemoveSpace(formulaString1) = _RemoveSpace(formulaString2)
    End Function

    ''' <summary>
    ''' 数式チェック処理
    ''' </summary>
    ''' <param name="formulaString1">解答者数式</param>
    ''' <param name="formulaPattern">正解の数式(正規表現で記述)</param>
    ''' <returns>数式における空白以外の文字列が正規表現パターンと一致した場合True</returns>
    ''' <remarks></remarks>
    Public Shared Function CompFormula2(ByVal formulaString1 As String, ByVal formulaPattern As String) As Boolean
        ' Only the answer is stripped of spaces; the pattern is used as written. Regex.IsMatch
        ' succeeds on a match anywhere in the text, so a pattern must carry ^ and $ to demand the
        ' whole formula.
        Return Regex.IsMatch(_RemoveSpace(formulaString1), formulaPattern)
    End Function
    Private Shared Function _RemoveSpace(str As String) As String
        Dim sb As New System.Text.StringBuilder(str)
        Dim bDQuote As Boolean = False
        ' Scans from the end and flips an in-quote flag at each double quote, deleting only spaces
        ' found outside quotes. Walking backwards keeps the indexes still to be visited valid
        ' after a Remove. For =A1 & " x " the result is =A1&" x ". A doubled quote inside a
        ' literal flips the flag twice, leaving it unchanged. Only the ASCII space is removed, not
        ' tabs or full-width spaces.
        For i As Integer = sb.Length - 1 To 0 Step -1
            If sb(i) = """" Then
                bDQuote = Not bDQuote
            ElseIf bDQuote = False AndAlso sb(i) = " " Then
                sb.Remove(i, 1)
            End If
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' 範囲のオブジェクト比較
    ''' </summary>
    ''' <param name="xlRange1">解答者の範囲</param>
    ''' <param name="xlRange2">正解の範囲</param>
    ''' <param name="xlCompFlag">比較内容を指定</param>
    ''' <returns>比較設定値と範囲オブジェクトが一致した場合、true</returns>
    ''' <remarks></remarks>
    Public Shared Function CompRange(ByRef xlRange1 As Range, ByRef xlRange2 As Range, _
                                     Optional ByVal xlCompFlag As CompRangeStatuses = CompRangeStatuses.All) As Boolean
        Dim rst As New clsResult
        ' A true entry is added first, so the collector is never empty, even when xlCompFlag
        ' selects no checks at all.
        rst.AddResult(True)
        ' Both ranges missing counts as a match and exactly one missing as a mismatch. The same
        ' Nothing-then-DBNull rule is repeated in every Comp helper below.
        If IsNothing(xlRange1) And IsNothing(xlRange2) Then
            rst.AddResult(True)
        Else
            If IsNothing(xlRange1) Or IsNothing(xlRange2) Then
                rst.AddResult(False)
            Else
                If IsDBNull(xlRange1) And IsDBNull(xlRange2) Then
                    rst.AddResult(True)
                Else
                    If IsDBNull(xlRange1) Or IsDBNull(xlRange2) Then
                        rst.AddResult(False)
                    Else
                        ' Each bit of xlCompFlag enables one group of checks, and a nonzero And
                        ' result converts to True. For Font Or Border = 12, 12 And 4 = 4 runs the
                        ' font check, while 12 And 1 = 0 skips the number format check.
                        If (xlCompFlag And CompRangeStatuses.NumberFormat) Then
                            rst.AddResult(CompStringProperty(xlRange1.NumberFormat, xlRange2.NumberFormat))
                        End If
                        If (xlCompFlag And CompRangeStatuses.Alignment) Then
                            rst.AddResult(CompIntegerProperty(xlRange1.HorizontalAlignment, xlRange2.HorizontalAlignment))
                            rst.AddResult(CompIntegerProperty(xlRange1.VerticalAlignment, xlRange2.VerticalAlignment))
                        End If
                        If (xlCompFlag And CompRangeStatuses.Font) Then
                            rst.AddResult(CompFont(xlRange1.Font, xlRange2.Font))
                        End If
                        If (xlCompFlag And CompRangeStatuses.Border) Then
                            rst.AddResult(CompBorders(xlRange1.Borders, xlRange2.Borders))
                        End If
                        If (xlCompFlag And CompRangeStatuses.Interior) Then
                            ' Interior colour is compared as a Double, while Pattern and
                            ' PatternColor go through the integer conversion.
                            rst.AddResult(CompDoubleProperty(xlRange1.Interior.Color, xlRange2.Interior.Color))
                            rst.AddResult(CompIntegerProperty(xlRange1.Interior.Pattern, xlRange2.Interior.Pattern))
                            rst.AddResult(CompIntegerProperty(xlRange1.Interior.PatternColor, xlRange2.Interior.PatternColor))
                        End If
                        If (xlCompFlag And CompRangeStatuses.Lock) Then
                            rst.AddResult(CompBooleanProperty(xlRange1.Locked, xlRange2.Locked))
                        End If
                    End If
                End If
            End If
        End If
        Return rst.IsRight
    End Function
    ''' <summary>
    ''' 範囲オブジェクトを比較する為の判定項目の内容
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum CompRangeStatuses
#Disable Warning QPU004 ' Avoid using incrementing enum values
        ''' <summary>
        ''' The values are distinct powers of two, so groups combine with Or. All is 63, the sum
        ''' 1+2+4+8+16+32 of every flag.
        ''' </summary>
        NumberFormat = 1
        Alignment = 2
        Font = 4
        Border = 8
        Interior = 16
        Lock = 32
        All = 63
#Enable Warning QPU004 ' Avoid using incrementing enum values
    End Enum
    ''' <summary>
    ''' Compares two late-bound property values. Both Nothing or both DBNull match, and exactly one
    ''' of them fails; otherwise both are converted to the target type and compared. Excel reports a
    ''' property that differs across a multi-cell range as DBNull, so two such mixed ranges compare
    ''' equal here. A value that cannot convert makes CType throw out of the helper.
    ''' </summary>
    Public Shared Function CompBooleanProperty(ByVal object1 As Object, ByVal object2 As Object) As Boolean
        Dim rst As New clsResult
        If IsNothing(object1) And IsNothing(object2) Then
            rst.AddResult(True)
        Else
            If IsNothing(object1) Or IsNothing(object2) Then
                rst.AddResult(False)
            Else
                If IsDBNull(object1) And IsDBNull(object2) Then
                    rst.AddResult(True)
                Else
                    If IsDBNull(object1) Or IsDBNull(object2) Then
                        rst.AddResult(False)
                    Else
                        rst.AddResult(CType(object1, Boolean) = CType(object2, Boolean))
                    End If
                End If
            End If
        End If
        Return rst.IsRight
    End Function
    ''' <summary>
    ''' CType to Integer rounds a fractional value, so 2.4 and 2 compare as equal here.
    ''' </summary>
    Public Shared Function CompIntegerProperty(ByVal object1 As Object, ByVal object2 As Object) As Boolean
        Dim rst As New clsResult
        If IsNothing(object1) And IsNothing(object2) Then
            rst.AddResult(True)
        Else
            If IsNothing(object1) Or IsNothing(object2) Then
                rst.AddResult(False)
            Else
                If IsDBNull(object1) And IsDBNull(object2) Then
                    rst.AddResult(True)
                Else
                    If IsDBNull(object1) Or IsDBNull(object2) Then
                        rst.AddResult(False)
                    Else
                        rst.AddResult(CType(object1, Integer) = CType(object2, Integer))
                    End If
                End If
            End If
        End If
        Return rst.IsRight
    End Function
    ''' <summary>
    ''' Uses exact Double equality with no tolerance, as for colours and font sizes passed in by the
    ''' callers above.
    ''' </summary>
    Public Shared Function CompDoubleProperty(ByVal object1 As Object, ByVal object2 As Object) As Boolean
        Dim rst As New clsResult
        If IsNothing(object1) And IsNothing(object2) Then
            rst.AddResult(True)
        Else
            If IsNothing(object1) Or IsNothing(object2) Then
                rst.AddResult(False)
            Else
                If IsDBNull(object1) And IsDBNull(object2) Then
                    rst.AddResult(True)
                Else
                    If IsDBNull(object1) Or IsDBNull(object2) Then
                        rst.AddResult(False)
                    Else
                        rst.AddResult(CType(object1, Double) = CType(object2, Double))
                    End If
                End If
            End If
        End If
        Return rst.IsRight
    End Function
    Public Shared Function CompStringProperty(ByVal object1 As Object, ByVal object2 As Object) As Boolean
        Dim rst As New clsResult
        If IsNothing(object1) And IsNothing(object2) Then
            rst.AddResult(True)
        Else
            If IsNothing(object1) Or IsNothing(object2) Then
                rst.AddResult(False)
            Else
                If IsDBNull(object1) And IsDBNull(object2) Then
                    rst.AddResult(True)
                Else
                    If IsDBNull(object1) Or IsDBNull(object2) Then
                        rst.AddResult(False)
                    Else
                        rst.AddResult(CType(object1, String) = CType(object2, String))
                    End If
                End If
            End If
        End If
        Return rst.IsRight
    End Function
    ''' <summary>
    ''' Fonts are matched on Color, Name and Size only; Bold, Italic and other font properties take
    ''' no part.
    ''' </summary>
    Public Shared Function CompFont(ByVal object1 As Font, ByVal object2 As Font) As Boolean
        Dim rst As New clsResult
        If IsNothing(object1) And IsNothing(object2) Then
            rst.AddResult(True)
        Else
            If IsNothing(object1) Or IsNothing(object2) Then
                rst.AddResult(False)
            Else
                If IsDBNull(object1) And IsDBNull(object2) Then
                    rst.AddResult(True)
                Else
                    If IsDBNull(object1) Or IsDBNull(object2) Then
                        rst.AddResult(False)
                    Else
                        rst.AddResult(CompDoubleProperty(object1.Color, object2.Color))
                        rst.AddResult(CompStringProperty(object1.Name, object2.Name))
                        rst.AddResult(CompDoubleProperty(object1.Size, object2.Size))
                    End If
                End If
            End If
        End If
        Return rst.IsRight
    End Function
    ''' <summary>
    ''' Checks the collection-wide LineStyle and Color first, then each edge and the inside borders
    ''' through CompBorder.
    ''' </summary>
    Public Shared Function CompBorders(ByVal object1 As Borders, ByVal object2 As Borders) As Boolean
        Dim rst As New clsResult
        If IsNothing(object1) And IsNothing(object2) Then
            rst.AddResult(True)
        Else
            If IsNothing(object1) Or IsNothing(object2) Then
                rst.AddResult(False)
            Else
                If IsDBNull(object1) And IsDBNull(object2) Then
                    rst.AddResult(True)
                Else
                    If IsDBNull(object1) Or IsDBNull(object2) Then
                        rst.AddResult(False)
                    Else
                        rst.AddResult(CompIntegerProperty(object1.LineStyle, object2.LineStyle))
                        rst.AddResult(CompDoubleProperty(object1.Color, object2.Color))
                        rst.AddResult(CompBorder(object1.Item(XlBordersIndex.xlEdgeTop), object2.Item(XlBordersIndex.xlEdgeTop)))
                        rst.AddResult(CompBorder(object1.Item(XlBordersIndex.xlEdgeTop), object2.Item(XlBordersIndex.xlEdgeTop)))
                        rst.AddResult(CompBorder(object1.Item(XlBordersIndex.xlEdgeBottom), object2.Item(XlBordersIndex.xlEdgeBottom)))
                        rst.AddResult(CompBorder(object1.Item(XlBordersIndex.xlEdgeLeft), object2.Item(XlBordersIndex.xlEdgeLeft)))
                        rst.AddResult(CompBorder(object1.Item(XlBordersIndex.xlEdgeRight), object2.Item(XlBordersIndex.xlEdgeRight)))
                        rst.AddResult(CompBorder(object1.Item(XlBordersIndex.xlInsideHorizontal), object2.Item(XlBordersIndex.xlInsideHorizontal)))
                        rst.AddResult(CompBorder(object1.Item(XlBordersIndex.xlInsideVertical), object2.Item(XlBordersIndex.xlInsideVertical)))
                    End If
                End If
            End If
        End If
        Return rst.IsRight
    End Function
    ''' <summary>
    ''' A single border is matched on its LineStyle and Color only.
    ''' </summary>
    Public Shared Function CompBorder(ByVal object1 As Border, ByVal object2 As Border) As Boolean
        Dim rst As New clsResult
        If IsNothing(object1) And IsNothing(object2) Then
            rst.AddResult(True)
        Else
            If IsNothing(object1) Or IsNothing(object2) Then
                rst.AddResult(False)
            Else
                If IsDBNull(object1) And IsDBNull(object2) Then
                    rst.AddResult(True)
                Else
                    If IsDBNull(object1) Or IsDBNull(object2) Then
                        rst.AddResult(False)
                    Else
                        rst.AddResult(CompIntegerProperty(object1.LineStyle, object2.LineStyle))
                        rst.AddResult(CompDoubleProperty(object1.Color, object2.Color))
                    End If
                End If
            End If
        End If
        Return rst.IsRight
    End Function
    Public Shared Function CompValidation(ByVal object1 As Validation, ByVal object2 As Validation) As Boolean
        Dim rst As New clsResult
        Dim object1TypeFlag As Boolean = False
        Dim object2TypeFlag As Boolean = False
        ' Reading Validation.Type throws when the range has no validation rule, so each probe
        ' records whether a rule exists. The probes run before the Nothing checks, and a Nothing
        ' object also ends up with its flag False.
        Try
            Dim tmp1 As XlDVType = object1.Type
            object1TypeFlag = True
        Catch ex As Exception
            object1TypeFlag = False
        End Try
        Try
            Dim tmp2 As XlDVType = object2.Type
            object2TypeFlag = True
        Catch ex As Exception
            object2TypeFlag = False
        End Try

        If IsNothing(object1) And IsNothing(object2) Then
            rst.AddResult(True)
        Else
            If IsNothing(object1) Or IsNothing(object2) Then
                rst.AddResult(False)
            Else
                If IsDBNull(object1) And IsDBNull(object2) Then
                    rst.AddResult(True)
                Else
                    If IsDBNull(object1) Or IsDBNull(object2) Then
                        rst.AddResult(False)
                    Else
                        ' No rule on either side counts as a match, and a rule on only one side is
                        ' a mismatch. Only when both sides have rules are the fifteen properties
                        ' below compared.
                        If Not object1TypeFlag And Not object2TypeFlag Then
                            rst.AddResult(True)
                        Else
                            If object1TypeFlag Xor object2TypeFlag Then
                                rst.AddResult(False)
                            Else
                                rst.AddResult(object1.AlertStyle = object2.AlertStyle)
                                rst.AddResult(object1.ErrorMessage = object2.ErrorMessage)
                                rst.AddResult(object1.ErrorTitle = object2.ErrorTitle)
                                rst.AddResult(object1.Formula1 = object2.Formula1)
                                rst.AddResult(object1.Formula2 = object2.Formula2)
                                rst.AddResult(object1.IgnoreBlank = object2.IgnoreBlank)
                                rst.AddResult(object1.IMEMode = object2.IMEMode)
                                rst.AddResult(object1.InCellDropdown = object2.InCellDropdown)
                                rst.AddResult(object1.InputMessage = object2.InputMessage)
                                rst.AddResult(object1.InputTitle = object2.InputTitle)
                                rst.AddResult(object1.Operator = object2.Operator)
                                rst.AddResult(object1.ShowError = object2.ShowError)
                                rst.AddResult(object1.ShowInput = object2.ShowInput)
                                rst.AddResult(object1.Type = object2.Type)
                                rst.AddResult(object1.Value = object2.Value)
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return rst.IsRight
    End Function
    ''' <summary>
    '''コメント比較
    ''' </summary>
    ''' <param name="object1">解答者のコメント内容</param>
    ''' <param name="object2">正解のコメント内容</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CompComment(ByVal object1 As String, ByVal object2 As String) As Boolean
        ' Only the answer text is cut, after its first colon, which drops a prefix such as an
        ' author name. For "User: Check total", the compared text is "Check total". The expected
        ' text is only trimmed, and a colon inside the note body also cuts the text at that point.
        Dim colonPos As Integer = object1.IndexOf(":")

        If colonPos < 0 Then
            Return clsOfficeQuest.CompStr(object1.Trim(), object2.Trim())
        Else
            Return clsOfficeQuest.CompStr(object1.Substring(colonPos + 1).Trim(), object2.Trim())
        End If


    End Function
    Public Shared Function WriteExcelXML(ByRef app As Microsoft.Office.Interop.Excel.Application) As String
        Dim rtnDir As String = ""
        Try
            Dim DisplayAlerts As Boolean = app.DisplayAlerts
            ' Alerts are turned off so the save raises no prompt. The Finally puts back the
            ' caller's setting even if Save throws.
            app.DisplayAlerts = False
            Try
                app.ActiveWorkbook.Save()
            Finally
                app.DisplayAlerts = DisplayAlerts
            End Try
            ' The copy is taken from Desktop, then the study documents folder, then the study
            ' folder, under the active workbook's Name. The workbook file is expected to sit at
            ' that location.
            Dim folderName As String = Path.Combine(clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
            Dim studyFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), folderName)
            ' The extraction folder is named __ plus the workbook file name and sits beside the
            ' workbook. temp.zip, the copied workbook, remains inside it after extraction.
            Dim xmlFolder As String = Path.Combine(studyFolder, "__" + app.ActiveWorkbook.Name)
            Dim workfilePath As String = Path.Combine(xmlFolder, "temp.zip")
            My.Computer.FileSystem.CreateDirectory(xmlFolder)
            ' Overwrite is True, so a repeat call replaces the earlier temp.zip.
            My.Computer.FileSystem.CopyFile(Path.Combine(studyFolder, app.ActiveWorkbook.Name), workfilePath, True)

            ' The workbook file is read as a zip package with entry names decoded as shift_jis.
            ' Existing files are overwritten, so a repeat call refreshes the folder.
            Using zip1 As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(workfilePath, New Ionic.Zip.ReadOptions With {.Encoding = System.Text.Encoding.GetEncoding("shift_jis")})
                zip1.ExtractExistingFile = Ionic.Zip.ExtractExistingFileAction.OverwriteSilently
                zip1.ExtractAll(xmlFolder)
            End Using
            ' On success, the returned folder is the path that GetSheetXmlPath and DeleteExcelXML
            ' expect. Any failure along the way returns an empty string instead.
            rtnDir = xmlFolder

        Catch ex As Exception
            rtnDir = ""
        End Try
        Return rtnDir
    End Function
    Public Shared Function DeleteExcelXML(filePath As String) As Boolean
        Try
            ' An empty path or a folder that does not exist returns True without doing anything. A
            ' Nothing path throws inside the Try and returns False, as does any failure while
            ' deleting.
            If filePath.Length > 0 AndAlso Directory.Exists(filePath) = True Then
                clsMosBase.DeleteInnerFiles(filePath)
                Directory.Delete(filePath, True)
            End If
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    Public Shared Function GetDocumentPropertyValue(ByVal oDocProps As Object, ByVal propertyName As String) As String
        Dim propertyValue As String = Nothing

        Try
            ' The properties collection is reached by late binding through reflection, reading
            ' Item(propertyName) and then its Value, which is turned into text. A missing
            ' property, or a Value of Nothing whose ToString throws, yields Nothing rather than an
            ' exception.
            Dim DocumentProperty As Object = oDocProps.GetType().InvokeMember("Item", System.Reflection.BindingFlags.GetProperty, Nothing, oDocProps, New Object() {propertyName})
            propertyValue = DocumentProperty.GetType().InvokeMember("Value", System.Reflection.BindingFlags.GetProperty, Nothing, DocumentProperty, New Object() {}).ToString
        Catch ex As Exception
            propertyValue = Nothing
        End Try

        Return propertyValue
    End Function
    Public Shared Function getArgList(ByVal formulaName As String, ByVal formulaString As String) As String()

        Dim rtnStrList() As String = Nothing

        ' The formula is accepted only when it starts with =NAME( and its first ) is its last
        ' character. Nested calls such as =SUM(ABS(A1)) therefore return Nothing.
        Dim checkStr As String = "=" + formulaName + "("

        '数式は"=関数名("を含み
        '最後の文字が")"でないといけない
        If (formulaString.IndexOf(checkStr) = 0) And (formulaString.IndexOf(")") = formulaString.Length - 1) Then
            ' For =SUM(A1,B2), the prefix is 5 characters and the length 11, so Substring(5, 5)
            ' gives A1,B2 and the result is {A1, B2}. =NOW() gives one empty string. A comma
            ' inside quoted text also splits.
            rtnStrList = formulaString.Substring(checkStr.Length, formulaString.Length - checkStr.Length - ")".Length).Split(","c)
        End If


        ' Nothing means the formula did not have the expected shape.
        Return rtnStrList
    End Function

    ''' <summary>
    ''' 引数を解析し
    ''' </summary>
    ''' <param name="str1"></param>
    ''' <param name="str2"></param>
    ''' <returns>
    ''' 引数が合ってたらTrue
    ''' </returns>
    ''' <remarks></remarks>
    Public Shared Function isSameList(ByVal str1() As String, ByVal str2() As String) As Boolean
        ' Compares the lists as multisets of trimmed strings: order is ignored but each value's
        ' count must match. {A1, B2} against {B2, A1} is True, while {A1, A1} against {A1} is
        ' False. Passing Nothing for either array makes For Each throw a NullReferenceException.
        Dim rst As New clsResult

        Dim checkList As New List(Of String)

        For Each str As String In str1
            checkList.Add(str.Trim())
        Next

        For Each str As String In str2
            Dim tmpStr As String = str.Trim()
            ' Remove takes out only the first equal entry, so each duplicate in str2 must be
            ' matched by its own entry from str1.
            If checkList.Contains(tmpStr) Then
                checkList.Remove(tmpStr)
            Else
                rst.AddResult(False)
                ' Stops at the first value in str2 that has nothing left to match in str1.
                Exit For
            End If
        Next
        ' Entries still left mean str1 had values that str2 lacks.
        rst.AddResult(checkList.Count = 0)
        Return rst.IsRight
    End Function
    Public Function findSheetNumber(ByVal findName As String) As Integer
        ' Returns -1 when no worksheet matches; otherwise it returns the 1-based position in
        ' Sheets.
        Dim rtnValue As Integer = -1
        For i As Integer = 1 To _Excel.App.ActiveWorkbook.Sheets.Count
            Try
                ' A chart sheet fails this cast and the empty Catch skips it. It still counts
                ' toward the index, because Sheets holds both kinds of sheet.
                Dim ws As _Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(i), _Worksheet)
                ' StrConv with vbWide turns half-width characters into full-width ones, so names
                ' that differ only in width, such as Sheet1 and Ｓｈｅｅｔ１, match.
                If ws.Type = XlSheetType.xlWorksheet AndAlso StrConv(ws.Name, vbWide) = StrConv(findName, vbWide) Then
                    rtnValue = i
                    Exit For
                End If
            Catch ex As Exception
            End Try
        Next
        Return rtnValue
    End Function
    Public Function findChartSheetNumber(ByVal findName As String) As Integer
        Dim rtnValue As Integer = -1
        For i As Integer = 1 To _Excel.App.ActiveWorkbook.Sheets.Count
            ' TypeName is checked first so that DirectCast runs only on chart sheets. The
            ' width-insensitive name match works as in findSheetNumber, and -1 means no chart
            ' sheet matched.
            If TypeName(_Excel.App.ActiveWorkbook.Sheets.Item(i)) = "Chart" AndAlso StrConv(DirectCast(_Excel.App.ActiveWorkbook.Sheets.Item(i), _Chart).Name, vbWide) = StrConv(findName, vbWide) Then
                rtnValue = i
                Exit For
            End If
        Next
        Return rtnValue
    End Function
    ''' <summary>
    ''' シートの内部パスを取得する
    ''' </summary>
    ''' <param name="excelXmlPath">EXCELファイル展開時のディレクトリパス</param>
    ''' <param name="sheetName">シート名</param>
    ''' <returns>シート名が有効なら内部パスの文字列、無効なら空文字を返す</returns>
    Public Function GetSheetXmlPath(ByVal excelXmlPath As String, ByVal sheetName As String) As String
        Dim rtnValue As String = ""
        Try
            Dim xmlDoc As New System.Xml.XmlDocument()
            Dim nsmgr As New System.Xml.XmlNamespaceManager(xmlDoc.NameTable)
            clsXml.AddNamespace(nsmgr)
            ' The prefix xl is bound to the SpreadsheetML main namespace so that the XPath below
            ' can reach elements in workbook.xml's default namespace.
            nsmgr.AddNamespace("xl", "http://schemas.openxmlformats.org/spreadsheetml/2006/main")

            ' Reads from the folder produced by WriteExcelXML, where workbook.xml lists each
            ' sheet's name and relationship id.
            xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(Path.Combine(excelXmlPath, "xl\workbook.xml")))


            Dim selNode As System.Xml.XmlNode = Nothing
            For Each sheetNode As System.Xml.XmlNode In xmlDoc.SelectNodes("/xl:workbook/xl:sheets/xl:sheet", nsmgr)
                Dim nameAttr As System.Xml.XmlAttribute = sheetNode.Attributes("name")
                ' The name must match exactly, with no width conversion as in findSheetNumber.
                If IsNothing(nameAttr) = False AndAlso nameAttr.Value = sheetName Then
                    selNode = sheetNode
                    Exit For
                End If
            Next
            If IsNothing(selNode) = False Then
                ' The attribute is looked up by qualified name, so it is found only when the
                ' relationships namespace uses the prefix r, as Excel writes it.
                Dim attr As System.Xml.XmlAttribute = selNode.Attributes("r:id")
                Dim relationshipNode As System.Xml.XmlNode = Nothing
                If IsNothing(attr) = False Then

                    ' xmlDoc is reused for the rels part. The walk goes from the document node to
                    ' the Relationships element and stops at the first Relationship whose Id
                    ' equals the sheet's r:id. A Relationship without an Id makes .Value throw,
                    ' which ends in the empty result.
                    xmlDoc.LoadXml(My.Computer.FileSystem.ReadAllText(Path.Combine(excelXmlPath, "xl\_rels\workbook.xml.rels")))
                    For Each selNode1 As System.Xml.XmlNode In xmlDoc.SelectNodes("/", nsmgr)
                        For Each selNode2 As System.Xml.XmlNode In selNode1.ChildNodes
                            If selNode2.Name = "Relationships" Then
                                For Each selNode3 As System.Xml.XmlNode In selNode2.ChildNodes
                                    If selNode3.Name = "Relationship" AndAlso
                                    selNode3.Attributes("Id").Value = attr.Value Then
                                        relationshipNode = selNode3
                                        Exit For
                                    End If
                                Next
                            End If
                            If IsNothing(relationshipNode) = False Then
                                Exit For
                            End If
                        Next
                        If IsNothing(relationshipNode) = False Then
                            Exit For
                        End If
                    Next

                End If
                If IsNothing(relationshipNode) = False Then
                    ' Target is unescaped and is relative to the xl folder, for example
                    ' worksheets/sheet1.xml.
                    rtnValue = System.Uri.UnescapeDataString(relationshipNode.Attributes("Target").Value)
                End If
            End If

        Catch ex As Exception
            ' Missing files, bad XML and a sheet name that is not found all end with an empty
            ' string.
            rtnValue = ""
        End Try

        Return rtnValue
    End Function
    Private Function GetBackupTime() As String
        ' Falls back to _Form.timeStr only when velrovikExam.timeStr is Nothing.
        If velrovikExam.timeStr Is Nothing Then
            Return _Form.timeStr
        Else
            Return velrovikExam.timeStr
        End If
    End Function
    ''' <summary>
    ''' 印刷時余白(カスタム余白)項目をWOBでエスケープする
    ''' </summary>
    Public Class CustomMargin
        ''' <summary>
        ''' 印刷時余白(カスタム余白)のレジストリキーの文字列配列
        ''' </summary>
        Private ReadOnly _TmpRegKeyList As String() =
            {
            "CustomTopMargin",
            "CustomBottomMargin",
            "CustomLeftMargin",
            "CustomRightMargin",
            "CustomHeaderMargin",
            "CustomFooterMargin"
            }
        ''' <summary>
        ''' 印刷時余白(カスタム余白)のレジストリキーと値のペアを保持するコレクション
        ''' </summary>
        Private _TmpRegValueList As New Generic.Dictionary(Of String, Long)
        ''' <summary>
        ''' レジストリキーと値のペアを保持するコレクションをクリアする
        ''' </summary>
        Public Sub Clear()
            ' After Clear, a later Restore finds no stored values and deletes any of the six
            ' margin values that exist in the registry.
            Me._TmpRegValueList.Clear()
        End Sub
        ''' <summary>
        ''' レジストリキーと値のペアを保持するコレクションにエスケープ時の値をセット
        ''' </summary>
        ''' <param name="isClear">エスケープ時にレジストリの値を消すかどうか</param>
        Public Sub Escape(Optional isClear As Boolean = True)
            ' The Office options key must already exist. OpenSubKey returns Nothing otherwise, and
            ' the next GetValue throws, since nothing here catches the error.
            Dim op As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey(clsMos.OfficeOptionsKey, True)
            ' Discards earlier entries, so only this call's values are restored later.
            Me._TmpRegValueList.Clear()
            For Each key As String In _TmpRegKeyList
                Dim obj As Object = op.GetValue(key)
                If IsNothing(obj) = False Then
                    ' Only values that are present are recorded. A value missing from the
                    ' dictionary is what tells Restore to delete it later.
                    Me._TmpRegValueList.Add(key, CType(obj, Long))
                    If isClear = True Then
                        op.DeleteValue(key)
                    End If
                End If
            Next
            op.Close()
        End Sub
        ''' <summary>
        ''' レジストリキーと値のペアを保持するコレクション値にレジストリをセット
        ''' </summary>
        Public Sub Restore()
            Dim val As Long
            Dim op As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey(clsMos.OfficeOptionsKey, True)
            For Each key As String In _TmpRegKeyList
                ' Stored values are written back as DWORDs. Values absent at Escape time are
                ' deleted, so each margin value returns to whether it existed before.
                If Me._TmpRegValueList.TryGetValue(key, val) Then
                    op.SetValue(key, val, RegistryValueKind.DWord)
                Else
                    If IsNothing(op.GetValue(key)) = False Then
                        op.DeleteValue(key)
                    End If

                End If
            Next
            op.Close()
        End Sub
    End Class
    ''' <summary>
    ''' WOBでマクロ周りをエスケープするクラス
    ''' </summary>
    ''' <remarks></remarks>
    Public Class MacroRegValues
        ''' <summary>
        ''' WOBでレジストリをエスケープしたかどうかのフラグを保存するファイル名
        ''' </summary>
        ''' <remarks></remarks>
        Private Shared _FilePath As String = Path.Combine(clsMosBase.GetHistoryFolderPath, "userSettings.xml")
        ''' <summary>
        ''' Accessに対してプログラムからのアクセスを信頼する場合1
        ''' </summary>
        ''' <remarks></remarks>
        Public _tmpAccessVBOM As Long = 0
        ''' <summary>
        ''' マクロの実行可否を選択する場合2
        ''' </summary>
        ''' <remarks></remarks>
        Public _tmpVBAWarnings As Long = 2
        ''' <summary>
        ''' 信頼できる文書の機能を無効にする場合1
        ''' </summary>
        ''' <remarks></remarks>
        Public _tmpDisableTrustedDocuments As Long = 0
        ''' <summary>
        ''' DisableTrustedDocuments is kept in a Trusted Documents subkey under the same security
        ''' key as AccessVBOM and VBAWarnings.
        ''' </summary>
        Private Shared ReadOnly _TrustedDocumentsPath As String = Path.Combine(clsMos.OfficeSecurityKey, "Trusted Documents")

        ''' <summary>
        ''' マクロ周りに対するエスケープの処理
        ''' </summary>
        ''' <param name="accessVBOM">Accessに対してプログラムからのアクセスを信頼する場合1</param>
        ''' <param name="VBAWarnings">マクロの実行可否を選択する場合2</param>
        ''' <param name="DisableTrustedDocuments">信頼できる文書の機能を無効にする場合1</param>
        ''' <remarks></remarks>
        Public Sub Escape(Optional ByVal accessVBOM As Long = 1, _
                          Optional ByVal VBAWarnings As Long = 2, _
                          Optional ByVal DisableTrustedDocuments As Long = 1)
            Dim obj As Object
            Try

                ' CreateSubKey opens the key or creates it, so the security key does not need to
                ' exist beforehand.
                Dim macroKey As RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey(clsMos.OfficeSecurityKey)
                obj = macroKey.GetValue("AccessVBOM")
                ' An absent value is recorded as 0 for AccessVBOM, 2 for VBAWarnings and 0 for
                ' DisableTrustedDocuments. Restore later writes these defaults rather than
                ' deleting the value.
                _tmpAccessVBOM = 0
                If IsNothing(obj) = False Then
                    _tmpAccessVBOM = CType(obj, Long)
                End If
                ' Each original value is written to the XML before the new value is set. The file
                ' therefore holds the state from before the escape even if a later step throws,
                ' and the empty Catch then leaves the remaining settings unchanged.
                clsCommon.WriteUserSettingsXml(_FilePath, "AccessVBOM", _tmpAccessVBOM)
                macroKey.SetValue("AccessVBOM", accessVBOM, RegistryValueKind.DWord)
                obj = macroKey.GetValue("VBAWarnings")

                _tmpVBAWarnings = 2
                If IsNothing(obj) = False Then
                    _tmpVBAWarnings = CType(obj, Long)
                End If
                clsCommon.WriteUserSettingsXml(_FilePath, "VBAWarnings", _tmpVBAWarnings)
                macroKey.SetValue("VBAWarnings", VBAWarnings, RegistryValueKind.DWord)
                macroKey.Close()
                Dim TrustedDocuments As RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey(_TrustedDocumentsPath)
                obj = TrustedDocuments.GetValue("DisableTrustedDocuments")

                _tmpDisableTrustedDocuments = 0
                If IsNothing(obj) = False Then
                    _tmpDisableTrustedDocuments = CType(obj, Long)
                End If
                clsCommon.WriteUserSettingsXml(_FilePath, "DisableTrustedDocuments", _tmpDisableTrustedDocuments)
                TrustedDocuments.SetValue("DisableTrustedDocuments", DisableTrustedDocuments, RegistryValueKind.DWord)
                TrustedDocuments.Close()
            Catch ex As Exception
            End Try

        End Sub

        Public Sub Restore()
            Try
                Dim macroKey As RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey(clsMos.OfficeSecurityKey)
                ' Restore reads the XML file, not the _tmp fields, so it also works in a new
                ' instance or a new process. Any exception ends Restore silently, possibly after
                ' some values have already been written.
                macroKey.SetValue("AccessVBOM", clsCommon.ReadUserSettingsXml(_FilePath, "AccessVBOM"), RegistryValueKind.DWord)
                macroKey.SetValue("VBAWarnings", clsCommon.ReadUserSettingsXml(_FilePath, "VBAWarnings"), RegistryValueKind.DWord)
                macroKey.Close()

                Dim TrustedDocuments As RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey(_TrustedDocumentsPath)
                TrustedDocuments.SetValue("DisableTrustedDocuments", clsCommon.ReadUserSettingsXml(_FilePath, "DisableTrustedDocuments"), RegistryValueKind.DWord)
                TrustedDocuments.Close()

            Catch ex As Exception

            End Try

        End Sub
    End Class



End Class
