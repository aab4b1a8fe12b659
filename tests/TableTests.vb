Imports Excel = Microsoft.Office.Interop.Excel

Public Class TableTests

    ''' <summary>
    ''' The exam workbooks start with the tables and calculated columns the tasks use: a calculated column reads
    ''' back as Excel shows it ([@列], Q2_10's D column, Q5_11's J7). Pivot tables on tables: PivotTests.
    ''' </summary>
    <Fact>
    Public Sub TablesAndCalculatedColumns()
        Dim s As Func(Of Excel.Application, String, Excel.Worksheet) = AddressOf GradingTests.Sheet
        Dim task = Function(e As Short, q As Short, w As Action(Of Excel.Application)) Tuple.Create(e, q, w)
        Dim tasks = {
            task(2, 10, Sub(app) s(app, "開催日").Range("C4:C35").Formula = "=WEEKDAY([@開催日],2)"),
            task(5, 11, Sub(app) s(app, "後期").Range("K7:K26").Formula = "=HLOOKUP([@前期比],$H$3:$K$4,2,TRUE)")
        }
        Dim failed As New List(Of String)
        For Each t In tasks
            If Not GradingTests.Grade(t.Item1, t.Item2, t.Item3) Then failed.Add("Q" & t.Item1 & "_" & t.Item2 & " wrong after the work")
        Next
        Assert.Empty(failed)
    End Sub

End Class
