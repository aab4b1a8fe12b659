''' <summary>
''' Overrides the BeforeOpen, BeforeProject, AfterProject and AfterClose hooks so that each one
''' calls the matching clsExcelQuest implementation with the same argument and swallows any
''' exception it throws, so the caller's sequence goes on. The fields are set when an instance is
''' created, including the velrovikStartMenu form taken from My.Forms.
''' </summary>
Public Class Q5Base
    Inherits clsExcelQuest
    Private autoRecoverFlg As Boolean
    Private _velrovikStartMenu As velrovikStartMenu = My.Forms.velrovikStartMenu
    Private _TmpInternetExplorerTypedUrls As New clsOfficeQuest.InternetExplorerTypedURLs()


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
