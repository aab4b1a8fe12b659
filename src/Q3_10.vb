Imports Excel = Microsoft.Office.Interop.Excel
Imports VBIDE = Microsoft.Vbe.Interop
Imports log4net
Imports System.Reflection

Public Class Q3_10
    Inherits MOS365.Q3Base

    Dim logger As ILog

    Sub New()
        logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    End Sub

    Protected Overrides Function Mark() As Boolean

        Dim result As New clsResult

        Try
            logger.Info("QE01")

            'マクロ「売上降順」がどのモジュールにも残っていない
            Dim book = _Excel.App.ActiveWorkbook
            ' Starts True and is cleared if any line of any code module belongs to a procedure
            ' with that name. A project with no components passes.
            Dim judgeFlg As Boolean = True
            For cnt As Integer = 1 To book.VBProject.VBComponents.Count
                With book.VBProject.VBComponents.Item(cnt).CodeModule
                    For lineNo As Integer = 1 To .CountOfLines
                        Dim kind As VBIDE.vbext_ProcKind = Nothing
                        ' ProcOfLine returns the name of the procedure containing the line and
                        ' writes its kind into kind by reference. Every line is visited, so one
                        ' matching line is enough.
                        If .ProcOfLine(lineNo, kind) = "売上降順" Then
                            judgeFlg = False
                        End If
                    Next
                End With
            Next
            result.AddResult(judgeFlg)
        Catch ex As Exception
            ' If Excel refuses programmatic access to the VBA project, the exception lands here
            ' and the check fails.
            logger.Warn("QE03")
            result.AddResult(False)
        End Try

        logger.Info("QE02")

        Return result.IsRight
    End Function
End Class
