''' <summary>
''' Checks that Excel's AutoRecover interval is 15 minutes and that AutoRecover is enabled, and
''' carries that interval across sessions through a small text file. BeforeProject restores the
''' interval from that file, taken from the history backup folder while the exam runs or from the
''' study folder after it ends. Mark and AfterProject write the current interval to the backup file,
''' and AfterProject then resets the interval from the user settings. AfterClose deletes the backup
''' file. The file holds only the number, written and read as Shift_JIS.
''' </summary>
Public Class Q1_20 : Inherits Q1Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Public Overrides Sub BeforeProject(isTask As Boolean)
        MyBase.BeforeProject(isTask)
        Call _Excel.App.ActiveWorkbook.EnableConnections()

        'Nコマンド有効時(*一度学習完了後にNコマンドで開始する場合は開始時にこの部分を実行するわけにはいかない*)
        '自動保存の時間をAPIは15に設定できるが(すぐに試験スタートする場合本来は1分が正しい)
        '本番の自動バックアップは5分なのでこれで試験することにする
        Dim studyFolderPath As String = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
        Dim backupFolder As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
        Dim exam As velrovikExam = velrovikExam
        Dim fileName As String = "regiq1-5-1.txt"
        Dim path As String = ""
        ' While the exam runs, the value is read from the backup folder, which is created here if
        ' absent so later writes to it have a target; after the exam, the study folder copy is
        ' read instead.
        If Not exam.ExamEnd Then
            'ドキュメント保存用ファイル
            path = System.IO.Path.Combine(backupFolder, fileName)
            'フォルダがなかったら作成
            System.IO.Directory.CreateDirectory(backupFolder)
        Else
            path = System.IO.Path.Combine(studyFolderPath, fileName)
        End If

        ' The whole file is parsed as one integer; for example, a file holding 15 sets a 15-minute
        ' interval. Without the file, the interval falls back to 10.
        If System.IO.File.Exists(path) Then
            Dim objReader As New System.IO.StreamReader(path, System.Text.Encoding.GetEncoding("shift_jis"))
            Dim str As String = objReader.ReadToEnd()
            Call objReader.Close()
            _Excel.App.AutoRecover.Time = CInt(str)
        Else
            _Excel.App.AutoRecover.Time = 10
        End If

    End Sub

    Public Overrides Sub AfterProject(isTask As Boolean)
        MyBase.AfterProject(isTask)
        Dim backupFolder As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
        Dim fileName As String = "regiq1-5-1.txt"
        Dim str As String = ""
        Dim userSettingsPath As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "userSettings.xml")
        Dim exam As velrovikExam = velrovikExam
        ' The interval is captured before any reset below, so the saved value is the one the user
        ' left and BeforeProject can restore it on the next start.
        Dim num = _Excel.App.AutoRecover.Time
        If Not exam.ExamEnd Then
            'クイズ解答ファイル()
            If Not IsNothing(num) Then
                Dim writer As New System.IO.StreamWriter(System.IO.Path.Combine(backupFolder, fileName), False, System.Text.Encoding.GetEncoding("shift_jis"))
                Call writer.Write(num)
                Call writer.Close()
            End If

            'ユーザー設定値()
            str = clsCommon.ReadUserSettingsXml(userSettingsPath, "AutoRecoverTime") 'メイン画面が表示されている間は有効)
            ' During the exam an empty setting means 10 is used; after the exam an empty setting
            ' leaves the interval unchanged.
            If str <> "" Then
                _Excel.App.AutoRecover.Time = CInt(str)
            Else
                _Excel.App.AutoRecover.Time = 10
            End If
        Else
            'ユーザー設定値()
            str = clsCommon.ReadUserSettingsXml(userSettingsPath, "AutoRecoverTime") 'メイン画面が表示されている間は有効)
            If str <> "" Then
                _Excel.App.AutoRecover.Time = CInt(str)
            End If
            ' After the exam, the same-named file under the Result folder is removed if present.
            Dim path As String = System.IO.Path.Combine(System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, "Result"), fileName)
            If System.IO.File.Exists(path) Then
                Call System.IO.File.Delete(path)
            End If
        End If

        ' ウォッチウィンドウを非表示()
        _Excel.App.Watches.Application.CommandBars("Watch Window").Visible = False

    End Sub

    ''' <summary>
    ''' Removing the backup file means a later run of this question finds no saved interval, so
    ''' BeforeProject falls back to the study folder copy or to 10.
    ''' </summary>
    Public Overrides Sub AfterClose()

        'ウォッチウィンドウは表示した方がいいんだろうけど、アプリの開始・終了で表示非表示が影響を受けるのは好みではない
        'またExcelClosedメソッド内で実行しているのでこれが最後とは限らないし

        '後始末
        Dim backupFolder As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
        Dim fileName As String = "regiq1-5-1.txt"
        If System.IO.File.Exists(System.IO.Path.Combine(backupFolder, fileName)) Then
            Call System.IO.File.Delete(System.IO.Path.Combine(backupFolder, fileName))
        End If
    End Sub

    Protected Overrides Function Mark() As Boolean

        Dim xResult As New clsResult

        Try
            logger.Info("QE01")

            'ブックを取得()
            Dim objBook As Microsoft.Office.Interop.Excel.Workbook = _Excel.App.ActiveWorkbook

            ' Both checks read live application state, not the saved file.
            xResult.AddResult(_Excel.App.AutoRecover.Time = 15)
            xResult.AddResult(_Excel.App.AutoRecover.Enabled)

            'このクエスチョンで保存するファイル()
            Dim exam As velrovikExam = velrovikExam
            ' Saving the interval at marking time keeps the backup file current even before
            ' AfterProject runs.
            If Not exam.ExamEnd Then
                Dim backupFolder As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")

                'フォルダがなかったら作成
                If Not System.IO.Directory.Exists(backupFolder) Then
                    System.IO.Directory.CreateDirectory(backupFolder)
                End If

                'Noコマンド、Nコマンド共通()
                Dim num = _Excel.App.AutoRecover.Time
                If Not exam.ExamEnd Then
                    If Not IsNothing(num) Then
                        Dim fileName As String = "regiq1-5-1.txt"
                        Dim writer As New System.IO.StreamWriter(System.IO.Path.Combine(backupFolder, fileName), False, System.Text.Encoding.GetEncoding("shift_jis"))
                        Call writer.Write(num)
                        Call writer.Close()
                    End If
                End If


            End If

        Catch ex As Exception

            xResult.AddResult(False)
            logger.Warn("QE03")

        End Try

        logger.Info("QE02")

        Return xResult.IsRight

    End Function
End Class
