' Grades a sort on the 前期 sheet. Rows 4 to 23 of columns B to H are read as displayed text, and
' any duplicate row fails the question at once. One known row must still appear somewhere in that
' range. Column B must then match one of two accepted orders, and B24 must be empty. Each check is
' recorded in a clsResult whose IsRight gives the return value, and any exception records a
' failure.
Imports MOS365.clsOfficeQuest

''' <summary>
''' 「前期」シートの並べ替えを採点
''' </summary>
Public Class Q5_10
    Inherits Q5Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' 採点
    ''' </summary>
    ''' <returns></returns>
    Protected Overrides Function Mark() As Boolean
        Dim res As New clsResult
        Try
            logger.Info("QE01")

            ' シートを選択
            Dim sheetNo As Integer = findSheetNumber("前期")
            ' A result of zero or less means the sheet was not found, so the method returns False
            ' before any result is recorded.
            If sheetNo <= 0 Then
                Return False
            End If

            ' セルを確認
            Dim sheet As Excel.Worksheet = _Excel.App.ActiveWorkbook.Sheets(sheetNo)


            ' Holds one concatenated text per row, so the loop can detect two identical rows.
            Dim currentList As New List(Of String)
            ' 検索範囲は行の4から23まで
            For i As Long = 4 To 23
                Dim bCell As String = "B" & i
                Dim cCell As String = "C" & i
                Dim dCell As String = "D" & i
                Dim eCell As String = "E" & i
                Dim fCell As String = "F" & i
                Dim gCell As String = "G" & i
                Dim hCell As String = "H" & i
                ' 行の情報を取得
                Dim current As String = sheet.Range(bCell).Text.Trim & sheet.Range(cCell).Text.Trim & sheet.Range(dCell).Text.Trim & sheet.Range(eCell).Text.Trim & sheet.Range(fCell).Text.Trim & sheet.Range(gCell).Text.Trim & sheet.Range(hCell).Text.Trim
                ' すでに同じ行の情報があればNG
                If currentList.Contains(current) Then
                    ' An early return skips the remaining checks and the QE02 log line.
                    Return False
                Else
                    ' 一覧に追加
                    currentList.Add(current)
                End If
            Next
            ' The literal is one row's B to H display text joined as above, so the check passes
            ' when that row kept its cells together after the sort, whatever its position.
            If currentList.Contains("プレゼンテーション技法　初級ビジネス30,000503672%1,080,000") Then
                res.AddResult(True)
            Else
                res.AddResult(False)
            End If

            ' セルを採点
            res.AddResult(
                sheet.Range("B4").Text = "プレゼンテーション技法　初級" _
                AndAlso sheet.Range("B5").Text = "プレゼンテーション技法　中級" _
                AndAlso sheet.Range("B6").Text = "自己才能開拓" _
                AndAlso sheet.Range("B7").Text = "現代社会　流通・経済を知る" _
                AndAlso sheet.Range("B8").Text = "ビジネスのためのセルフマネジメント" _
                AndAlso sheet.Range("B9").Text = "発想の転換" _
                AndAlso sheet.Range("B10").Text = "社会の構造と経済の仕組み" _
                AndAlso sheet.Range("B11").Text = "新解釈・枕草子" _
                AndAlso sheet.Range("B12").Text = "徒然草に学ぶ" _
                AndAlso sheet.Range("B13").Text = "読んでもらえる本の書き方" _
                AndAlso sheet.Range("B14").Text = "雅楽の世界" _
                AndAlso sheet.Range("B15").Text = "短歌の心" _
                AndAlso sheet.Range("B16").Text = "イタリアワインの歴史" _
                AndAlso sheet.Range("B17").Text = "基本の和食" _
                AndAlso sheet.Range("B18").Text = "基本のイタリアン" _
                AndAlso sheet.Range("B19").Text = "家庭で作る懐石料理" _
                AndAlso sheet.Range("B20").Text = "蕎麦を打つ" _
                AndAlso sheet.Range("B21").Text = "初めてのパン作り" _
                AndAlso sheet.Range("B22").Text = "パッチワーク" _
                AndAlso sheet.Range("B23").Text = "家庭で楽しむガーデニング" _
                OrElse sheet.Range("B4").Text = "プレゼンテーション技法　中級" _
                AndAlso sheet.Range("B5").Text = "自己才能開拓" _
                AndAlso sheet.Range("B6").Text = "現代社会　流通・経済を知る" _
                AndAlso sheet.Range("B7").Text = "ビジネスのためのセルフマネジメント" _
                AndAlso sheet.Range("B8").Text = "発想の転換" _
                AndAlso sheet.Range("B9").Text = "社会の構造と経済の仕組み" _
                AndAlso sheet.Range("B10").Text = "プレゼンテーション技法　初級" _
                AndAlso sheet.Range("B11").Text = "新解釈・枕草子" _
                AndAlso sheet.Range("B12").Text = "徒然草に学ぶ" _
                AndAlso sheet.Range("B13").Text = "読んでもらえる本の書き方" _
                AndAlso sheet.Range("B14").Text = "雅楽の世界" _
                AndAlso sheet.Range("B15").Text = "短歌の心" _
                AndAlso sheet.Range("B16").Text = "イタリアワインの歴史" _
                AndAlso sheet.Range("B17").Text = "基本の和食" _
                AndAlso sheet.Range("B18").Text = "基本のイタリアン" _
                AndAlso sheet.Range("B19").Text = "家庭で作る懐石料理" _
                AndAlso sheet.Range("B20").Text = "蕎麦を打つ" _
                AndAlso sheet.Range("B21").Text = "初めてのパン作り" _
                AndAlso sheet.Range("B22").Text = "パッチワーク" _
                AndAlso sheet.Range("B23").Text = "家庭で楽しむガーデニング"
                )
            ' B24 must display nothing, so no extra row sits below the 20 sorted rows.
            res.AddResult(sheet.Range("B24").Text = "")

        Catch ex As Exception
            ' Any failure while reading the sheet, such as Text not converting to a string, counts
            ' as wrong rather than propagating.
            res.AddResult(False)
            logger.Warn("QE03")
        End Try
        logger.Info("QE02")
        Return res.IsRight
    End Function

End Class
