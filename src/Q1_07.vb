' Grades a slicer task. Every slicer in the active workbook whose parent sheet is "前年度分析" must be
' named "会員区分", and its cache's first visible item must be "ブロンズ". A missing sheet or an exception
' yields False.
Imports Excel = Microsoft.Office.Interop.Excel

Public Class Q1_07
    Inherits Q1Base

#Region "ログ出力宣言"
    Private logger As log4net.ILog =
           log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
#End Region

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult
        Try

            logger.Info("QE01")
            Dim sheetNo As Integer = findSheetNumber("前年度分析")
            If (sheetNo > 0) Then
                Dim workbook As Excel.Workbook = _Excel.App.ActiveWorkbook
                ' All slicer caches in the workbook are scanned, because slicers are reached
                ' through their caches rather than through the sheet. If the sheet has no slicer,
                ' no result is added here.
                For Each sc As Excel.SlicerCache In workbook.SlicerCaches
                    For Each slicer As Excel.Slicer In sc.Slicers
                        Dim wsTarget As Excel.Worksheet = slicer.Parent
                        If (wsTarget.Name = "前年度分析") Then
                            result.AddResult(slicer.Name = "会員区分")
                            result.AddResult(sc.VisibleSlicerItems.Item(1).Value = "ブロンズ")
                        End If
                    Next
                Next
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
