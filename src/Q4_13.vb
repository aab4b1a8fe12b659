' Grades a product master sheet. For each of rows 4 to 12, it joins the trimmed display text of
' columns B through F into one string and compares it with the expected string for that row, in
' order. Each row adds one result to _Result. A missing sheet or any exception adds a failing
' result instead, and _Result.IsRight is returned after the start and end log markers.
Imports log4net

Public Class Q4_13 : Inherits Q4Base
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Protected Overrides Function Mark() As Boolean
        Dim _Result As New clsResult()

        Try
            logger.Info("QE01")

            logger.Info("QE01")

            ' 商品マスターシートの設定
            Dim productSheetNumber As Integer
            productSheetNumber = findSheetNumber("商品マスター")
            If productSheetNumber > 0 Then
                Dim productSheet = DirectCast(_Excel.App.ActiveWorkbook.Sheets(productSheetNumber), Microsoft.Office.Interop.Excel.Worksheet)
                ' Index 0 pairs with row 4, so tstr(i - 4) picks each row's expected string, and
                ' row 12 uses index 8.
                Dim tstr As String() = {"A-001A酒類オリジナルビールセット4,000", "A-002A酒類赤白ワインセット3,000", "A-003A酒類赤ワインセット3,000", "D-001D飲料紅茶・ジャムセット3,500", "D-002D飲料コーヒーギフト3,000", "H-001H加工肉老舗の味ハム詰合せ4,500", "H-002H加工肉特選燻製セット5,000", "S-001Sセレクトセレクトギフト5,000", "S-002Sセレクト特選セレクトギフト10,000"}

                For i As Long = 4 To 12
                    Dim _BiPoint As String = "B" & i
                    Dim _CiPoint As String = "C" & i
                    Dim _DiPoint As String = "D" & i
                    Dim _EiPoint As String = "E" & i
                    Dim _FiPoint As String = "F" & i
                    ' Range.Text returns the displayed value, so the cell's number format, such as
                    ' the thousands separator in a price, must match as well.
                    Dim _productValue As String = CStr(productSheet.Range(_BiPoint).Text).Trim & CStr(productSheet.Range(_CiPoint).Text).Trim & CStr(productSheet.Range(_DiPoint).Text).Trim & CStr(productSheet.Range(_EiPoint).Text).Trim & CStr(productSheet.Range(_FiPoint).Text).Trim
                    _Result.AddResult(_productValue = tstr(i - 4))
                Next
            Else
                _Result.AddResult(False)
            End If


        Catch ex As Exception
            _Result.AddResult(False)
            logger.Warn("QE03")
        End Try

        logger.Info("QE02")
        Return _Result.IsRight
    End Function

End Class
