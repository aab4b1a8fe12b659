' Keeps Excel's inconsistent-formula error-checking option across a task and marks one worksheet's
' answer. BeforeProject restores the option from a shift_jis text file, AfterProject writes the
' current value back to that file, and AfterClose deletes it, so all three share one file name and
' the history backup folder. velrovikExam.ExamEnd picks the folder: the backup folder while the
' exam runs, the study folders after it ends. Mark checks cells of the sheet found by
' findSheetNumber and adds each check to a clsResult.
Imports System.IO
Imports log4net
Imports Microsoft.Office.Interop

Public Class Q5_17
    Inherits Q5Base

    Dim logger As ILog

    Public Sub New()
        MyBase.New()

        logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    End Sub

    Overrides Sub BeforeProject(isTask As Boolean)

        MyBase.BeforeProject(isTask)
        If isTask Then
            Try
CMN_CATCH_SUBSUB:
                '****************************************************************************

                Dim studyFolder As String = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, clsMos._StudyFolderName)
                Dim backupFolder As String = Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
                Dim filename As String = "regiq5-4-3.txt"
                Dim savedFile As String = ""
                ' While the exam runs, the file lives in the backup folder, created here so
                ' AfterProject can later write into it; after the exam ends, the study folder copy
                ' is read and nothing is created.
                If Not velrovikExam.ExamEnd Then
                    Directory.CreateDirectory(backupFolder)
                    savedFile = Path.Combine(backupFolder, filename)
                Else
                    savedFile = Path.Combine(studyFolder, filename)
                End If

                ' The file holds what AfterProject wrote with CBool, so its text is True or False
                ' and is converted on assignment to the option; with no file yet the option starts
                ' switched on.
                If File.Exists(savedFile) Then
                    Dim sr As StreamReader = New StreamReader(savedFile, System.Text.Encoding.GetEncoding("shift_jis"))
                    Dim chk = sr.ReadToEnd
                    sr.Close()
                    _Excel.App.ErrorCheckingOptions.InconsistentFormula =
                        chk
                Else
                    _Excel.App.ErrorCheckingOptions.InconsistentFormula = True
                End If


                '****************************************************************************
            Catch ex As Exception

                '****************************************************************************
            End Try
        End If
    End Sub

    Overrides Sub AfterProject(isTask As Boolean)

        If isTask Then
            Try
CMN_CATCH_SUBSUB:
                '****************************************************************************

                Dim backupFolder As String = Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
                Dim filename As String = "regiq5-4-3.txt"
                If Not velrovikExam.ExamEnd Then
                    ' The value is saved only while the exam runs and only if Excel returned one;
                    ' False as the second StreamWriter argument overwrites any earlier file. If
                    ' the backup folder is missing, the write throws and the empty Catch swallows
                    ' it.
                    Dim chk As Object = _Excel.App.ErrorCheckingOptions.InconsistentFormula
                    If Not (IsNothing(chk)) Then
                        Dim sw As StreamWriter = New StreamWriter(Path.Combine(backupFolder, filename), False, System.Text.Encoding.GetEncoding("shift_jis"))
                        sw.Write(CBool(chk))
                        sw.Close()
                    End If
                Else
                    ' After the exam ends, a file of the same name in the Result folder is deleted
                    ' instead of anything being saved.
                    Dim backupparth1 As String = Path.Combine(Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory), clsMos._StudyDocumentsFolderName, "Result"), filename)
                    If File.Exists(backupparth1) Then
                        File.Delete(backupparth1)
                    End If
                End If




                '****************************************************************************
            Catch ex As Exception

                '****************************************************************************
            End Try
        End If
    End Sub

    Public Overrides Sub AfterClose()

        ' Cleanup runs only outside review or in project review, so the next BeforeProject falls
        ' back to the default option. No Try guards the delete, so a failure reaches the caller.
        If velrovikExam.ReviewMode = velrovikExam.ReviewModes.None OrElse
          velrovikExam.ReviewMode = velrovikExam.ReviewModes.Project Then
CMN_CATCH_SUB:

            '****************************************************************************

            Dim backupFolder As String = Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
            Dim filename As String = "regiq5-4-3.txt"
            If File.Exists(Path.Combine(backupFolder, filename)) Then
                File.Delete(Path.Combine(backupFolder, filename))
            End If

            '****************************************************************************
        End If

    End Sub

    Protected Overrides Function Mark() As Boolean
        '****************************************************************************

        Dim mr As New clsResult()
        Dim intIdx As Integer
        logger.Info("QE01")
        Try



            intIdx = findSheetNumber("入庫")
            ' A non-positive index means the sheet was not found, which counts as one failed
            ' check.
            If intIdx > 0 Then


                Dim wssum As Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets(intIdx)

                ' Each row from 4 to 27 needs column E to multiply C by D as the exact text, e.g.
                ' row 4 must read =C4*D4, so a variant with dollar signs fails. Each row also adds
                ' a check on its first error indicator.
                For row As Integer = 4 To 27
                    mr.AddResult(wssum.Range("E" & row).Formula =
                            "=C" & row & "*D" & row)
                    mr.AddResult(wssum.Range("E" & row).Errors(1).Value =
                                 "False")
                Next

                ' The neighbouring cells must match exactly: E28 and F4 empty, D4 the literal
                ' shown.
                mr.AddResult(wssum.Range("E28").Formula =
                            "")
                mr.AddResult(wssum.Range("D4").Formula =
                            "4200")
                mr.AddResult(wssum.Range("F4").Formula =
                            "")


                'Excelに設定されているエラーを吐き出したかったがが無理みたい

                'チェックを行います

            Else
                mr.AddResult(False)
            End If

        Catch ex As Exception
CMN_CATCH_FUN:
            logger.Warn("QE03")

            mr.AddResult(False)

        End Try

        logger.Info("QE02")
        Return mr.IsRight


        '****************************************************************************

    End Function

End Class
