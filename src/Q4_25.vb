' Grades a task on the sheet named 集計グラフ in the active workbook. Each chart shape is traced to its
' pivot table, and the table built on the expected source range has its row-line count checked.
' Every check is added to a clsResult, and its IsRight value is returned.
Option Explicit On

Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Public Class Q4_25
    Inherits Q4Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim _result As New clsResult

        Try
            logger.Info("QE01")

            ' A value of 0 or less means the sheet was not found, and only a single False is
            ' recorded.
            Dim sheetNumber As Integer = Me.findSheetNumber("集計グラフ")
            If sheetNumber > 0 Then
                Dim mySheet As Excel._Worksheet = CType(Me._Excel.App.ActiveWorkbook.Sheets(sheetNumber), Excel._Worksheet)
                Dim countPageTable As Integer = 0
                Dim countPageChart As Integer = 0
                Dim mainPivotTable As Excel.PivotTable = Nothing
                For Each obj As Excel.Shape In mySheet.Shapes
                    If obj.Type = MsoShapeType.msoChart Then
                        Dim ch As Excel.Chart = CType(obj.OLEFormat.Object, Excel.ChartObject).Chart
                        countPageChart += 1
                        mainPivotTable = ch.PivotLayout.PivotTable
                        ' チャートのデータソース範囲の確認
                        If CStr(mainPivotTable.SourceData) = "利用明細!R3C2:R101C6" Then
                            ' This check runs only for a pivot table whose source is exactly this
                            ' range string; any other range adds no check and leaves
                            ' countPageTable short.
                            _result.AddResult(mainPivotTable.PivotRowAxis.PivotLines.Count = 41)
                            countPageTable += 1
                        End If
                    End If
                Next obj
                ' This passes only for exactly one chart that matched the source; two charts with
                ' one match give countPageChart = 2 and record False.
                _result.AddResult(countPageTable = 1 AndAlso countPageChart = 1)

            Else
                _result.AddResult(False)

            End If

        Catch e As Exception
            ' Any exception raised while walking the shapes records False instead of ending the
            ' run.
            logger.Warn("QE03")
            _result.AddResult(False)
        End Try

        logger.Info("QE02")
        Return _result.IsRight
    End Function
End Class
