' Grades a task on Excel's number-stored-as-text error-checking option and keeps that
' application-wide setting across sessions through a small text file. BeforeProject restores the
' option from the file. Mark checks that the option is off and saves its current value.
' AfterProject saves it again or removes the result copy, and AfterClose deletes the saved copy.
' While the exam has not ended, the file lives in a backup folder under the history folder; after
' it ends, the file is read from the study folder on the desktop.
Imports System.IO
Imports Microsoft.Office.Interop.Excel

Public Class Q2_18
    Inherits Q2Base

#Region "プロパティー"
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

#End Region

    Public Overrides Sub BeforeProject(isTask As Boolean)
        MyBase.BeforeProject(isTask)
        Try
            Dim BasePath = System.IO.Path.Combine(
           System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory),
           clsMos._StudyDocumentsFolderName,
           clsMos._StudyFolderName)
            Dim historypath = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
            Dim exam = velrovikExam
            Dim filepath = "regiq2-4-1.txt"
            Dim fullpath As String = ""
            ' Before the exam ends, the backup folder is created if absent, so the read here and
            ' the later writes share one location.
            If exam.ExamEnd = False Then
                IO.Directory.CreateDirectory(historypath)
                fullpath = Path.Combine(historypath, filepath)
            Else
                fullpath = Path.Combine(BasePath, filepath)
            End If
            If IO.File.Exists(fullpath) Then
                Dim sr As New StreamReader(fullpath, System.Text.Encoding.GetEncoding("shift_jis"))

                Dim text = sr.ReadToEnd()
                sr.Close()
                ' The file holds the text written by StreamWriter.Write of a Boolean, such as
                ' True, which CBool converts back. Any read or conversion failure is swallowed by
                ' the empty catch.
                _Excel.App.ErrorCheckingOptions.NumberAsText = CBool(text)
            Else
                ' With no saved value, the option starts switched on.
                _Excel.App.ErrorCheckingOptions.NumberAsText = True
            End If
        Catch ex As Exception

        End Try
    End Sub
    Public Overrides Sub AfterProject(isTask As Boolean)
        Try
            Dim historypath = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
            Dim exam = velrovikExam
            Dim filepath = "regiq2-4-1.txt"
            ' Only during the exam is the current setting saved. After the exam ends, the copy
            ' under the Result folder is deleted instead.
            If exam.ExamEnd = False Then 'History Folder
                Dim numberAsTextOn = _Excel.App.ErrorCheckingOptions.NumberAsText
                If IsNothing(numberAsTextOn) = False Then
                    Dim sw As New StreamWriter(Path.Combine(historypath, filepath), False, System.Text.Encoding.GetEncoding("shift_jis"))
                    sw.Write(numberAsTextOn)
                    sw.Close()
                End If
            Else
                Dim resultpath As String = Path.Combine(System.IO.Path.Combine(
                         System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory),
                         clsMos._StudyDocumentsFolderName, "Result"), filepath)
                If IO.File.Exists(resultpath) Then
                    IO.File.Delete(resultpath)
                End If

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Removes the backup copy. With the file gone, the next BeforeProject during the exam falls
    ''' back to switching the option on.
    ''' </summary>
    Public Overrides Sub AfterClose()
        Dim historypath = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
        Dim filepath = "regiq2-4-1.txt"

        If IO.File.Exists(Path.Combine(historypath, filepath)) Then
            System.IO.File.Delete(Path.Combine(historypath, filepath))
        End If
    End Sub

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Try
            logger.Info("QE01")

            '処理

            Dim NumberAsText = _Excel.App.ActiveWorkbook.Application.ErrorCheckingOptions.NumberAsText

            ' CInt of a Boolean gives 0 for False and -1 for True, so this passes only when the
            ' option is off.
            result.AddResult(CInt(NumberAsText) = 0)

            Dim historypath = System.IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup")
            Dim exam = velrovikExam
            If IO.Directory.Exists(historypath) = False Then
                IO.Directory.CreateDirectory(historypath)
            End If
            ' The same value is saved here too, overwriting the backup, so the file reflects the
            ' setting at grading time.
            If exam.ExamEnd = False Then
                Dim numberAsTextOn = _Excel.App.ErrorCheckingOptions.NumberAsText
                If IsNothing(numberAsTextOn) = False Then
                    Dim filepath = "regiq2-4-1.txt"
                    Dim sw As New StreamWriter(Path.Combine(historypath, filepath), False, System.Text.Encoding.GetEncoding("shift_jis"))
                    sw.Write(numberAsTextOn)
                    sw.Close()
                End If
            End If

        Catch ex As Exception
            result.AddResult(False)
            logger.Warn("QE03")
        End Try

        logger.Info("QE02")

        Return result.IsRight
    End Function

End Class
