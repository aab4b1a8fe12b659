Imports Microsoft.Office.Interop.Excel

Public Class Q2_16
    Inherits Q2Base

#Region "プロパティー"
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

#End Region

    Protected Overrides Function Mark() As Boolean
        Dim result As New clsResult

        Try
            logger.Info("QE01")

            '処理

            Dim sheetNumber As Integer = findSheetNumber("詳細")

            If sheetNumber > 0 Then
                Dim xlBook1 As Workbook = _Excel.App.ActiveWorkbook
                Dim ssheet As _Worksheet
                ssheet = xlBook1.Sheets(sheetNumber)

                ' This flag is declared outside the loop. Once any row's first argument is its own
                ' G cell, every later row is checked against the sheet-range lists instead of the
                ' table references.
                Dim rightG As Boolean = False
                For i = 4 To 19
                    Dim accept As String() = {"[@Code]", "G" & i}
                    Dim accetH As String() = {"制度表[Code]", "インターンシップ!$C$4:$C$7", "インターンシップ!C$4:C$7"}
                    Dim accetI As String() = {"制度表[期間]", "インターンシップ!$B$4:$B$7", "インターンシップ!B$4:B$7"}
                    Dim accetJ As String() = {"1", "-1", "2", ""}

                    Dim H As String() = Split(ssheet.Range("H" & i).Formula.Replace(" ", ""), ",")

                    If BeginWith(ssheet.Range("H" & i).Formula, "=XLOOKUP(") Then
                        result.AddResult(accept.Contains(H(0).Replace("=XLOOKUP(", "")))
                        If H(0).Replace("=XLOOKUP(", "") = "G" & i Then
                            rightG = True
                        End If
                        H(1) = H(1).Replace(")", "")
                        H(2) = H(2).Replace(")", "")

                        If rightG = False Then
                            result.AddResult(H(0).Replace("=XLOOKUP(", "") = "[@Code]")
                            result.AddResult(H(1) = "制度表[Code]")
                            result.AddResult(H(2) = "制度表[期間]")
                        Else
                            ' IndexOf must be at least 1, so only the absolute or mixed sheet
                            ' ranges pass here. The structured reference at index 0 is accepted
                            ' only on the other branch.
                            result.AddResult(Array.IndexOf(accetH, H(1)) >= 1)
                            result.AddResult(Array.IndexOf(accetI, H(2)) >= 1)
                        End If
                        result.AddResult(H(3) = """""" Or H(3) = """"")")
                        ' The optional fifth (match mode) and sixth (search mode) XLOOKUP
                        ' arguments are checked only when present. Each has its trailing
                        ' parenthesis removed first.
                        If H.Length >= 5 Then
                            H(4) = H(4).Replace(")", "")
                            result.AddResult(H(4) = "0" Or H(4) = "")
                            If H.Length = 6 Then
                                H(5) = H(5).Replace(")", "")
                                result.AddResult(accetJ.Contains(H(5)))
                            End If
                        End If
                    Else
                        result.AddResult(False)
                    End If

                    ' Rejects the displayed error values, so a formula that parses but fails to
                    ' evaluate still fails.
                    result.AddResult(ssheet.Range("H" & i).Text <> "#VALUE!" And ssheet.Range("H" & i).Text <> "#NAME?" And ssheet.Range("H" & i).Text <> "#N/A")

                    result.AddResult(ssheet.Range("I" & i).Formula = "")

                    result.AddResult(ssheet.Range("G" & i).Formula.StartsWith("E"))

                    ' Stops scanning rows once the accumulated result is no longer right.
                    If result.IsRight = False Then
                        Exit For
                    End If
                Next

                ' The header and the cell below the last row are checked even after an early exit.
                ' If the sheet is missing, nothing at all is recorded in this method.
                result.AddResult(ssheet.Range("H3").Formula = "インターンシップ期間")
                result.AddResult(ssheet.Range("H20").Formula = "")

            End If

        Catch ex As Exception
            logger.Warn("QE03")
            result.AddResult(False)
        Finally
            logger.Info("QE02")
        End Try

        Return result.IsRight
    End Function

End Class
