' Grades a task that sets Excel's AutoRecover interval to 7 minutes with AutoRecover enabled.
' Because that setting belongs to the application, it is carried around the task in a shift_jis
' text file named regiq5-3-1.txt. BeforeProject loads the interval from the file into Excel. Mark
' and AfterProject write the current interval back to the backup copy, and AfterProject then
' restores the user's own interval from userSettings.xml. AfterClose deletes the backup copy, and
' velrovikExam.ExamEnd chooses which folders are used.
Imports System.IO

Public Class Q5_09
    Inherits Q5Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Public Overrides Sub BeforeProject(isTask As Boolean)
        MyBase.BeforeProject(isTask)

        Dim wb = Me._Excel.App.ActiveWorkbook
        wb.EnableConnections()

        Dim initPath = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
        Dim backupPath = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
        Dim frm = velrovikExam
        Dim timeFileName As String = "regiq5-3-1.txt"
        Dim timeFile As String = ""
        ' Before the exam ends, the file lives in a backup folder under the history folder,
        ' created here if missing; after it ends, the file is read from the study folder on the
        ' desktop.
        If frm.ExamEnd = False Then
            timeFile = Path.Combine(backupPath, timeFileName)
            Call System.IO.Directory.CreateDirectory(backupPath)
        Else
            timeFile = Path.Combine(initPath, timeFileName)
        End If
        If IO.File.Exists(timeFile) = True Then
            Dim fr As New System.IO.StreamReader(timeFile, System.Text.Encoding.GetEncoding("shift_jis"))
            Dim t = fr.ReadToEnd()
            fr.Close()
            ' A stored interval replaces Excel's current one, and with no file the interval starts
            ' at 10 minutes.
            Me._Excel.App.AutoRecover.Time = CInt(t)
        Else
            Me._Excel.App.AutoRecover.Time = 10
        End If
    End Sub

    Public Overrides Sub AfterProject(isTask As Boolean)
        MyBase.AfterProject(isTask)

        Dim backupPath = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
        Dim timeFileName As String = "regiq5-3-1.txt"
        Dim val As String = ""
        Dim userSetPath As String = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "userSettings.xml")
        Dim frm = velrovikExam
        ' The learner's interval is captured before it is overwritten below, so the backup file
        ' keeps their answer while Excel gets the user's own setting back.
        Dim timeVal As Integer = Me._Excel.App.AutoRecover.Time
        If frm.ExamEnd = False Then
            If IsNothing(timeVal) = False Then
                Dim sr As New System.IO.StreamWriter(Path.Combine(backupPath, timeFileName), False, System.Text.Encoding.GetEncoding("shift_jis"))
                sr.Write(timeVal)
                sr.Close()
            End If
            val = clsCommon.ReadUserSettingsXml(userSetPath, "AutoRecoverTime")
            If val <> "" Then
                ' While the exam is running, an empty AutoRecoverTime setting falls back to 10
                ' minutes; after the exam ends, an empty setting leaves the interval as it is.
                Me._Excel.App.AutoRecover.Time = CInt(val)
            Else
                Me._Excel.App.AutoRecover.Time = 10
            End If
        Else
            val = clsCommon.ReadUserSettingsXml(userSetPath, "AutoRecoverTime")
            If val <> "" Then
                Me._Excel.App.AutoRecover.Time = CInt(val)
            End If
            Dim resultPath = Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, "Result"), timeFileName)
            If IO.File.Exists(resultPath) Then
                Call IO.File.Delete(resultPath)
            End If
        End If
        Me._Excel.App.Watches.Application.CommandBars("Watch Window").Visible = False
    End Sub

    Public Overrides Sub AfterClose()
        Dim backupPath = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
        Dim fileName As String = "regiq5-3-1.txt"
        ' Once the backup file is removed, the next BeforeProject before the exam ends finds no
        ' file and starts at 10 minutes.
        If IO.File.Exists(Path.Combine(backupPath, fileName)) Then
            Call IO.File.Delete(Path.Combine(backupPath, fileName))
        End If
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Try
            logger.Info("QE01")
            ' AutoRecover is an application setting, so it is read from Excel itself rather than
            ' from the workbook.
            result.AddResult(Me._Excel.App.AutoRecover.Time = 7)
            result.AddResult(Me._Excel.App.AutoRecover.Enabled = True)

            Dim frm = velrovikExam
            If frm.ExamEnd = False Then
                Dim backupPath = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")

                If IO.Directory.Exists(backupPath) = False Then
                    Call IO.Directory.CreateDirectory(backupPath)
                End If

                ' The interval is saved right after grading, so the backup file holds the value
                ' that was just checked.
                Dim timeVal As Integer = Me._Excel.App.AutoRecover.Time
                If frm.ExamEnd = False Then
                    If IsNothing(timeVal) = False Then
                        Dim timeFileName As String = "regiq5-3-1.txt"
                        Dim sr As New System.IO.StreamWriter(Path.Combine(backupPath, timeFileName), False, System.Text.Encoding.GetEncoding("shift_jis"))
                        sr.Write(timeVal)
                        sr.Close()
                    End If
                End If
            End If
        Catch ex As Exception
            result.AddResult(False)
            logger.Warn("QE03")
        End Try

        logger.Info("QE02")
        Return result.IsRight()
    End Function
End Class
