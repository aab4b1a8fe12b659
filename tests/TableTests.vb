Imports Excel = Microsoft.Office.Interop.Excel

Public Class TableTests

    ''' <summary>
    ''' The exam workbooks start with the tables, defined names and calculated columns the tasks use: formulas
    ''' entered with their structured references and names grade right, a calculated column reads back as Excel
    ''' shows it ([@列], Q2_10's D column, Q5_11's J7), and a pivot table on a table takes its name as source.
    ''' </summary>
    <Fact>
    Public Sub TablesNamesAndStartingFormulas()
        Dim s As Func(Of Excel.Application, String, Excel.Worksheet) = AddressOf GradingTests.Sheet
        Dim task = Function(e As Short, q As Short, w As Action(Of Excel.Application)) Tuple.Create(e, q, w)
        Dim tasks = {
            task(1, 22, Sub(app) s(app, "販売店別売上").Range("E4:E34").Formula = "=VLOOKUP([@担当者コード],担当者一覧,2,FALSE)"),
            task(2, 10, Sub(app) s(app, "開催日").Range("C4:C35").Formula = "=WEEKDAY([@開催日],2)"),
            task(2, 16, Sub(app) s(app, "詳細").Range("H4:H19").Formula = "=XLOOKUP([@Code],制度表[Code],制度表[期間],"""")"),
            task(2, 23, Sub(app) s(app, "会員").Range("J4:J23").Formula = "=IF(OR([@住所1]=""東京都"",[@住所1]=""埼玉県""),""招待"","""")"),
            task(3, 1, Sub(app) s(app, "海外赴任者").Range("I4:I13").Formula = "=XLOOKUP([@時差],特別休暇表[時差],特別休暇表[日数],,-1)"),
            task(3, 9, Sub(app) s(app, "商品一覧").Range("I4").Formula = "=FILTER(商品一覧[商品名],商品一覧[設置場所]=H4)"),
            task(3, 17, Sub(app) s(app, "チケット売上").Range("L9").Formula = "=COUNTIF(売上[入場者計],"">=900"")"),
            task(3, 24, Sub(app) s(app, "第2四半期").Range("K4:K139").Formula = "=INDEX(割引率,MATCH([@取引ランク],取引ランク,0),MATCH([@注文数],注文数))"),
            task(4, 5, Sub(app)
                           For r = 7 To 10
                               s(app, "利用履歴").Range("N" & r).Formula = "=AVERAGEIFS(利用履歴[利用代金],利用履歴[利用区分],M" & r & ",利用履歴[会員種別],$M$6)"
                           Next
                       End Sub),
            task(4, 8, Sub(app) s(app, "メンテナンス予定表").Range("E4:E7").Formula = "=WORKDAY([@休止日],[@工期日数],休業日)"),
            task(4, 23, Sub(app)
                            For Each c In {"C", "D", "E"}
                                For r = 6 To 10
                                    s(app, "利用回数").Range(c & r).Formula = "=COUNTIFS(車種,$B" & r & ",利用年月日," & c & "$4,利用年月日," & c & "$5)"
                                Next
                            Next
                        End Sub),
            task(5, 3, Sub(app) s(app, "売上5月").Range("G1").Formula = "=SUMIF(店舗名,""横浜"",売上金額)"),
            task(5, 11, Sub(app) s(app, "後期").Range("K7:K26").Formula = "=HLOOKUP([@前期比],$H$3:$K$4,2,TRUE)"),
            task(5, 12, Sub(app) s(app, "後期").Range("D3").Formula = "=AVERAGEIF(後期明細[分類],分類名,後期明細[申込人数])"),
            task(5, 24, Sub(app)
                            ' The pivot table on the table 近畿売上, with the cells Excel lays out.
                            Dim ws = s(app, "近畿分析")
                            Dim pt As Excel.PivotTable = ws.PivotTables().Add("近畿売上", "A3")
                            pt.AddFields("分類名")
                            pt.AddDataField(pt.PivotFields("数量"), "合計 / 数量")
                            pt.AddDataField(pt.PivotFields("売上金額"), "合計 / 売上金額")
                            ws.Range("A3:C3").Value = {"行ラベル", "合計 / 数量", "合計 / 売上金額"}
                            ws.Range("A4:C9").Value = New Object(,) {{"アクセサリー", 489, 1659700}, {"シューズ", 345, 1098000}, {"トップス", 599, 1729600},
                                {"バッグ", 338, 983400}, {"ボトムス", 572, 1752800}, {"総計", 2343, 7223500}}
                            pt.TableRange1 = ws.Range("A3:C9")
                        End Sub)
        }
        Dim failed As New List(Of String)
        For Each t In tasks
            If Not GradingTests.Grade(t.Item1, t.Item2, t.Item3) Then failed.Add("Q" & t.Item1 & "_" & t.Item2 & " wrong after the work")
            If GradingTests.Grade(t.Item1, t.Item2, Sub(app) Return) Then failed.Add("Q" & t.Item1 & "_" & t.Item2 & " right untouched")
        Next
        Assert.Empty(failed)
    End Sub

End Class
