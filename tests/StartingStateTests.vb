Imports Excel = Microsoft.Office.Interop.Excel
Imports VBIDE = Microsoft.Vbe.Interop

''' <summary>
''' Each task starts from the state its grader expects: the exam workbooks hold it and Workbooks.Open loads it.
''' </summary>
Public Class StartingStateTests

    ''' <summary>
    ''' Grades all 125 tasks (exams 1–5, questions 1–25) with an action that does nothing, so any
    ''' task that comes back right is graded right before the candidate has done the work.
    ''' </summary>
    <Fact>
    Public Sub EveryTaskGradesWrongOnItsUntouchedWorkbook()
        ' Keys are built as "Q" & exam & "_" & two-digit question, e.g. exam 1, question 7 gives
        ' "Q1_07", so a failure message lists the offending tasks by name.
        Dim right As New List(Of String)
        Dim studyFolder As New clsMosBase.clsStudyFolder
        ' The single study folder must open before any grading, and all 125 GradeIn calls share
        ' it.
        Assert.True(studyFolder.Open())
        Try
            For exam As Short = 1 To 5
                For quest As Short = 1 To 25
                    If GradingTests.GradeIn(studyFolder, exam, quest, Sub(app) Return) Then right.Add("Q" & exam & "_" & quest.ToString("00"))
                Next
            Next
        Finally
            ' Closing in Finally releases the folder even when a GradeIn call throws midway
            ' through the loop.
            studyFolder.Close()
        End Try
        Assert.Empty(right)
    End Sub

    ''' <summary>
    ''' Q1_07 puts a slicer on the pivot table that 前年度分析 starts with (Q1_12's start on 7月集計: PivotTests).
    ''' </summary>
    <Fact>
    Public Sub StartingPivotTableTakesTheSlicer()
        ' Add2 builds a slicer cache for the 会員区分 field of the sheet's first pivot table, and
        ' Slicers.Add places the slicer on that same sheet before the filter is narrowed to one
        ' item.
        Assert.True(GradingTests.Grade(1, 7, Sub(app)
                                                 Dim pt As Excel.PivotTable = GradingTests.Sheet(app, "前年度分析").PivotTables(1)
                                                 Dim cache = app.ActiveWorkbook.SlicerCaches.Add2(pt, "会員区分")
                                                 cache.Slicers.Add(GradingTests.Sheet(app, "前年度分析"), , "会員区分")
                                                 cache.VisibleSlicerItemsList = {"ブロンズ"}
                                             End Sub))
    End Sub

    <Fact>
    Public Sub GroupedRowsAreUngrouped()
        ' Resetting A4:A48 to outline level 1 passes, but stopping at A4:A40 leaves rows 41–48
        ' grouped and Q2_19 stays wrong, so the grader checks the whole grouped block.
        Assert.True(GradingTests.Grade(2, 19, Sub(app) GradingTests.Sheet(app, "就活塾").Range("A4:A48").Rows.OutlineLevel = 1))
        Assert.False(GradingTests.Grade(2, 19, Sub(app) GradingTests.Sheet(app, "就活塾").Range("A4:A40").Rows.OutlineLevel = 1))
    End Sub

    ''' <summary>
    ''' Q3_10 deletes the macro that mogi3-project3.xlsm holds, wherever it stands; Q4_15 records one beside the document
    ''' modules Excel lists.
    ''' </summary>
    <Fact>
    Public Sub MacrosAndDocumentModules()
        ' Emptying Module1 line by line, with the module kept, is enough for Q3_10 to pass.
        Assert.True(GradingTests.Grade(3, 10, Sub(app)
                                                  With app.ActiveWorkbook.VBProject.VBComponents.Item("Module1").CodeModule
                                                      .DeleteLines(1, .CountOfLines)
                                                  End With
                                              End Sub))
        ' The macro text is copied out before the delete and re-added after a nine-line macro in a
        ' new module, so the grader must find it regardless of the module or position.
        Assert.False(GradingTests.Grade(3, 10, Sub(app)
                                                   Dim comps = app.ActiveWorkbook.VBProject.VBComponents
                                                   Dim code As String
                                                   With comps.Item("Module1").CodeModule
                                                       code = .Lines(1, .CountOfLines)
                                                       .DeleteLines(1, .CountOfLines)
                                                   End With
                                                   ' Moved to a new module behind a longer macro.
                                                   comps.Add(1).CodeModule.AddFromString("Sub 準備()" & vbCrLf & String.Concat(Enumerable.Range(1, 9).Select(Function(i) $"    Range(""A{i}"").Select" & vbCrLf)) & "End Sub" & vbCrLf & code)
                                               End Sub))
        ' Add(1) adds a standard module; the Module1 assertion holds only while the starting
        ' workbook has no module of that name.
        Dim record = Sub(app As Excel.Application)
                         Dim module1 As VBIDE.VBComponent = app.ActiveWorkbook.VBProject.VBComponents.Add(1)
                         Assert.Equal("Module1", module1.Name)
                         module1.CodeModule.AddFromString(String.Join(vbCrLf, {"Sub テーブル書式()", "'", "' テーブル書式 Macro", "'", "'",
                             "    Sheets(""売上明細"").Select", "    Range(""売上明細[[#Headers],[売上日]]"").Select",
                             "    ActiveSheet.ListObjects(""売上明細"").TableStyle = ""TableStyleLight19""",
                             "    ActiveSheet.ListObjects(""売上明細"").ShowAutoFilterDropDown = True", "    Range(""A1"").Select", "End Sub"}))
                     End Sub
        ' Adding the recorded macro text alone is graded right for Q4_15.
        Assert.True(GradingTests.Grade(4, 15, record))
        ' The same macro with the "Stop Recording" command bar made visible is graded wrong, so
        ' that bar's visibility is part of the check.
        Assert.False(GradingTests.Grade(4, 15, Sub(app)
                                                   record(app)
                                                   app.CommandBars("Stop Recording").Visible = True
                                               End Sub))
    End Sub

End Class
