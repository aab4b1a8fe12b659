' Grades the pivot table on the "店舗別" sheet. The fields at positions 5, 6 and 10 must carry the
' expected names. Field 6 must be a page filter with several items chosen, the first two shown and
' the third hidden, and 利用店舗 must be the only row field. A missing sheet, a filter not in the
' multi-item state, or any exception records False.
Imports log4net
Imports Microsoft.Office.Interop.Excel

Public Class Q4_06
    Inherits Q4Base
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult

        Try
            logger.Info("QE01")

            Dim s As Integer = Me.findSheetNumber("店舗別")
            If s > 0 Then
                ' Only the first pivot table is read, and fields are taken by position, so
                ' reordering the source columns changes which field each check sees.
                Dim pt As PivotTable = CType(CType(_Excel.App.ActiveWorkbook.Sheets(s), _Worksheet).PivotTables(1), PivotTable)
                Dim pivotField5 As PivotField = CType(pt.PivotFields(5), PivotField)
                Dim pivotField6 As PivotField = CType(pt.PivotFields(6), PivotField)
                Dim pivotField10 As PivotField = CType(pt.PivotFields(10), PivotField)
                result.AddResult(pivotField10.Name = "税込代金")
                result.AddResult(pivotField5.Name = "利用店舗")
                result.AddResult(pivotField6.Name = "会員種別")
                ' Per-item checks run only when the field is filtered and allows several page
                ' items; otherwise a single False is recorded.
                If Not pivotField6.AllItemsVisible AndAlso pivotField6.EnableMultiplePageItems Then
                    ' When several items are chosen in a page filter, the filter cell shows
                    ' "(複数のアイテム)" instead of a single item name.
                    result.AddResult(CStr(pivotField6.DataRange.Formula) = "(複数のアイテム)")
                    result.AddResult(CType(pivotField6.PivotItems(1), PivotItem).Visible)
                    result.AddResult(CType(pivotField6.PivotItems(2), PivotItem).Visible)
                    result.AddResult(Not CType(pivotField6.PivotItems(3), PivotItem).Visible)
                    result.AddResult(CStr(pivotField6.PivotItems(1).Name) = "ゴールド")
                    result.AddResult(CStr(pivotField6.PivotItems(2).Name) = "プラチナ")
                    result.AddResult(CStr(pt.RowFields().item(1).caption) = "利用店舗" AndAlso CInt(pt.RowFields().count) = 1)
                    result.AddResult(pivotField6.Orientation = XlPivotFieldOrientation.xlPageField)
                Else
                    result.AddResult(False)
                End If
            Else
                result.AddResult(False)
            End If
        Catch ex As Exception
            '失敗はFalseで記録
            logger.Warn("QE03")
            result.AddResult(False)
        End Try
        logger.Info("QE02")
        Return result.IsRight
    End Function

End Class
