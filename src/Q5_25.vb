' Marks a timeline filter task. When the sheet "中部分析" exists, every slicer of every slicer cache
' in the active workbook must be named "注文日". Each cache's timeline must also span exactly the
' start and end dates written in the code.
Imports Microsoft.Office.Interop

Public Class Q5_25
    Inherits Q5Base
    Dim logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim ret As New clsResult()
        Dim xlBook As Excel.Workbook
        Dim xlResultSheet As Excel._Worksheet
        Dim folder As String = ""

        Try
            logger.Info("QE01")
            Dim SheetNumber As Integer = findSheetNumber("中部分析")

            If SheetNumber > 0 Then
                xlBook = _Excel.App.ActiveWorkbook
                xlResultSheet = _Excel.App.ActiveWorkbook.Sheets(SheetNumber)

                ' Each slicer adds three results, so a second slicer with another name fails the
                ' name check.
                For Each xlSlicerCache As Excel.SlicerCache In xlBook.SlicerCaches
                    For Each xlSlicer As Excel.Slicer In xlSlicerCache.Slicers
                        ret.AddResult(xlSlicer.Name = "注文日")
                        ' CDate turns the timeline values into Date values, so they compare with
                        ' the date literals as dates rather than as text.
                        ret.AddResult(CDate(xlSlicerCache.TimelineState.StartDate) = #6/1/2024#)
                        ret.AddResult(CDate(xlSlicerCache.TimelineState.EndDate) = #7/31/2024#)
                    Next
                Next

            Else
                ret.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            ret.AddResult(False)
        End Try
        logger.Info("QE02")

        Return ret.IsRight
    End Function
End Class
