' Checks the discount column K on the "第2四半期" sheet row by row, accepting several equivalent
' INDEX/MATCH formulas. For each row it also checks the amount formula in column J or column L.
' Rows 4 to 139 are visited in order, and the loop stops at the first row whose check fails, so
' later rows are not looked at. Finally, K140 must hold nothing.
Imports log4net
Imports Excel = Microsoft.Office.Interop.Excel

Public Class Q3_24
    Inherits Q3Base

    Private logger As ILog = LogManager.GetLogger(Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Protected Overrides Function Mark() As Boolean
        Dim oResult As New clsResult
        Try
            logger.Info("QE01")
            Dim sn As Integer = Me.findSheetNumber("第2四半期")
            If 0 < sn Then
                Dim oSheet As Excel._Worksheet = CType(_Excel.App.ActiveWorkbook.Sheets(sn), Excel._Worksheet)
                'K4:K139　割り引き額　=INDEX(割引率,MATCH([@取引ランク],取引ランク,0),MATCH([@注文数],注文数))
                '[値貼り付け済み]K140,""
                '=INDEX(割引率,MATCH(E4,取引ランク, 0),MATCH(I4,注文数, 1))
                For i As Integer = 4 To 139
                    Dim rangeK1 As Excel.Range = oSheet.Range("K" & CType(i, String))
                    ' Formula returns the cell's formula text, or its constant for a plain value,
                    ' so a pasted value fails every comparison below.
                    Dim sForm As String = CType(rangeK1.Formula, String)
                    Dim bRet As Boolean = False
                    'Case=1
                    bRet = CompFormula(sForm, "=INDEX(割引率,MATCH([@取引ランク],取引ランク,0),MATCH([@注文数],注文数))") OrElse
                        CompFormula(sForm, "=INDEX(割引率,MATCH([@取引ランク],取引ランク,0),MATCH([@注文数],注文数,1))")
                    'Case=2
                    bRet = bRet OrElse
                        CompFormula(sForm, "=INDEX(割引率,MATCH(E" & CType(i, String) & ",取引ランク,0),MATCH(I" & CType(i, String) & ",注文数,1))") OrElse
                        CompFormula(sForm, "=INDEX(割引率,MATCH(E" & CType(i, String) & ",取引ランク,0),MATCH(第2四半期!I" & CType(i, String) & ",注文数,1))") OrElse
                        CompFormula(sForm, "=INDEX(割引率,MATCH(E" & CType(i, String) & ",取引ランク,0),MATCH(I" & CType(i, String) & ",注文数))") OrElse
                        CompFormula(sForm, "=INDEX(割引率,MATCH(E" & CType(i, String) & ",取引ランク,0),MATCH(第2四半期!I" & CType(i, String) & ",注文数))")
                    'Case=3
                    bRet = bRet OrElse
                        CompFormula(sForm, "=INDEX(割引率,MATCH(第2四半期!E" & CType(i, String) & ",取引ランク,0),MATCH(I" & CType(i, String) & ",注文数,1))") OrElse
                        CompFormula(sForm, "=INDEX(割引率,MATCH(第2四半期!E" & CType(i, String) & ",取引ランク,0),MATCH(第2四半期!I" & CType(i, String) & ",注文数,1))") OrElse
                        CompFormula(sForm, "=INDEX(割引率,MATCH(第2四半期!E" & CType(i, String) & ",取引ランク,0),MATCH(I" & CType(i, String) & ",注文数))") OrElse
                        CompFormula(sForm, "=INDEX(割引率,MATCH(第2四半期!E" & CType(i, String) & ",取引ランク,0),MATCH(第2四半期!I" & CType(i, String) & ",注文数))")

                    oResult.AddResult(bRet)
                    ' A failing row ends the scan, so the remaining rows up to 139 are not
                    ' checked.
                    If bRet = False Then
                        Exit For
                    End If

                    'J4:J139　発注金額　[@小売価格]*[@注文数]
                    'L4:L139　お支払い　=[@金額]*(1-[@割引率])
                    oResult.AddResult(CompFormula(CStr(oSheet.Range("J" & CType(i, String)).Formula), "=[@小売価格]*[@注文数]") OrElse
                                      CompFormula(CStr(oSheet.Range("L" & CType(i, String)).Formula), "=[@金額]*(1-[@割引率])"))
                    ' IsRight is read inside the loop so that a failed J/L check also ends the
                    ' scan.
                    If oResult.IsRight = False Then
                        Exit For
                    End If

                Next
                ' This runs after the loop even when the loop exited early.
                oResult.AddResult(CStr(oSheet.Range("K140").Formula) = "")
            Else
                oResult.AddResult(0)
            End If
        Catch ex As Exception
            oResult.AddResult(0)
            logger.Warn("QE03")
        End Try
        logger.Info("QE02")
        Return oResult.IsRight
    End Function
End Class
