''' <summary>
''' Base for the Q4 questions. It overrides four open, project and close hooks of clsExcelQuest.
''' Each override just calls the base implementation inside a Try with an empty Catch, so any
''' exception from the base hook is discarded and does not reach the caller.
''' </summary>
Public Class Q4Base
    Inherits clsExcelQuest

    Private _velrovikStartMenu As velrovikStartMenu = velrovikStartMenu
    Private _TmpInternetExplorerTypedUrls As clsOfficeQuest.InternetExplorerTypedURLs = New clsOfficeQuest.InternetExplorerTypedURLs

    Public Overrides Sub BeforeOpen(Optional isRestore As Boolean = False)
        Try
            MyBase.BeforeOpen(isRestore)
        Catch ex As Exception

        End Try
    End Sub

    Public Overrides Sub BeforeProject(isTask As Boolean)
        Try
            MyBase.BeforeProject(isTask)
        Catch ex As Exception

        End Try
    End Sub

    Public Overrides Sub AfterProject(isTask As Boolean)
        Try
            MyBase.AfterProject(isTask)
        Catch ex As Exception

        End Try
    End Sub

    Public Overrides Sub AfterClose()
        Try
            MyBase.AfterClose()
        Catch ex As Exception

        End Try
    End Sub

End Class
