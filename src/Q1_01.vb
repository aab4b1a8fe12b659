' Grades a task on the Office VBAWarnings registry value and manages that value around the task.
' BeforeProject sets AccessVBOM to 1. It then fills VBAWarnings from a saved regiq1-1-1.txt: the
' backup folder during the exam, the study folder once the exam has ended, or 2 when no file
' exists. Mark reads the live value and its only check on the success path requires 3; during the
' exam it also saves the value to the backup file. AfterProject closes Office, saves the value the
' same way, then restores the user's value from userSettings.xml or 2. AfterClose deletes the
' backup file.
Imports log4net
Imports log4net.Repository
Imports Microsoft.Win32

Imports System.Xml
Imports System.IO
Imports System.Text
Imports System.Windows.Forms

#Region " Q1_01 (Q01) "
Public Class Q1_01
    Inherits Q1Base
#Region "Fields（クラス変数）"
    ''' <summary>
    ''' Mark logs QE01 on entry and QE02 on exit, and logs QE03 as a warning when any step throws.
    ''' </summary>
    Private logger As ILog = LogManager.GetLogger("LQ101")
#End Region

#Region "Methods（コンストラクタ/前･後処理）"

    ''' <summary>
    ''' VBAWarning：既定値取得用の関数
    ''' </summary>
    ''' <param name="isTask"></param>
    Public Overrides Sub BeforeProject(isTask As Boolean)
        ' Base preparation runs before any registry value is touched.
        MyBase.BeforeProject(isTask)

        Dim studyDocumentsPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName)
        Dim studyPath As String = Path.Combine(studyDocumentsPath, clsMos._StudyFolderName)

        Dim backupDirectory As String = Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
        Dim examForm = My.Forms.velrovikExam

        ' AccessVBOM is forced to 1 on every run, whether or not a saved VBAWarnings file exists.
        clsCommon.SetRegValue(clsMos.OfficeSecurityKey, "AccessVBOM", 1, RegistryValueKind.DWord)

        Dim vbaWarningFileName As String = "regiq1-1-1.txt"
        Dim vbaWarningFilePath As String = ""

        ' ExamEnd picks where the saved value is read from: False uses the backup folder, True
        ' uses the study folder on the desktop.
        If examForm.ExamEnd = False Then
            vbaWarningFilePath = Path.Combine(backupDirectory, vbaWarningFileName)
            ' Creating the backup folder here lets the later StreamWriter calls in Mark and
            ' AfterProject open their file; CreateDirectory does nothing if the folder already
            ' exists.
            Directory.CreateDirectory(backupDirectory)
        Else
            vbaWarningFilePath = Path.Combine(studyPath, vbaWarningFileName)
        End If
        If File.Exists(vbaWarningFilePath) Then
            'ファイルから読み取り
            Using sr As New StreamReader(vbaWarningFilePath, System.Text.Encoding.GetEncoding("shift_jis"))
                ' The file holds text written with CLng by Mark or AfterProject, e.g. "3", so a
                ' candidate who left the value at 3 finds 3 again when the project reopens.
                Dim vbaWarningReg As String = sr.ReadToEnd()
                sr.Close()
                clsCommon.SetRegValue(clsMos.OfficeSecurityKey, "VBAWarnings", vbaWarningReg, RegistryValueKind.DWord)
            End Using
        Else
            'レジストリに書き込む
            clsCommon.SetRegValue(clsMos.OfficeSecurityKey, "VBAWarnings", 2, RegistryValueKind.DWord)
        End If
    End Sub

    ''' <summary>
    ''' 「VBAWarning」：既定値に戻す
    ''' </summary>
    ''' <param name="isTask"></param>
    Public Overrides Sub AfterProject(isTask As Boolean)
        ' Base cleanup runs first, before Office is closed and the registry is reset.
        MyBase.AfterProject(isTask)

        Dim studyDocumentsPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName)

        Dim backupDirectory As String = Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
        Dim vbaWarningFileName As String = "regiq1-1-1.txt"
        Dim userSettingFilePath As String = Path.Combine(clsMosBase.GetHistoryFolderPath(), "userSettings.xml")
        Dim vbaWarningRead As String = ""

        Dim examForm = My.Forms.velrovikExam
        'Excel終了
        _App.CloseOffice(False)

        ' The value is read after Office has been closed; Nothing means VBAWarnings is absent.
        Dim vbaWarning As Object = clsCommon.GetRegValue(clsMos.OfficeSecurityKey, "VBAWarnings")
        If examForm.ExamEnd = False Then
            If Not IsNothing(vbaWarning) Then
                ' The candidate's value is saved before the reset below, and the file is
                ' overwritten rather than appended. The next BeforeProject therefore gets the
                ' value the candidate left, not the restored default.
                Dim vbawFileWriter As New StreamWriter(Path.Combine(backupDirectory, vbaWarningFileName), False, System.Text.Encoding.GetEncoding("shift_jis"))
                vbawFileWriter.Write(CLng(vbaWarning))
                vbawFileWriter.Close()
            End If
            'レジストリの値をユーザー設定ファイルの値に戻す
            vbaWarningRead = clsCommon.ReadUserSettingsXml(userSettingFilePath, "VBAWarnings")
            ' An empty result from the settings file falls back to 2.
            If vbaWarningRead <> "" Then
                clsCommon.SetRegValue(clsMos.OfficeSecurityKey, "VBAWarnings", vbaWarningRead, RegistryValueKind.DWord)
            Else
                clsCommon.SetRegValue(clsMos.OfficeSecurityKey, "VBAWarnings", 2, RegistryValueKind.DWord)
            End If
        Else
            ' After the exam the value is restored the same way, but nothing is saved to the
            ' backup file.
            vbaWarningRead = clsCommon.ReadUserSettingsXml(userSettingFilePath, "VBAWarnings")
            If vbaWarningRead <> "" Then
                clsCommon.SetRegValue(clsMos.OfficeSecurityKey, "VBAWarnings", vbaWarningRead, RegistryValueKind.DWord)
            Else
                clsCommon.SetRegValue(clsMos.OfficeSecurityKey, "VBAWarnings", 2, RegistryValueKind.DWord)
            End If

            '採点終了後にアップデートファイルを消しておく
            Dim _updateFilePath As String = Path.Combine(Path.Combine(studyDocumentsPath, "Result"), vbaWarningFileName)
            ' Removes the copy of regiq1-1-1.txt kept in the Result folder under the study
            ' documents folder.
            If File.Exists(_updateFilePath) Then
                File.Delete(_updateFilePath)
            End If
        End If
    End Sub

    ''' <summary>
    ''' 「VBAWarning」：既定値に戻す
    ''' </summary>
    Public Overrides Sub AfterClose()
        MyBase.AfterClose()

        Dim backupDirectory As String = Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
        Dim vbaWarningFileName As String = "regiq1-1-1.txt"

        ' Only the backup copy is deleted; the study-folder copy read by BeforeProject after the
        ' exam is left in place.
        If File.Exists(Path.Combine(backupDirectory, vbaWarningFileName)) Then
            'ファイル有りの時
            File.Delete(Path.Combine(backupDirectory, vbaWarningFileName))
        End If

    End Sub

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
        Dim vbaWarningRegEdit As Object

        Try
            logger.Info("QE01")
            ' セキュリティレベル
            'BUG_EX365-197　ここから
            vbaWarningRegEdit = clsCommon.GetRegValue(clsMos.OfficeSecurityKey, "VBAWarnings")
            ' CInt(Nothing) gives 0, so a missing value fails this check without throwing; only
            ' exactly 3 passes.
            result.AddResult(CInt(vbaWarningRegEdit) = 3)
            'BUG_EX365-197　ここまで

            Dim backupDirectory = Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")

            '一時バックアップファイル書き込み
            If My.Forms.velrovikExam.ExamEnd = False AndAlso Not IsNothing(vbaWarningRegEdit) Then
                Dim vbawFileName As String = "regiq1-1-1.txt"
                ' Stores the value just read as text, e.g. 3 becomes "3", which BeforeProject
                ' writes back on the next run.
                Dim vbawFileWriter As New StreamWriter(Path.Combine(backupDirectory, vbawFileName), False, System.Text.Encoding.GetEncoding("shift_jis"))
                vbawFileWriter.Write(CLng(vbaWarningRegEdit))
                vbawFileWriter.Close()
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            ' Any exception, such as a registry value CInt cannot convert, records a failure
            ' instead of leaving Mark.
            result.AddResult(False)
        End Try

        logger.Info("QE02")
        ' 戻り処理
        Return result.IsRight
    End Function

#End Region

End Class
#End Region
