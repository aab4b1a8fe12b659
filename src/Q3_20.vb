' Prepares, marks and restores the Office VBAWarnings registry value around one task.
' BeforeProject enables AccessVBOM and sets VBAWarnings from a saved text file, or to 2 when there
' is none. Mark passes only when the value is 4. AfterProject closes Office and restores the
' user's own value. During the exam, Mark and AfterProject save the current value to a shift_jis
' file in the history backup folder, which BeforeProject reads back and AfterClose deletes.
Imports Microsoft.Win32

Public Class Q3_20
    Inherits Q3Base

    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Public Overrides Sub BeforeProject(isTask As Boolean)
        MyBase.BeforeProject(isTask)

        ' Used only once ExamEnd is set, when the saved file is read from the study folder instead
        ' of the backup folder.
        Dim examEndFolder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
        Dim backupFolder As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
        Dim frmExam As velrovikExam = velrovikExam

        clsCommon.SetRegValue(clsMos.OfficeSecurityKey, "AccessVBOM", 1, RegistryValueKind.DWord)

        Dim txtFileName As String = "regiq3-5-1.txt"
        Dim txtFilePath As String = ""

        If Not frmExam.ExamEnd Then
            txtFilePath = IO.Path.Combine(backupFolder, txtFileName)

            ' The folder is created here so the later writes in AfterProject and Mark have a
            ' directory for the file.
            System.IO.Directory.CreateDirectory(backupFolder)
        Else
            txtFilePath = IO.Path.Combine(examEndFolder, txtFileName)
        End If

        If IO.File.Exists(txtFilePath) Then
            Using sr As New IO.StreamReader(txtFilePath, System.Text.Encoding.GetEncoding("shift_jis"))
                Dim VBAWarnings As String = sr.ReadToEnd

                sr.Close()

                ' The whole file text, such as "4" as written by Mark or AfterProject, is passed
                ' as the DWord value.
                clsCommon.SetRegValue(clsMos.OfficeSecurityKey, "VBAWarnings", VBAWarnings, RegistryValueKind.DWord)
            End Using
        Else
            clsCommon.SetRegValue(clsMos.OfficeSecurityKey, "VBAWarnings", 2, RegistryValueKind.DWord)
        End If
    End Sub
    Public Overrides Sub AfterProject(isTask As Boolean)
        MyBase.AfterProject(isTask)

        Dim backupFolder As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
        Dim txtFileName As String = "regiq3-5-1.txt"
        Dim userSettingsPath As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "userSettings.xml")
        Dim VBAWarningsValue As String = ""

        Dim frmExam As velrovikExam = velrovikExam

        ' Office is closed before the current value is read and the user's value is written back.
        _App.CloseOffice(False)

        Dim VBAWarnings As Object = clsCommon.GetRegValue(clsMos.OfficeSecurityKey, "VBAWarnings")

        If Not frmExam.ExamEnd Then
            If Not IsNothing(VBAWarnings) Then
                ' Overwrites the backup file with the value the candidate left, so a later
                ' BeforeProject restores it; when there is no value, nothing is written.
                Dim sw As New IO.StreamWriter(IO.Path.Combine(backupFolder, txtFileName), False, System.Text.Encoding.GetEncoding("shift_jis"))

                sw.Write(CType(VBAWarnings, Long))

                sw.Close()
            End If

            ' Both branches restore the value from userSettings.xml, and fall back to 2 when that
            ' setting is empty.
            VBAWarningsValue = clsCommon.ReadUserSettingsXml(userSettingsPath, "VBAWarnings")

            If VBAWarningsValue <> "" Then
                clsCommon.SetRegValue(clsMos.OfficeSecurityKey, "VBAWarnings", VBAWarningsValue, RegistryValueKind.DWord)
            Else
                clsCommon.SetRegValue(clsMos.OfficeSecurityKey, "VBAWarnings", 2, RegistryValueKind.DWord)
            End If
        Else
            VBAWarningsValue = clsCommon.ReadUserSettingsXml(userSettingsPath, "VBAWarnings")

            If VBAWarningsValue <> "" Then
                clsCommon.SetRegValue(clsMos.OfficeSecurityKey, "VBAWarnings", VBAWarningsValue, RegistryValueKind.DWord)
            Else
                clsCommon.SetRegValue(clsMos.OfficeSecurityKey, "VBAWarnings", 2, RegistryValueKind.DWord)
            End If

            ' After the exam ends, any copy of the text file in the Result folder is removed as
            ' well.
            Dim resultFilePath As String = IO.Path.Combine(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, "Result"), txtFileName)

            If IO.File.Exists(resultFilePath) Then
                IO.File.Delete(resultFilePath)
            End If
        End If
    End Sub
    Public Overrides Sub AfterClose()
        MyBase.AfterClose()

        Dim backupFolder As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
        Dim txtFileName As String = "regiq3-5-1.txt"

        ' Once the backup copy is deleted, a later BeforeProject on the backup path finds no file
        ' and sets 2.
        If IO.File.Exists(IO.Path.Combine(backupFolder, txtFileName)) Then
            IO.File.Delete(IO.Path.Combine(backupFolder, txtFileName))
        End If
    End Sub
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Try
            logger.Info("QE01")

            Dim VBAWarningsValue As Object = clsCommon.GetRegValue(clsMos.OfficeSecurityKey, "VBAWarnings")

            ' CInt of a missing value gives 0, so an absent setting fails; only 4 passes.
            result.AddResult(CInt(VBAWarningsValue) = 4)

            Dim backupFolder As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")

            ' During the exam, the value just checked is also saved to the backup file, in the
            ' same way AfterProject saves it.
            If Not velrovikExam.ExamEnd Then

                If Not IsNothing(VBAWarningsValue) Then
                    Dim txtFileName As String = "regiq3-5-1.txt"

                    Dim sw As New IO.StreamWriter(IO.Path.Combine(backupFolder, txtFileName), False, System.Text.Encoding.GetEncoding("shift_jis"))

                    sw.Write(CType(VBAWarningsValue, Long))

                    sw.Close()
                End If

            End If
        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")

        Return result.IsRight
    End Function

End Class
