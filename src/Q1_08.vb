' Grades the column J formulas on the sheet "2024年度利用状況" and an error-checking flag on J2. Around
' task runs it saves and restores Excel's inconsistent-formula error-checking option. The
' restore/save logic matches Q1_06, except that it runs when isTask is True. Both classes use the
' same file, regiq1-2-3.txt, so a value saved by one is read by the other. AfterClose deletes the
' backup on every close, with no review-mode check.
Imports System.IO
Imports Excel = Microsoft.Office.Interop.Excel

Public Class Q1_08
    Inherits Q1Base

#Region "ログ出力宣言"
    Private logger As log4net.ILog =
           log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
#End Region

    ''' <summary>
    ''' Only task runs restore the option. During the exam it reads the history backup, creating
    ''' that folder first; after the exam it reads the study folder; with no file it sets True. Any
    ''' exception leaves the option unchanged.
    ''' </summary>
    Public Overrides Sub BeforeProject(isTask As Boolean)
        MyBase.BeforeProject(isTask)

        If (isTask) Then
            Try
                Dim userFolderName = Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory),
                                              clsMos._StudyDocumentsFolderName,
                                              clsMos._StudyFolderName)
                Dim historyFolderName = Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
                Dim fileName = "regiq1-2-3.txt"
                With MOS365.velrovikExam
                    Dim filePath = ""
                    If (.ExamEnd = False) Then
                        Directory.CreateDirectory(historyFolderName)
                        filePath = Path.Combine(historyFolderName, fileName)
                    Else
                        filePath = Path.Combine(userFolderName, fileName)
                    End If
                    If File.Exists(filePath) Then
                        Dim sr As New StreamReader(filePath, System.Text.Encoding.GetEncoding("shift_jis"))
                        Dim contents = sr.ReadToEnd()
                        sr.Close()
                        ' The text is what AfterProject wrote, such as "True", which CBool parses
                        ' back to a Boolean.
                        _Excel.App.ErrorCheckingOptions.InconsistentFormula = CBool(contents)
                    Else
                        _Excel.App.ErrorCheckingOptions.InconsistentFormula = True
                    End If
                End With
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' During the exam, saves the live option value as "True" or "False" in shift_jis, overwriting
    ''' any earlier file. After the exam it only deletes the copy in the Result folder. Saving
    ''' relies on BeforeProject having created the backup folder; otherwise the write throws and is
    ''' swallowed.
    ''' </summary>
    Public Overrides Sub AfterProject(isTask As Boolean)
        If (isTask) Then
            Try
                Dim userFolderName = Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory),
                                              clsMos._StudyDocumentsFolderName,
                                              clsMos._StudyFolderName)
                Dim historyFolderName = Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
                Dim fileName = "regiq1-2-3.txt"

                With MOS365.velrovikExam
                    If (.ExamEnd = False) Then
                        Dim inconsistentFormula = _Excel.App.ErrorCheckingOptions.InconsistentFormula
                        If (IsNothing(inconsistentFormula) = False) Then
                            Dim sw As New StreamWriter(Path.Combine(historyFolderName, fileName), False, System.Text.Encoding.GetEncoding("shift_jis"))
                            sw.Write(CBool(inconsistentFormula))
                            sw.Close()
                        End If
                    Else
                        Dim resultFolderName = Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory),
                                                            clsMos._StudyDocumentsFolderName,
                                                            "Result")
                        Dim filePath = Path.Combine(resultFolderName, fileName)
                        If File.Exists(filePath) Then
                            File.Delete(filePath)
                        End If
                    End If
                End With
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Deletes the backup on every close, so the next run during the exam falls back to True.
    ''' </summary>
    Public Overrides Sub AfterClose()
        Dim userFolderName = Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory),
                                              clsMos._StudyDocumentsFolderName,
                                              clsMos._StudyFolderName)
        Dim historyFolderName = Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
        Dim fileName = "regiq1-2-3.txt"

        If File.Exists(Path.Combine(historyFolderName, fileName)) Then
            File.Delete(Path.Combine(historyFolderName, fileName))
        End If
    End Sub

    ''' <summary>
    ''' Passes only if all 204 formula checks and the J2 check are true; a missing sheet or an
    ''' exception adds False.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Try
            logger.Info("QE01")
            Dim sheetNo As Integer = findSheetNumber("2024年度利用状況")

            If (sheetNo > 0) Then
                Dim wsTarget As Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNo)
                For row As Integer = 4 To 207
                    result.AddResult(CStr(wsTarget.Range("J" & CStr(row)).Formula) = "=$J$1*I" & CStr(row))
                Next
                ' The first entry of J2's Errors collection must read False; CStr of a Boolean
                ' False gives "False".
                result.AddResult(CStr(wsTarget.Range("J2").Errors.Item(1).Value) = "False")
            Else
                result.AddResult(False)
            End If

        Catch ex As Exception
            '[QE03] 例外発生
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        '[QE02] チェック終了
        logger.Info("QE02")
        Return result.IsRight
    End Function

End Class
