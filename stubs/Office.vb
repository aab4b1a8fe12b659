' Stands in for Microsoft.Office.Core (office.dll): command bars, MsoShapeType and MsoTextOrientation.
Namespace Microsoft.Office.Core

    Public Enum MsoShapeType
        msoChart = 3
        msoTextBox = 17
    End Enum

    Public Enum MsoTextOrientation
        msoTextOrientationHorizontal = 1
    End Enum

    ' A bar per name, made (not visible) on first use.
    Public Class CommandBars
        Private ReadOnly Bars As New Dictionary(Of String, CommandBar)(StringComparer.OrdinalIgnoreCase)
        Default Public ReadOnly Property Item(Index As Object) As CommandBar
            Get
                If Not Bars.ContainsKey(CStr(Index)) Then Bars(CStr(Index)) = New CommandBar
                Return Bars(CStr(Index))
            End Get
        End Property
    End Class

    Public Class CommandBar
        Public Property Visible As Boolean
    End Class
End Namespace
