' Grades the lookup formulas in K7:K26 of the 後期 sheet. For each row, the formula is stripped of
' spaces and split at commas, then checked argument by argument as an HLOOKUP or an XLOOKUP. Each
' argument may use a structured reference or the row's J cell. The row's K must also show no
' common error, and its J and L must not hold lookups. After the loop, J7 and K27 are checked.
' When the sheet is missing, no result is recorded.
Imports MOS365.clsOfficeQuest

''' <summary>
''' K7:K26に、前期比をキーとしたHLOOKUPまたはXLOOKUPの数式が入力されているかを採点する
''' </summary>
Public Class Q5_11
    Inherits Q5Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' 採点
    ''' </summary>
    ''' <returns></returns>
    Protected Overrides Function Mark() As Boolean

        Dim res As New clsResult

        logger.Info("QE01")

        Try

            '「後期」シートを検索
            Dim sheetNo As Integer = findSheetNumber("後期")
            If sheetNo > 0 Then

                Dim sheet As Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNo)

                '範囲は7行目から26行目まで
                For i As Integer = 7 To 26

                    ' The lookup value may be the structured column or column J of the same row.
                    Dim lookValueA1() As String =
                        {"[@前期比]", "J" & i}
                    ' Accepts the table either fully absolute or with only the rows fixed.
                    Dim tableArrayA1() As String =
                        {"$H$3:$K$4", "H$3:K$4"}
                    Dim lookValueA2() As String =
                        {"[@前期比]", "J" & i}
                    Dim lookupArrayA2() As String =
                        {"$H$3:$K$3", "H$3:K$3"}
                    Dim returnArrayA2() As String =
                        {"$H$4:$K$4", "H$4:K$4"}
                    ' The empty entry matches a sixth argument written as a bare closing
                    ' parenthesis.
                    Dim validmatchMode As String() =
                        {"", "1", "-1", "2"}

                    ' For example, =HLOOKUP(J7,$H$3:$K$4,2,TRUE) splits into =HLOOKUP(J7 /
                    ' $H$3:$K$4 / 2 / TRUE). The function prefix stays on the first piece and the
                    ' closing parenthesis on the last. A formula with fewer pieces than the branch
                    ' indexes throws and is caught as a failure.
                    Dim treated As String() = Split(sheet.Range("K" & i).Formula.Replace(" ", ""), ",")

                    If clsOfficeQuest.BeginWith(sheet.Range("K" & i).Formula, "=HLOOKUP(") Then
                        res.AddResult(lookValueA1.Contains(treated(0).Replace("=HLOOKUP(", "")))
                        res.AddResult(tableArrayA1.Contains(treated(1)))
                        ' Row index 2 is accepted both as the last argument and as a middle one.
                        res.AddResult(treated(2) = "2" OrElse treated(2) = "2)")
                        ' The fourth argument is optional. If present, it must be TRUE or an
                        ' integer other than 0, so FALSE and 0 fail.
                        If treated.Length = 4 Then
                            Dim valid As Boolean = False
                            treated(3) = treated(3).Replace(")", "")
                            If treated(3) = "TRUE" Then
                                valid = True
                            ElseIf System.Text.RegularExpressions.Regex.IsMatch(treated(3), "^-*[0-9]+$") Then
                                If Not treated(3) = "0" Then
                                    valid = True
                                End If
                            End If
                            res.AddResult(valid)
                        End If

                    ElseIf clsOfficeQuest.BeginWith(sheet.Range("K" & i).Formula, "=XLOOKUP(") Then

                        ' For example, =XLOOKUP([@前期比],$H$3:$K$3,$H$4:$K$4,,-1) gives an empty
                        ' fourth piece and -1) as the fifth, which both pass the checks below.
                        res.AddResult(lookValueA2.Contains(treated(0).Replace("=XLOOKUP(", "")))
                        res.AddResult(lookupArrayA2.Contains(treated(1)))
                        res.AddResult(returnArrayA2.Contains(treated(2)))
                        res.AddResult(treated(3) = "")
                        res.AddResult(treated(4) = "-1" OrElse treated(4) = "-1)")
                        If treated.Length = 6 Then
                            treated(5) = treated(5).Replace(")", "")
                            ' A sixth argument, if present, must be one of the strings in
                            ' validmatchMode once its parenthesis is removed.
                            res.AddResult(validmatchMode.Contains(treated(5)))
                        End If

                    Else
                        res.AddResult(False)
                    End If

                    '「K」にエラー表示がないことを確認
                    res.AddResult(sheet.Range("K" & i).Text <> "#VALUE!" AndAlso sheet.Range("K" & i).Text <> "#NAME?" AndAlso sheet.Range("K" & i).Text <> "#N/A")

                    ' The lookup must sit only in K, so neighbouring J and L in the same row must
                    ' not start with either function.
                    res.AddResult(
                        Not BeginWith(sheet.Range("J" & i).Formula, "=HLOOKUP") _
                        AndAlso Not BeginWith(sheet.Range("J" & i).Formula, "=XLOOKUP") _
                        AndAlso Not BeginWith(sheet.Range("L" & i).Formula, "=HLOOKUP") _
                        AndAlso Not BeginWith(sheet.Range("L" & i).Formula, "=XLOOKUP")
                        )

                Next
                ' Compared exactly, without removing spaces.
                res.AddResult(sheet.Range("J7").Formula = "=[@後期売上]/[@前期売上]")
                ' No formula may extend past the last graded row.
                res.AddResult(sheet.Range("K27").Formula = "")
            End If


        Catch ex As Exception
            res.AddResult(False)
            logger.Warn("QE03")
        End Try
        logger.Info("QE02")



        Return res.IsRight

    End Function

End Class
