Attribute VB_Name = "集計"
Sub リセット()
'
' リセット Macro
'

'
    Sheets("開催状況").Select
    Range("開催状況[[#Headers],[No.]]").Select
    ActiveWorkbook.Worksheets("開催状況").ListObjects("開催状況").Sort.SortFields.Clear
    ActiveWorkbook.Worksheets("開催状況").ListObjects("開催状況").Sort.SortFields.Add2 Key _
        :=Range("開催状況[[#All],[No.]]"), SortOn:=xlSortOnValues, Order:=xlAscending _
        , DataOption:=xlSortNormal
    With ActiveWorkbook.Worksheets("開催状況").ListObjects("開催状況").Sort
        .Header = xlYes
        .MatchCase = False
        .Orientation = xlTopToBottom
        .SortMethod = xlPinYin
        .Apply
    End With
    Range("A1").Select
End Sub
