' Grades a conditional-formatting task on the sheet "会員一覧". On non-task runs it also keeps Excel's
' inconsistent-formula error-checking option in the text file regiq1-2-3.txt. BeforeProject
' restores the option from that file, or sets it to True when there is no file. AfterProject
' writes the current value back while the exam is running, and AfterClose deletes the backup copy
' in review modes. MOS365.velrovikExam.ExamEnd picks the folder: the history "backup" folder
' during the exam, the user study folder after it. Mark adds one pass/fail per check to a
' clsResult and returns its IsRight.
Imports System.IO
Imports Excel = Microsoft.Office.Interop.Excel

Public Class Q1_06
    Inherits Q1Base

#Region "ログ出力宣言"
    ''' <summary>
    ''' Logger bound to this class's type; Mark logs QE01 at the start, QE03 on an exception and
    ''' QE02 at the end.
    ''' </summary>
    Private logger As log4net.ILog =
           log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
#End Region

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Runs the base setup first; only non-task runs then restore the option. Any exception is
    ''' swallowed and leaves the option unchanged, including file text that CBool cannot parse.
    ''' </summary>
    Public Overrides Sub BeforeProject(isTask As Boolean)
        MyBase.BeforeProject(isTask)

        If (isTask = False) Then
            Try
                Dim userFolderName = Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory),
                                              clsMos._StudyDocumentsFolderName,
                                              clsMos._StudyFolderName)
                Dim historyFolderName = Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
                Dim fileName = "regiq1-2-3.txt"
                With MOS365.velrovikExam
                    Dim filePath = ""
                    ' During the exam the backup folder is created here so that AfterProject can
                    ' later write into it; after the exam the value is read from the study folder
                    ' instead.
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
                        ' The file holds the text AfterProject wrote, such as "False", which CBool
                        ' turns back into the Boolean False.
                        _Excel.App.ErrorCheckingOptions.InconsistentFormula = CBool(contents)
                    Else
                        ' With no saved value the option defaults to on.
                        _Excel.App.ErrorCheckingOptions.InconsistentFormula = True
                    End If
                End With
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Mirrors BeforeProject for non-task runs, and any error is swallowed. Writing relies on
    ''' BeforeProject having created the backup folder; otherwise StreamWriter throws and nothing is
    ''' saved.
    ''' </summary>
    Public Overrides Sub AfterProject(isTask As Boolean)
        If (isTask = False) Then
            Try
                Dim userFolderName = Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory),
                                              clsMos._StudyDocumentsFolderName,
                                              clsMos._StudyFolderName)
                Dim historyFolderName = Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
                Dim fileName = "regiq1-2-3.txt"
                With MOS365.velrovikExam
                    If (.ExamEnd = False) Then
                        Dim inconsistentFormula = _Excel.App.ErrorCheckingOptions.InconsistentFormula
                        ' A value is saved only when Excel returns one. The file is overwritten,
                        ' not appended, in shift_jis to match the reader.
                        If (IsNothing(inconsistentFormula) = False) Then
                            Dim sw As New StreamWriter(Path.Combine(historyFolderName, fileName), False, System.Text.Encoding.GetEncoding("shift_jis"))
                            sw.Write(CBool(inconsistentFormula))
                            sw.Close()
                        End If
                    Else
                        ' After the exam nothing is saved; only the copy in the Result folder is
                        ' removed.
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
    ''' Removes the backup only when reviewing a question or a project. A later BeforeProject during
    ''' the exam then finds no file and sets the option to True.
    ''' </summary>
    Public Overrides Sub AfterClose()
        If (MOS365.velrovikExam.ReviewMode = MOS365.velrovikExam.ReviewModes.Question OrElse
            MOS365.velrovikExam.ReviewMode = MOS365.velrovikExam.ReviewModes.Project) Then
            Dim userFolderName = Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory),
                                              clsMos._StudyDocumentsFolderName,
                                              clsMos._StudyFolderName)
            Dim historyFolderName = Path.Combine(clsMosBase.GetHistoryFolderPath, "backup")
            Dim fileName = "regiq1-2-3.txt"
            If File.Exists(Path.Combine(historyFolderName, fileName)) Then
                File.Delete(Path.Combine(historyFolderName, fileName))
            End If
        End If
    End Sub


    ''' <summary>
    ''' Passes only if every check added below is true; a missing sheet or any exception adds False.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Try
            logger.Info("QE01")
            Dim sheetNo As Integer = findSheetNumber("会員一覧")
            If (sheetNo > 0) Then
                Dim wsTarget As Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNo)
                ' Rule 1 is read before the count is checked, so a range with no rules throws here
                ' and is recorded as a failure by the catch.
                Dim cond As Excel.FormatCondition = wsTarget.Range("B4:C53").FormatConditions(1)
                result.AddResult(wsTarget.Range("B4:C53").FormatConditions.Count = 1)
                result.AddResult(cond.Type = Excel.XlFormatConditionType.xlExpression)
                ' Either operand order of the same comparison is accepted.
                result.AddResult(clsExcelQuest.CompFormula(cond.Formula1, "=$E4<20000") OrElse
                                 clsExcelQuest.CompFormula(cond.Formula1, "=20000>$E4"))
                ' The rule's font color is compared as a number against one fixed value.
                result.AddResult(CDbl(cond.Font.Color) = 3243501)
                ' Both DBNull (no italic setting on the rule) and an explicit False pass; the bold
                ' check below works the same way.
                result.AddResult(IsDBNull(cond.Font.Italic) OrElse Not CBool(cond.Font.Italic))
                result.AddResult(IsDBNull(cond.Font.Bold) OrElse Not CBool(cond.Font.Bold))
                result.AddResult(cond.AppliesTo.Columns.Count = 2)
                ' Rows 4 through 53 give 50 rows, and columns B and C give 2 columns, matching the
                ' address checked next.
                result.AddResult(cond.AppliesTo.Rows.Count = 50)
                result.AddResult(cond.AppliesTo.Address() = "$B$4:$C$53")
                ' Columns and Rows each span the whole sheet, so these two counts require this to
                ' be the only conditional format rule anywhere on the sheet.
                result.AddResult(wsTarget.Columns.FormatConditions.Count = 1)
                result.AddResult(wsTarget.Rows.FormatConditions.Count = 1)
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
