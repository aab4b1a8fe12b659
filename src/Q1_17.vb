''' <summary>
''' Checks row outline grouping on the named sheet. Every row from 4 to 50 is visited. The two fixed
''' blocks, rows 11–18 and 24–32, must sit at outline level 2 with the expected label in column B,
''' and every other row must stay at level 1.
''' </summary>
Public Class Q1_17 : Inherits Q1Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Protected Overrides Function Mark() As Boolean

        Dim xResult As New clsResult

        Try
            logger.Info("QE01")

            'シート名で検索する()
            Dim no As Integer = findSheetNumber("都道府県別集計")
            If no > 0 Then
                'シートを取得
                Dim objSheet As Microsoft.Office.Interop.Excel._Worksheet
                objSheet = _Excel.App.ActiveWorkbook.Sheets(no)

                ' All bounds are inclusive; for example, row 18 belongs to the first block, while
                ' row 19 must be back at level 1.
                Dim startRow As Integer = 4
                Dim endRow As Integer = 50
                Dim kyushuStart As Integer = 11
                Dim kyushuEnd As Integer = 18
                Dim chugokuStart As Integer = 24
                Dim chugokuEnd As Integer = 32
                For index = startRow To endRow
                    If index >= kyushuStart AndAlso index <= kyushuEnd Then
                        xResult.AddResult(objSheet.Rows(index).OutlineLevel = 2)
                        ' Displayed Text is compared, so the cell must show exactly this label,
                        ' not merely hold it as a value.
                        xResult.AddResult(CStr(objSheet.Range("B" & index).Text) = "九州沖縄")
                    ElseIf index >= chugokuStart AndAlso index <= chugokuEnd Then
                        xResult.AddResult(objSheet.Rows(index).OutlineLevel = 2)
                        xResult.AddResult(CStr(objSheet.Range("B" & index).Text) = "中国四国")
                    Else
                        xResult.AddResult(objSheet.Rows(index).OutlineLevel = 1)
                    End If
                Next
            Else
                xResult.AddResult(False)
            End If

        Catch ex As Exception
            logger.Warn("QE03")
            xResult.AddResult(False)
        End Try


        logger.Info("QE02")

        Return xResult.IsRight

    End Function
End Class
