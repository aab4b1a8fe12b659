' Grades a recorded macro. It collects the code lines of the active workbook's VBA components and
' requires the expected テーブル書式 procedure lines to appear among them in order. It also requires
' that macro recording has stopped. _IsRightWith performs the ordered match, so other lines
' between the expected ones are tolerated. Any exception raised while reading the VBA project adds
' a failing result.
Imports log4net

Public Class Q4_15 : Inherits Q4Base
    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Protected Overrides Function Mark() As Boolean

        Dim _Result As New clsResult()


        Try
            logger.Info("QE01")

            Dim _WorkBook As Microsoft.Office.Interop.Excel.Workbook = _Excel.App.ActiveWorkbook

            '1.テーブル書式()の内容を確認する
            ' マクロモジュールと基本形のモジュールの結果を比較する
            If _WorkBook.VBProject.VBComponents.Count > 0 Then
                Dim _CodeList As List(Of String) = GetMacroCodeList(_WorkBook.VBProject.VBComponents)
                _Result.AddResult(_CodeList.Count > 0)

                Dim tstr As String() = {
                    "Sub テーブル書式()",
                    "'",
                    "' テーブル書式 Macro",
                    "'",
                    "'",
                    "    Sheets(""売上明細"").Select",
                    "    Range(""売上明細[[#Headers],[売上日]]"").Select",
                    "    ActiveSheet.ListObjects(""売上明細"").TableStyle = ""TableStyleLight19""",
                    "    ActiveSheet.ListObjects(""売上明細"").ShowAutoFilterDropDown = True",
                    "    Range(""A1"").Select",
                    "End Sub"
                    }
                _Result.AddResult(_IsRightWith(_CodeList.ToArray, tstr))
            End If

            _Result.AddResult(Not _Excel.IsMacroRecording())

        Catch ex As Exception
            logger.Warn("QE03")
            _Result.AddResult(False)
        End Try

        logger.Info("QE02")
        Return _Result.IsRight

    End Function
    ''' <summary>
    ''' Walks codeLines once while keeping a cursor into rightLines, and advances the cursor only
    ''' when clsOfficeQuest.CompCode matches the current expected line. For example, with the 11
    ''' expected lines above, the match passes at the eleventh hit and the scan stops early. If the
    ''' code ends before then, the cursor stays below 11 and the result is false.
    ''' </summary>
    Private Function _IsRightWith(ByVal codeLines() As String, ByVal rightLines() As String) As Boolean
        Dim _Result As New clsResult
        Dim _Right As Integer

        Try
            _Right = 0
            For Each _line In codeLines
                If clsOfficeQuest.CompCode(_line, rightLines(_Right)) Then
                    _Right += 1
                    If _Right >= rightLines.Length Then
                        Exit For
                    End If
                End If
            Next
            _Result.AddResult(_Right >= rightLines.Length)

        Catch _e As Exception
            ' An exception during matching, for example indexing into an empty rightLines, is
            ' recorded here as a failure.
            _Result.AddResult(False)
        End Try

        Return _Result.IsRight
    End Function


End Class
