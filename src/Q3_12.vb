' Scans every slicer in every slicer cache of the active workbook and grades only those placed on
' the "タイトル別" sheet. For each one it checks the slicer's name and the first two items its cache
' reports as visible; slicers on other sheets add no result.
Imports Microsoft.Office.Interop

Public Class Q3_12
    Inherits Q3Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' 固有の採点処理
    ''' </summary>
    ''' <returns></returns>
    Protected Overrides Function Mark() As Boolean
        Dim wRes As New clsResult()

        Try
            logger.Info("QE01")
            Dim wCaches As Excel.SlicerCaches
            wCaches = _Excel.App.ActiveWorkbook.SlicerCaches

            For Each slicerCache As Excel.SlicerCache In wCaches
                For Each itemSlicer As Excel.Slicer In slicerCache.Slicers
                    If CType(itemSlicer.Parent, Excel.Worksheet).Name = "タイトル別" Then
                        wRes.AddResult(itemSlicer.Name = "支店")
                        ' VisibleSlicerItems is 1-based. With fewer than two visible items the
                        ' index throws, and the Catch records false.
                        wRes.AddResult(slicerCache.VisibleSlicerItems(1).Value = "東北")
                        wRes.AddResult(slicerCache.VisibleSlicerItems(2).Value = "北陸")
                    End If
                Next
            Next

        Catch ex As Exception
            logger.Warn("QE03")
            wRes.AddResult(False)
        End Try
        logger.Info("QE02")

        Return wRes.IsRight
    End Function

End Class
