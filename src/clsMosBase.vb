' Shared helpers that build the folder and file paths the exam uses and manage files on disk. The
' history, profile and auth folders are created whenever their path is asked for. Exam data paths
' are only built, as data\<exam number>\... beside the application. Exam copy file names come from
' the exam number, category and source extension. DeleteInnerFiles, CopyDirectory and
' MoveDirectory return False instead of throwing. The nested clsStudyFolder moves any existing
' desktop study folder aside on Open, and on Close deletes its own folder and moves the saved one
' back.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Xml

''' <summary>
''' Declared MustInherit, yet every member shown is Shared, so callers reach it through the class
''' name.
''' </summary>
Public MustInherit Class clsMosBase

    ''' <summary>
    ''' IEの「入力履歴」のレジストリパス
    ''' </summary>
    Public Shared ReadOnly InternetExplorerKey As String = "Software\Microsoft\Internet Explorer"
    ''' <summary>
    ''' 試験数
    ''' </summary>
    Public Shared ReadOnly ExamQty As Int16 = 5
    ''' <summary>
    ''' 「最近使った文書」の保存の個数
    ''' </summary>
    Public Shared ReadOnly HistoryMaxQuestQty As Integer = 10
    ''' <summary>
    ''' Examの一つのカテゴリのランダム番号
    ''' </summary>
    Public Shared ReadOnly ExamRandomNo As Int16 = 99
    ''' <summary>
    ''' 最小画面サイズ（幅）
    ''' </summary>
    Public Shared ReadOnly MinScreenWidth As Integer = 1280
    ''' <summary>
    ''' 最小画面サイズ（高さ）
    ''' </summary>
    Public Shared ReadOnly MinScreenHeight As Integer = 768
    ''' <summary>
    ''' 列幅設定のときの dpi 実装サイズ
    ''' </summary>
    Public Shared ReadOnly RequirementDpi As Int16 = 96 ' 定義：ディスプレイの設定でのデフォルトのdpi

    ''' <summary>
    ''' IconName取得
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function GetMainIcon() As Icon
        ' clsMos._IconName must equal the embedded resource's full manifest name;
        ' GetManifestResourceStream returns Nothing when no resource matches.
        Dim asm As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly
        Return New Drawing.Icon(asm.GetManifestResourceStream(MOS365.clsMos._IconName))
    End Function

    ''' <summary>
    ''' 「最近使った文書」の保存フォルダ
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function GetHistoryFolderPath() As String
        ' 戻り値宣言
        Dim folderPath As String
        ' 初期処理
        ' ＜処理①＞ 履歴フォルダパス(ユーザ毎)保存先生成
        folderPath = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), MOS365.clsMos.HistoryFolderName)
        ' Created on every call if missing, so callers such as ExamTempFolderPath and the question
        ' classes always get an existing per-user folder.
        If System.IO.Directory.Exists(folderPath) = False Then System.IO.Directory.CreateDirectory(folderPath)
        ' 戻り処理
        Return folderPath
    End Function

    ''' <summary>
    ''' 認証保存先（全ユーザ用フォルダの場所または特別な場所）
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function GetAuthFolderPath() As String
        ' 初期設定
        Dim folderPath As String = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), MOS365.clsMos.AuthFolderName)
        ' Per-user application data path, substituted for the |APPDATA| token read from code.xml.
        Dim userAppPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        ' ＜処理①＞ 認証保存先（全ユーザ用フォルダの場所または特別な場所）生成
        Try
            ' BaseDirectory normally ends with a separator, so plain concatenation yields <app
            ' folder>\code.xml.
            Dim codePath As String = AppDomain.CurrentDomain.BaseDirectory & "code.xml"
            If File.Exists(codePath) Then
                ' code.xmlが存在する時
                Dim codeXml As XmlNode = clsXml.GetRootNode(clsXml.LoadXml(codePath, False))
                ' Only a filePath child of the root overrides the all-users default; e.g. text
                ' |APPDATA|\X becomes <ApplicationData>\X\<AuthFolderName>.
                If codeXml.SelectNodes("filePath").Count > 0 Then
                    ' The indexer takes the first filePath child when there are several.
                    folderPath = System.IO.Path.Combine(codeXml("filePath").InnerText.Replace("|APPDATA|", userAppPath), MOS365.clsMos.AuthFolderName)
                End If
            End If
        Catch ex As Exception
        End Try

        ' Any error reading code.xml leaves the default path; whichever path wins is created
        ' before returning.
        If System.IO.Directory.Exists(folderPath) = False Then System.IO.Directory.CreateDirectory(folderPath)

        ' 戻り処理
        Return folderPath
    End Function

    ''' <summary>
    ''' プロファイル保存先（全ユーザ用フォルダの場所）
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function GetProfilesFolderPath() As String
        ' 戻り値宣言
        Dim folderPath As String
        ' 初期処理
        ' ＜処理①＞ プロファイル保存先（全ユーザ用フォルダの場所）生成
        folderPath = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), MOS365.clsMos.ProfilesFolderName)
        ' Built under per-user ApplicationData, the same base as GetHistoryFolderPath, and created
        ' if missing.
        If System.IO.Directory.Exists(folderPath) = False Then System.IO.Directory.CreateDirectory(folderPath)
        ' 戻り処理
        Return folderPath
    End Function

    ''' <summary>
    ''' Examファイル名を取得する
    ''' </summary>
    ''' <param name="examNo"></param>
    ''' <returns></returns>
    Public Shared Function ExamFileName(sourceFileName As String, examNo As Int16) As String
        ' 戻り値宣言
        Dim fileName As String
        ' 初期処理
        Dim extName As String = Path.GetExtension(sourceFileName)
        ' ＜処理①＞ カテゴリ別Examファイル名設定
        fileName = String.Format("mogi{0}{1}", examNo, extName)
        ' Only the extension of sourceFileName is kept: ("Book.xlsx", 2) gives "mogi2.xlsx", and a
        ' name without an extension gives "mogi2".
        Return fileName
    End Function
    ''' <summary>
    ''' カテゴリ別Examファイル名を取得する
    ''' </summary>
    ''' <param name="sourceFileName">元のファイル名（ディレクトリを含まない）</param>
    ''' <param name="examNo">試験番号</param>
    ''' <returns></returns>
    Public Shared Function ExamFileName(sourceFileName As String, examNo As Int16, categoryNo As Short) As String
        ' 戻り値宣言
        Dim fileName As String
        ' 初期処理
        Dim _examNo As Int16 = velrovikStartMenu.Exam
        ' The category is zero-padded to two digits: ("a.docx", 3, 5) gives "mogi3-05.docx", while
        ' category 123 stays "mogi3-123.docx".
        Dim extName As String = Path.GetExtension(sourceFileName)
        ' ＜処理①＞ カテゴリ別Examファイル名設定
        fileName = String.Format("mogi{0}-{1:D2}{2}", examNo, categoryNo, extName)
        Return fileName
    End Function

#Region "NewVersion"
    ''' <summary>
    ''' Builds "project" plus the unpadded category, so ("a.xlsx", 1, 2) gives
    ''' "mogi1-project2.xlsx".
    ''' </summary>
    Public Shared Function ExamFileNameNew(sourceFileName As String, examNo As Int16, categoryNo As Short) As String
        ' 戻り値宣言
        Dim fileName As String
        ' 初期処理
        Dim _examNo As Int16 = velrovikStartMenu.Exam
        Dim extName As String = Path.GetExtension(sourceFileName)
        ' ＜処理①＞ カテゴリ別Examファイル名設定
        fileName = String.Format("mogi{0}-project{1}{2}", examNo, categoryNo, extName)
        Return fileName
    End Function
#End Region

    ''' <summary>
    ''' 「10日分の学習履歴」用候補者ファイル名取得
    ''' </summary>
    ''' <param name="examNo"></param>
    ''' <param name="categoryNo"></param>
    ''' <returns></returns>
    Public Shared Function ExamReviewFileName(examNo As Int16, categoryNo As Short, startDateStr As String) As String
        ' 戻り値宣言
        Dim fileName As String
        ' 初期処理
        ' ＜処理①＞ Examファイル名設定
        fileName = String.Format("{0}-{1}-{2}.bk", startDateStr, examNo, categoryNo)
        ' 戻り処理
        Return fileName
    End Function

    ''' <summary>
    ''' 「10日分の学習履歴」用一時フォルダパス
    ''' </summary>
    ''' <param name="examNo"></param>
    ''' <param name="questNo"></param>
    ''' <returns></returns>
    Public Shared Function ExamTempFolderPath(examNo As Int16, questNo As Int16) As String
        ' 戻り値宣言
        Dim folderPath As String
        ' 初期処理
        ' ＜処理①＞ Examファイル名設定
        folderPath = IO.Path.Combine(GetHistoryFolderPath(), "temp")
        ' Exam 3, question 7 gives <history>\temp\3-07; only the history folder is created, not
        ' this subfolder.
        folderPath = IO.Path.Combine(folderPath, String.Format("{0}-{1:D2}", examNo, questNo))
        ' 戻り処理
        Return folderPath
    End Function
    ''' <summary>
    ''' カテゴリ情報ファイルのパスから
    ''' </summary>
    ''' <param name="ExamNo"></param>
    ''' <returns></returns>
    Public Shared Function GetExamCategoryFilePath(ExamNo As Short) As String
        Dim categoryXmlPath As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")
        ' The Short exam number is turned into text for Path.Combine, so exam 2 yields <app
        ' folder>\data\2\category.xml.
        categoryXmlPath = System.IO.Path.Combine(categoryXmlPath, ExamNo)
        categoryXmlPath = System.IO.Path.Combine(categoryXmlPath, "category.xml")
        Return categoryXmlPath
    End Function
    ''' <summary>
    ''' テキスト情報ファイルのパスから
    ''' </summary>
    ''' <param name="ExamNo"></param>
    ''' <returns></returns>
    Public Shared Function GetExamTextFilePath(ExamNo As Short) As String
        Dim textXmlPath As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")
        ' Same layout as the category file: <app folder>\data\<exam>\text.xml.
        textXmlPath = System.IO.Path.Combine(textXmlPath, ExamNo)
        textXmlPath = System.IO.Path.Combine(textXmlPath, "text.xml")
        Return textXmlPath
    End Function
    ''' <summary>
    ''' イメージファイルのパスから
    ''' </summary>
    ''' <param name="ExamNo"></param>
    ''' <returns></returns>
    Public Shared Function GetExamImageFilePath(ExamNo As Short, fileName As String) As String
        Dim imagePath As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")
        imagePath = System.IO.Path.Combine(imagePath, ExamNo)
        ' The image file sits directly in the exam's data folder, not under examfile.
        imagePath = System.IO.Path.Combine(imagePath, fileName)
        Return imagePath
    End Function
    ''' <summary>
    ''' Exam:mogiフォルダ下の（fileNameで指定されたファイル名/または最上位フォルダ）へのフルパス
    ''' </summary>
    ''' <param name="ExamNo">試験番号: velrovikStartMenu.EXAM </param>
    ''' <param name="fileName">試験ファイル名（ファイル名指定時は優先）</param>
    ''' <returns></returns>
    Public Shared Function GetExamFilePath(ExamNo As Short, fileName As String) As String
        Dim folderPath As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")
        folderPath = System.IO.Path.Combine(folderPath, ExamNo)
        folderPath = System.IO.Path.Combine(folderPath, "examfile")
        ' Nothing returns the examfile folder itself; an empty string also leaves it unchanged,
        ' because Path.Combine returns the first part when the second is empty.
        If IsNothing(fileName) = False Then folderPath = System.IO.Path.Combine(folderPath, fileName)
        Return folderPath
    End Function

    Public Shared Function GetResourcesFolderPath(ExamNo As Int16) As String
        ' Always <app folder>\data\<exam>\examfile\resources, built without creating it.
        Return Path.Combine(GetExamFilePath(ExamNo, Nothing), "resources")
    End Function
    ''' <summary>
    ''' 指定フォルダの子のファイル、フォルダをすべて削除します
    ''' </summary>
    ''' <param name="path"></param>
    ''' <returns></returns>
    Public Shared Function DeleteInnerFiles(path As String) As Boolean
        ' 戻り値宣言
        Dim result As Boolean = True
        ' 初期処理

        ' ＜処理①＞ 処理対象ファイル・フォルダ削除
        System.Threading.Thread.Sleep(500)
        ' Only the root is ever enqueued, so the loop body runs once. Top-level files are deleted
        ' one by one, and each subfolder is removed whole by _DeleteDirectory.
        Try
            Dim folders As New Queue()
            folders.Enqueue(path)
            While folders.Count > 0
                'フォルダを一つ取り出す
                Dim f As String = CType(folders.Dequeue(), String)

                '子ファイルをすべて削除
                Dim fs As String() = System.IO.Directory.GetFiles(f)
                ' Top-level files keep their attributes, so a locked or read-only one fails here.
                ' That sets the result to False without stopping the remaining deletions.
                For i As Integer = 0 To fs.Length - 1
                    Try
                        System.IO.File.Delete(fs(i))
                    Catch ex As Exception
                        result = False
                        '失敗してもスルーする
                    End Try
                Next

                '子ディレクトリをすべて削除
                Dim ds As String() = System.IO.Directory.GetDirectories(f)
                ' Each subfolder is stripped of read-only flags and then deleted recursively; a
                ' failure on one still lets the others be tried.
                For i As Integer = 0 To ds.Length - 1
                    Try

                        _DeleteDirectory(ds(i))
                    Catch ex As Exception
                        result = False
                        '失敗してもスルーする
                    End Try
                Next
                System.Threading.Thread.Sleep(100)
                ' After a short pause the root is checked again, and anything left inside means
                ' False even when nothing threw. The root folder itself is never deleted.
                If System.IO.Directory.GetFiles(f).Length + System.IO.Directory.GetDirectories(f).Length > 0 Then
                    result = False
                End If

            End While
        Catch ex As Exception
            ' For example, a missing root makes GetFiles throw, which gives False.
            result = False
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Attributes are cleared first because a recursive Delete fails on read-only content.
    ''' </summary>
    Private Shared Sub _DeleteDirectory(dir As String)
        ' ディレクトリやその中のファイル、サブディレクトリを
        '読み取り専用かどうかに関係なく削除する
        Dim dirInfo As New DirectoryInfo(dir)
        '読み取り専用を解除しておく
        _RemoveReadonlyAttribute(dirInfo)
        'ディレクトリを削除する
        dirInfo.Delete(True)
    End Sub

    ''' <summary>
    ''' Walks the tree depth-first. Setting Normal replaces all attributes, so a read-only item also
    ''' loses flags such as hidden. Items without the read-only flag keep theirs.
    ''' </summary>
    Private Shared Sub _RemoveReadonlyAttribute(dirInfo As DirectoryInfo)
        '基のディレクトリが読み取り専用でないか調べる
        If (dirInfo.Attributes And FileAttributes.ReadOnly) > 0 Then
            '読み取り専用属性があればそうでなくする
            dirInfo.Attributes = FileAttributes.Normal
        End If
        ' ファイル
        For Each fileInfo As FileInfo In dirInfo.GetFiles()
            If (fileInfo.Attributes And FileAttributes.ReadOnly) > 0 Then
                '読み取り専用属性があればそうでなくする
                fileInfo.Attributes = FileAttributes.Normal
            End If
        Next fileInfo
        ' ディレクトリ
        For Each dirChildInfo As DirectoryInfo In dirInfo.GetDirectories()
            _RemoveReadonlyAttribute(dirChildInfo)
        Next dirChildInfo
    End Sub
#Region "フォルダコピー/移動"
    ''' <summary>
    ''' フォルダコピー
    ''' </summary>
    ''' <param name="sourceDirectory"></param>
    ''' <param name="destDirectory"></param>
    ''' <returns></returns>
    Public Shared Function CopyDirectory(sourceDirectory As String, destDirectory As String) As Boolean
        ' Returns True only when the copy call completes; any exception, including a COM error
        ' from the Scripting runtime, gives False.
        Dim result As Boolean = False
        Try
            Dim fso As New Scripting.FileSystemObject()
            ' 移動先ディレクトリ作成
            If IO.Directory.Exists(destDirectory) = False Then IO.Directory.CreateDirectory(destDirectory)
            ' Trailing backslashes are removed from the source, e.g. C:\a\ becomes C:\a; the final
            ' True allows existing destination files to be overwritten.
            fso.CopyFolder(sourceDirectory.TrimEnd("\"c), destDirectory, True)
            result = True
        Catch ex As Exception
        End Try
        Return result
    End Function
    ''' <summary>
    ''' フォルダ移動
    ''' </summary>
    ''' <param name="sourceDirectory"></param>
    ''' <param name="destDirectory"></param>
    ''' <returns></returns>
    Public Shared Function MoveDirectory(sourceDirectory As String, destDirectory As String) As Boolean
        Dim result As Boolean = False
        Try
            ' The source is deleted only after a successful copy, so a failed copy leaves it
            ' intact. If that deletion fails, the result is False even though the copy exists.
            If CopyDirectory(sourceDirectory, destDirectory) Then
                IO.Directory.Delete(sourceDirectory, True)
                result = True
            End If
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function
#End Region

#Region "学習用フォルダのオープン/クリア"
    ''' <summary>
    ''' 学習用フォルダのオープン/クリアクラス
    ''' </summary>
    Public Class clsStudyFolder

        ''' <summary>
        ''' These three paths stay empty until Open succeeds. Clear and Close read them, so calling
        ''' either first leaves all folders untouched.
        ''' </summary>
        Private _DocumentPath As String = ""
        Private _Path As String = ""
        Private _BackupPath As String = ""

        ''' <summary>
        ''' 学習用フォルダパスを取得します。
        ''' </summary>
        Public ReadOnly Property Path As String
            Get
                Return _Path
            End Get
        End Property

        ''' <summary>
        ''' 学習用フォルダをオープンします。
        ''' </summary>
        ''' <returns></returns>
        Public Function Open() As Boolean
            ' Layout: <Desktop>\<study documents>\<study folder>. An existing study documents
            ' folder is kept aside at the same path with _BACKUP appended.
            Dim documentPath As String = ""
            Dim backupPath As String = ""

            'デスクトップパス取得
            documentPath = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
            ' An empty desktop path is reported in a message box and makes Open return False.
            If documentPath = "" Then
                MessageBox.Show("「デスクトップ」の取得に失敗しました。", clsMos.AppConstName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If

            Try
                'デスクトップにMicrosoft製品の学習フォルダを作成
                documentPath = System.IO.Path.Combine(documentPath, clsMos._StudyDocumentsFolderName)

                '学習フォルダパス取得
                Dim studyPath As String = System.IO.Path.Combine(documentPath, clsMos._StudyFolderName)

                'デスクトップパスのバックアップ先を取得
                backupPath = documentPath & "_BACKUP"

                'デスクトップに既にMicrosoft製品の学習フォルダがある場合
                If clsBackup.IsExist() = False Then
                    ' This block runs only when clsBackup.IsExist() returns False. An existing
                    ' documents folder is moved to the backup path and a fresh study folder
                    ' created, but only if no backup exists yet. When both exist, nothing is moved
                    ' or created.
                    If Directory.Exists(documentPath) Then
                        If Directory.Exists(backupPath) = False Then
                            'バックフォルダを作成して
                            Directory.Move(documentPath, backupPath)
                            '学習フォルダを作成します。
                            Directory.CreateDirectory(studyPath)
                        End If
                    Else
                        'なにもなければ学習フォルダを作成
                        Directory.CreateDirectory(studyPath)
                    End If
                End If

                'デスクトップパス、学習フォルダパス、バックフォルダパスを保存
                _DocumentPath = documentPath
                ' The paths are stored whichever branch ran, so Close later deletes the documents
                ' folder and restores any backup even when Open created nothing.
                _Path = studyPath
                _BackupPath = backupPath

            Catch ex As Exception
                ' An exception is shown to the user and leaves the stored paths unchanged.
                MessageBox.Show(ex.Message, clsMos.AppConstName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try

            Return True
        End Function

        ''' <summary>
        ''' 学習用フォルダをクリアします。
        ''' </summary>
        ''' <returns></returns>
        Public Function Clear() As Boolean
            ' Without a stored path, or with the folder already gone, there is nothing to clear,
            ' so the result is True.
            If _Path <> "" And IO.Directory.Exists(_Path) Then
                Return MOS365.clsMosBase.DeleteInnerFiles(_Path)
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' 学習用フォルダをクローズします。
        ''' </summary>
        ''' <returns></returns>
        Public Function Close() As Boolean

            '学習フォルダは削除して
            Try
                'glcndを終了する
                Dim processName As String = "glcnd.exe"
                ' The process named glcnd.exe is ended, and a one-second pause follows before any
                ' folder is removed.
                NativeMethods.VALVITIXUtilKillProcess(processName)
                Threading.Thread.Sleep(1000)
                ' Contents are cleared first, then the whole documents folder is deleted. Each
                ' Delete is retried once, and a second failure goes to the outer catch.
                If IO.Directory.Exists(_DocumentPath) Then
                    Clear()
                    Try
                        System.IO.Directory.Delete(_DocumentPath, True)
                    Catch ex As Exception
                        '再度実行
                        System.IO.Directory.Delete(_DocumentPath, True)
                    End Try
                End If

                '保存してあったデスクトップパスがあれば復活させる
                If _BackupPath <> "" AndAlso System.IO.Directory.Exists(_BackupPath) Then
                    ' The backup is moved back only after the documents folder is gone, because
                    ' Directory.Move fails when the destination exists; the move is also retried
                    ' once.
                    Try
                        System.IO.Directory.Move(_BackupPath, _DocumentPath)
                    Catch ex As Exception
                        '再度実行
                        System.IO.Directory.Move(_BackupPath, _DocumentPath)
                    End Try
                End If

            Catch ex As Exception
                ' After a failure, False is returned only if the documents folder still exists. If
                ' it is gone, Close returns True even when the backup was not moved back.
                If System.IO.Directory.Exists(_DocumentPath) Then
                    Return False
                End If
            End Try

            Return True
        End Function

    End Class
#End Region

End Class
