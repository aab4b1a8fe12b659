Imports System.Xml

''' <summary>
''' XMLファイルの読込みと名前空間の共通処理
''' </summary>
Public Class clsXml

    ''' <summary>
    ''' XMLファイルを読み込む
    ''' </summary>
    ''' <param name="path">ファイルパス</param>
    ''' <param name="createIfMissing">True: ファイルがなければ空のドキュメントを返す</param>
    ''' <returns>読めないとき、またはファイルがなく createIfMissing が False のとき Nothing</returns>
    Public Shared Function LoadXml(path As String, createIfMissing As Boolean) As XmlDocument
        Dim xmlDoc As New XmlDocument
        Try
            If IO.File.Exists(path) Then
                xmlDoc.Load(path)
            ElseIf Not createIfMissing Then
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
        Return xmlDoc
    End Function

    ''' <summary>
    ''' ルート要素を返す。ドキュメントがないかルートがないとき Nothing
    ''' </summary>
    Public Shared Function GetRootNode(xmlDoc As XmlDocument) As XmlNode
        If IsNothing(xmlDoc) Then
            Return Nothing
        End If
        Return xmlDoc.DocumentElement
    End Function

    ''' <summary>
    ''' Office Open XML の名前空間(clsMos.XmlNamespaceList)をすべて追加する
    ''' </summary>
    Public Shared Sub AddNamespace(nsmgr As XmlNamespaceManager)
        For Each pair As String() In clsMos.XmlNamespaceList
            nsmgr.AddNamespace(pair(0), pair(1))
        Next
    End Sub

End Class
