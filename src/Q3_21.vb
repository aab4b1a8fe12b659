Imports Microsoft.Office.Interop

''' <summary>
''' Grades the comma style on sheet 第2四半期. Every cell of the お支払い column, L4 to L139, needs the
''' accounting format without a currency symbol that 桁区切りスタイル sets; L3 and L140 keep General.
''' </summary>
Public Class Q3_21
    Inherits Q3Base

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' 固有の採点処理
    ''' </summary>
    ''' <returns></returns>
    Protected Overrides Function Mark() As Boolean
        Dim wRes As New clsResult()
        ' シートとブックのインスタンスを取得
        Dim wSheet As Excel.Worksheet

        Try
            logger.Info("QE01")
            Dim wSheetNo As Integer = findSheetNumber("第2四半期")

            If wSheetNo > 0 Then
                ' シートのインスタンスを取得
                wSheet = _Excel.App.ActiveWorkbook.Sheets(wSheetNo)

                For i As Integer = 4 To 139
                    ' The format string must contain both "#,##0" and "@_", as in Q3_11.
                    Dim wFormat As String = CStr(wSheet.Range("L" & i).NumberFormat)
                    wRes.AddResult(wFormat.IndexOf("#,##0") >= 0 AndAlso wFormat.IndexOf("@_") >= 0)
                Next

                ' The header and the cell below the column keep General.
                wRes.AddResult(CStr(wSheet.Range("L3").NumberFormat) = "General")
                wRes.AddResult(CStr(wSheet.Range("L140").NumberFormat) = "General")
            Else
                wRes.AddResult(False)
            End If
        Catch ex As Exception
            logger.Warn("QE03")
            wRes.AddResult(False)
        End Try
        logger.Info("QE02")

        Return wRes.IsRight
    End Function

End Class
