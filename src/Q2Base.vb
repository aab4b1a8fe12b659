' Base class for the Q2 checks. Its four lifecycle overrides (BeforeProject, AfterProject,
' BeforeOpen, AfterClose) each forward to the same call on clsExcelQuest and discard any exception
' it throws, so a failure in setup or teardown never reaches the caller.
Option Explicit On


Public Class Q2Base
    Inherits clsExcelQuest

    'ウォッチウィンドウの表示502　未使用
    Dim WatchWindow_Visible As Boolean

    'エクセル起動時に開いていたブックが開いているか　未使用
    Dim OpenFlg As Boolean

    'Excelのマクロのセキュリティレベル
    Dim macroSecurityLevel As Integer

    'スタートメニューフォーム
    Dim _velrovikStartMenu As velrovikStartMenu = My.Forms.velrovikStartMenu

    '空問題の場合プロパティにセットされるブックや資料を保存する場所を保持する
    Dim _TmpInternetExplorerTypedUrls As New InternetExplorerTypedURLs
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
    Public Overrides Sub BeforeOpen(Optional isRestore As Boolean = False)
        Try
            ' The optional isRestore flag is False by default and is passed on unchanged.
            MyBase.BeforeOpen(isRestore)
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
