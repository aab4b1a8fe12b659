''' <summary>
''' Holds the fixed settings for one course edition: display names, relative folder names, Office
''' registry keys, window and process names, XML namespace prefixes, and the rules for choosing
''' random-exam questions. Shared helpers start a separate Excel instance through COM to read or set
''' a command bar's visibility. Each helper quits and releases that instance whether the call
''' succeeds or not. The remaining functions build Excel macro and template folder paths under the
''' user's profile. They offer a packaged-Office variant only for the macro folder.
''' </summary>
Public Class clsMos
	Inherits clsMosBase

       ' ↓マクロ制御されるためバージョン更新時には命名を統一せよ
	Public Shared ReadOnly VersionCode As String = "01.001"

       Public Shared ReadOnly AppConstName As String = "MOS Excel 365 Expert"

	Public Shared ReadOnly BookConstName As String = "MOS Excel 365 Expert 対策テキスト＆問題集"

       Public Shared ReadOnly VelrovikUrl As String = "https://www.publisher.example/goods/downloads/officespecialist/fpt2401/aj57a/movie/index.html"
	Public Shared ReadOnly UpdatePage As String = "https://www.publisher.example/goods/downloads/officespecialist/fpt2401/update.html"

	Public Shared ReadOnly CourseName As String = "Excel 365 Expert"
	Public Shared ReadOnly TextName As String = "Excel" ' Excelのみを格納
	Public Shared ReadOnly TextNameForCSV As String = "Excel 365 Expert"
       Public Shared ReadOnly LevelName As String = "上級(エキスパート)" 'データベース検索用 。共通テーブルの「level」
	Public Shared ReadOnly HistoryFolderName As String = "Example Publisher History\MOS 365-Excel Expert"

       Public Shared ReadOnly AuthFolderName As String = "Example Publisher Auth\MOS 365-Excel Expert"
       Public Shared ReadOnly ProfilesFolderName As String = "Example Publisher Profiles\MOS 365-Excel Expert"

       Friend Shared ReadOnly _StudyDocumentsFolderName As String = "Example Publisher Documents"
	Friend Shared ReadOnly _StudyFolderName As String = "MOS 365-Excel Expert(2)"

	Public Shared ReadOnly PrintTitleName As String = "MOS Excel 365 Expert"
	Friend Shared ReadOnly _IconName As String = "MOS365.icon.ico"
	Public Shared ReadOnly OfficeAppClassName As String = "clsExcelWindow"
	''' <summary>
	''' The registry keys below hard-code the same 16.0 segment, so changing this value alone does
	''' not move them.
	''' </summary>
	Friend Shared ReadOnly _OfficeVersion As String = "16.0"
	Public Shared ReadOnly OfficeProductName As String() = {"365", "2021", "2024"}

	''' <summary>
	''' ランダム試験時標準モードとして常に選択される標準群インデックス（数）
	''' (1,2,3,4)
	''' </summary>
	Public Shared ReadOnly _RandomMustSelectStandardPatterns As Integer = 1 ' (1,2,3,4)

       ''' <summary>
	''' ランダムモード時の出題パターン
	''' (Dictionary(key:大項目index, value:出題数))
	''' </summary>
	Public Shared ReadOnly _RandomQuestPatterns As New List(Of Dictionary(Of Integer, Integer))() From {
           New Dictionary(Of Integer, Integer) From {
               {4, 2}, {5, 1}, {6, 2}
           }
       }

       ''' <summary>
       ''' ランダムモード出題時に必ず出題される大項目のリスト
       ''' Tuple(Item1 : 出題数, Item2 : List(Of 出題される大項目))
       ''' </summary>
       Public Shared ReadOnly _RandomMustSelectQuestPatterns As New List(Of Tuple(Of Integer, List(Of Tuple(Of Integer, Integer))))()

       ''' <summary>
       ''' ランダムモード出題時に出題されることのない大項目のリスト
       ''' Tuple(Item1 : 禁止条件に使用する問題数, Item2 : List(Of 出題禁止とする大項目))
       ''' </summary>
       Public Shared ReadOnly _RandomBanSelectQuestPatterns As New List(Of Tuple(Of Integer, List(Of Tuple(Of Integer, Integer))))() From {
           Tuple.Create(1, New List(Of Tuple(Of Integer, Integer)) From {Tuple.Create(1, 1), Tuple.Create(3, 5)}),
           Tuple.Create(1, New List(Of Tuple(Of Integer, Integer)) From {Tuple.Create(1, 5), Tuple.Create(5, 3)}),
           Tuple.Create(1, New List(Of Tuple(Of Integer, Integer)) From {Tuple.Create(1, 2), Tuple.Create(2, 4), Tuple.Create(5, 4)})
       }

       ''' <summary>
	''' 標準モード時の出題対象インデックス（項目名）
	''' </summary>
	Public Shared ReadOnly StandardList() As String = New String(3) {"ブックのオプションと設定の管理", "データの管理、書式設定", "高度な機能を使用した数式およびマクロの作成", "高度な機能を使用したグラフやテーブルの管理"}

	''' <summary>
	''' 解説フォームのラインカラー
	''' </summary>
	Public Shared ReadOnly InstructionFormLineColor As Color = Color.FromArgb(33, 115, 70)

       ' office関連のリソース
       ' CreateProcessする場合Wordならwinword.exeを指定する
       Public Shared ReadOnly OfficeAppName As String = "MOS Excel 365 Expert" 'レジストリキー名-インストール場所
	''' <summary>
	''' Executable name used when starting the Office process, as the comment above notes.
	''' </summary>
	Public Shared ReadOnly OfficeFileName As String = "EXCEL.EXE"
	''' <summary>
	''' Window class name of the Excel main window.
	''' </summary>
	Public Shared ReadOnly WindowClassName As String = "XLMAIN"
	Public Shared ReadOnly InnerWindowTitle As String = "Excel"
	''' <summary>
	''' The hive is not part of these subkey paths; each names a key under the Office 16.0 Excel
	''' tree.
	''' </summary>
	Public Shared ReadOnly OfficeInstallRootKey As String = "Software\Microsoft\Office\16.0\Excel\InstallRoot"
	Public Shared ReadOnly OfficeOptionsKey As String = "Software\Microsoft\Office\16.0\Excel\Options"
	Public Shared ReadOnly OfficeSecurityKey As String = "Software\Microsoft\Office\16.0\Excel\Security"
	Public Shared ReadOnly OfficeErrorCheckingKey As String = "Software\Microsoft\Office\16.0\Excel\Error Checking"
	Public Shared ReadOnly OfficeQuickPartsFileName As String = "Excel.officeUI"
	Public Shared ReadOnly OfficePreferEditLanguage As String = "SOFTWARE\Microsoft\Office\16.0\Common\LanguageResources\EnabledEditingLanguages"

       Public Shared ReadOnly MachineUuid As String = "SYSTEM\HardwareConfig"
	Public Shared ReadOnly ProductRootKey As String = "SOFTWARE\Example Publisher\EX365E"
	Public Shared ReadOnly ProductVersionKey As String = "ProductVersion"
	''' <summary>
	''' Each inner array is a {prefix, namespace URI} pair. There are fourteen pairs, covering
	''' package, markup-compatibility, relationships, VML, WordprocessingML, DrawingML, chart,
	''' diagram, picture, spreadsheet drawing and 2010/2009 extension namespaces.
	''' </summary>
	Public Shared ReadOnly XmlNamespaceList()() As String = New String()() {New String() {"pkg", "http://schemas.microsoft.com/office/2006/xmlPackage"}, New String() {"mc", "http://schemas.openxmlformats.org/markup-compatibility/2006"}, New String() {"r", "http://schemas.openxmlformats.org/officeDocument/2006/relationships"}, New String() {"o", "urn:schemas-microsoft-com:office:office"}, New String() {"v", "urn:schemas-microsoft-com:vml"}, New String() {"w", "http://schemas.openxmlformats.org/wordprocessingml/2006/main"}, New String() {"wp", "http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing"}, New String() {"a", "http://schemas.openxmlformats.org/drawingml/2006/main"}, New String() {"c", "http://schemas.openxmlformats.org/drawingml/2006/chart"}, New String() {"dgm", "http://schemas.openxmlformats.org/drawingml/2006/diagram"}, New String() {"pic", "http://schemas.openxmlformats.org/drawingml/2006/picture"}, New String() {"xdr", "http://schemas.openxmlformats.org/drawingml/2006/spreadsheetDrawing"}, New String() {"a14", "http://schemas.microsoft.com/office/drawing/2010/main"}, New String() {"x14", "http://schemas.microsoft.com/office/spreadsheetml/2009/9/main"}}

       ''' <summary>
       '''     ウィンドウアクティブ検知処理用ウィンドウハンドルリスト
       ''' </summary>
       Public Shared ReadOnly SubWindowHandleList()() As String = New String()() {}

	''' <summary>
	''' Officeアプリケーションオブジェクトの型情報を返すメソッド
	''' </summary>
	''' <returns></returns>
	Public Shared Function GetOfficeType() As Type
		' Returns the type whose name OfficeAppClassName holds as a string.
		Return GetType(clsExcelWindow)
	End Function

       ' コマンドバーの表示状態を取得する関数
       Public Shared Function getCmdbarDispStatus(cmdName As String) As Boolean
           ' Stays False when Excel cannot be started or the command bar name is unknown, because
           ' the Catch swallows those errors.
           Dim isVisible As Boolean = False

           Dim excelApp As Microsoft.Office.Interop.Excel.Application = Nothing
           Try
               ' CreateObject with the version-specific ProgID starts a new Excel instance through
               ' COM, so every call pays the cost of launching the application.
               excelApp = CreateObject("Excel.Application.16")
               ' CommandBars looks the bar up by name; an unknown name throws, and the result
               ' falls back to False.
               isVisible = excelApp.Application.CommandBars(cmdName).Visible
           Catch ex As Exception
               ' Do nothing
           Finally
               ' Quit ends the Excel instance, and FinalReleaseComObject drops all runtime
               ' references to it, so the Excel process does not linger after the call.
               If excelApp IsNot Nothing Then
                   excelApp.Quit()
                   System.Runtime.InteropServices.Marshal.FinalReleaseComObject(excelApp)
               End If
           End Try

           Return isVisible
       End Function

       ' コマンドバーの表示状態を設定する関数
       Public Shared Sub setCmdbarDispStatus(cmdName As String, blnVisible As Boolean)

           Dim excelApp As Microsoft.Office.Interop.Excel.Application = Nothing
           Try
               excelApp = CreateObject("Excel.Application.16")
               ' Errors are swallowed here too, so the caller cannot tell whether the visibility
               ' change took effect.
               excelApp.Application.CommandBars(cmdName).Visible = blnVisible
           Catch ex As Exception
               ' Do nothing
           Finally
               If excelApp IsNot Nothing Then
                   excelApp.Quit()
                   System.Runtime.InteropServices.Marshal.FinalReleaseComObject(excelApp)
               End If
           End Try
       End Sub

       Public Shared Function GetStoreFolderBasePath() As String
           ' This is the Roaming folder inside the packaged Office app's LocalCache under
           ' LocalApplicationData. GetMacroFolderPath uses it in place of the regular
           ' ApplicationData root.
           Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Packages", "Microsoft.Office.Desktop_8wekyb3d8bbwe", "LocalCache", "Roaming")
       End Function

       Public Shared Function GetMacroFolderPath(Optional isStore As Boolean = False) As String
           Dim macroPath As String
           ' With isStore False the result is ApplicationData\Microsoft\Excel. With True it is the
           ' packaged base above followed by Microsoft\Excel, so both keep the same relative tail.
           If isStore Then
               macroPath = IO.Path.Combine(GetStoreFolderBasePath(), "Microsoft", "Excel")
           Else
               macroPath = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Microsoft", "Excel")
           End If
           Return macroPath
       End Function

       Public Shared Function GetTemplatesChartsFolderPath() As String
           ' Unlike GetMacroFolderPath, this and the theme path functions below offer no packaged
           ' variant and always use ApplicationData.
           Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Microsoft", "Templates", "Charts")
       End Function

       Public Shared Function GetTemplatesDocumentThemesFolderPath() As String
           Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Microsoft", "Templates", "Document Themes")
       End Function

       Public Shared Function GetDocumentThemesThemeColorsPath() As String
           ' Theme Colors and Theme Fonts are subfolders of the path that
           ' GetTemplatesDocumentThemesFolderPath returns.
           Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Microsoft", "Templates", "Document Themes", "Theme Colors")
       End Function

       Public Shared Function GetDocumentThemesThemeFontsPath() As String
           Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Microsoft", "Templates", "Document Themes", "Theme Fonts")
       End Function

   End Class
