Imports Microsoft.Office.Interop.Excel

''' <summary>
''' Grades a worksheet task in the active Excel workbook by finding the sheet named "就活塾" and
''' recording one pass or fail per check in a clsResult, whose IsRight becomes the return value.
''' </summary>
Public Class Q2_19
    Inherits Q2Base

#Region "プロパティー"
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

#End Region

    ''' <summary>
    ''' Rows 4 to 48 must all be at outline level 1, so any grouped row in that range fails the
    ''' task.
    ''' </summary>
    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Try
            logger.Info("QE01")

            '処理

            Dim sheetNumber As Integer = findSheetNumber("就活塾")

            ' A sheet number of zero or less counts as a missing sheet and records a single
            ' failure instead of the row checks.
            If sheetNumber > 0 Then
                Dim xlBook1 As Workbook = _Excel.App.ActiveWorkbook
                Dim ssheet As _Worksheet
                ssheet = xlBook1.Sheets(sheetNumber)

                For i = 4 To 48
                    Dim rangeobj As Microsoft.Office.Interop.Excel.Range
                    rangeobj = ssheet.Rows(i)
                    ' Adds one result per row, 45 in all for rows 4 through 48.
                    result.AddResult(rangeobj.OutlineLevel = 1)
                Next

            Else
                result.AddResult(False)
            End If

        Catch ex As Exception
            ' Any interop error records a failure and keeps the results already added.
            result.AddResult(False)
            logger.Warn("QE03")
        End Try

        logger.Info("QE02")

        Return result.IsRight
    End Function

End Class
