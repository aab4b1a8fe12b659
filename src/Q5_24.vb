' Marks a pivot-table refresh task on the sheets "近畿売上" and "近畿分析", entirely through Excel
' interop. The source cell J4 must hold 100, and the first pivot table must draw from "近畿売上". Its
' two data fields and header cells must carry the expected captions. Fixed result cells must show
' the totals expected after a refresh.
Imports Microsoft.Office.Interop

Public Class Q5_24
    Inherits Q5Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim ret As New clsResult()

        Dim xlDataSheet As Excel._Worksheet
        Dim xlResultSheet As Excel._Worksheet
        Dim xlPivot As Excel.PivotTable

        Try
            logger.Info("QE01")

            Dim SheetNumberData As Integer = findSheetNumber("近畿売上")
            Dim SheetNumberResult As Integer = findSheetNumber("近畿分析")

            If SheetNumberData > 0 AndAlso SheetNumberResult > 0 Then
                xlDataSheet = _Excel.App.ActiveWorkbook.Sheets(SheetNumberData)
                xlResultSheet = _Excel.App.ActiveWorkbook.Sheets(SheetNumberResult)
                xlPivot = _Excel.App.ActiveWorkbook.Sheets(SheetNumberResult).PivotTables(1)

                ' Formula is a string compared with the number 100, so VB converts it to a number;
                ' text that cannot convert raises and ends in the Catch.
                ret.AddResult(xlDataSheet.Range("J4").Formula = 100)
                ret.AddResult(xlPivot.SourceData = "近畿売上")

                ' PivotFields raises if no field of that name exists, which also lands in the
                ' Catch.
                Dim xlField1 As Excel.PivotField = xlPivot.PivotFields("合計 / 数量")
                Dim xlField2 As Excel.PivotField = xlPivot.PivotFields("合計 / 売上金額")
                ret.AddResult(xlField1.Caption = "合計 / 数量")
                ret.AddResult(xlField2.Caption = "合計 / 売上金額")
                ' TableRange1 indexed by position walks its cells row by row, so items 1 to 3 are
                ' the first three header cells.
                ret.AddResult(CType(xlPivot.TableRange1(1), Excel.Range).Text = "行ラベル")
                ret.AddResult(CType(xlPivot.TableRange1(2), Excel.Range).Text = "合計 / 数量")
                ret.AddResult(CType(xlPivot.TableRange1(3), Excel.Range).Text = "合計 / 売上金額")

                ' Pivot cells report their values as text through Formula, so the totals are
                ' compared as strings.
                ret.AddResult(xlResultSheet.Range("B4").Formula = "489")
                ret.AddResult(xlResultSheet.Range("B6").Formula = "599")
                ret.AddResult(xlResultSheet.Range("B9").Formula = "2343")
                ret.AddResult(xlResultSheet.Range("C4").Formula = "1659700")
                ret.AddResult(xlResultSheet.Range("C6").Formula = "1729600")
                ret.AddResult(xlResultSheet.Range("C9").Formula = "7223500")

            Else
                ret.AddResult(False)
            End If

        Catch ex As Exception
            ret.AddResult(False)
            logger.Warn("QE03")
        End Try
        logger.Info("QE02")

        Return ret.IsRight
    End Function
End Class
