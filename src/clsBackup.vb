' Saves an in-progress exam session to one backup XML file in the history folder and reads it
' back. The constructor loads the file once into xmlDoc, and every instance method reads or
' rewrites that document. When no document was loaded, each method returns its fallback value
' (Nothing, False, 0 or ReviewModes.None), and the readers also return it on the exceptions they
' catch. WriteBackupXml stores an exam result plus a questContainer element with reviewMode,
' questContainerIndex, randomMode and one container child per question container. ReadBackupXml
' yields the clsExam that ReadBackupContainerListXml takes, so a restore calls it first.
Imports System.Xml
Imports log4net

Public Class clsBackup

    ''' <summary>
    ''' Loaded once in New and shared by all readers and WriteBackupXml. It is Nothing when the load
    ''' yields no document, and then every method returns its fallback value.
    ''' </summary>
    Private xmlDoc As XmlDocument = Nothing

    Dim logger As ILog = LogManager.GetLogger("LC06")

    ''' <summary>
    ''' This shared path is computed once, when the class is first used, so IsExist and
    ''' DeleteBackupXml can check or remove the file without creating an instance or loading the
    ''' XML.
    ''' </summary>
    Shared _FilePath As String = IO.Path.Combine(clsMosBase.GetHistoryFolderPath(), "backup.xml")

    Sub New()
        'バックアップファイル
        xmlDoc = clsXml.LoadXml(_FilePath, True)
    End Sub

    ''' <summary>
    ''' 外部参照用のバックアップファイル存在チェック
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function IsExist() As Boolean

        Return IO.File.Exists(_FilePath)

    End Function


    ''' <summary>
    ''' バックアップファイル削除処理
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function DeleteBackupXml() As Boolean

        ' File.Delete raises no error when the file is absent, so True only means no exception was
        ' thrown. Any IO error reaches the caller.
        IO.File.Delete(_FilePath)

        Return True
    End Function

    ''' <summary>
    ''' バックアップ情報の読込み
    ''' </summary>
    ''' <returns></returns>
    Public Function ReadBackupXml() As clsExam
        Dim exam As clsExam = Nothing

        If (IsNothing(xmlDoc)) Then
            Return Nothing
        End If

        Try

            ' 問題テキストのXMLDocumentを見やすいようリストに詰め込みます
            Dim listQuestTextXml = New List(Of XmlNode)()
            Dim rootNode As XmlNode
            ' Question text files are numbered from 1, so file i lands at list index i - 1. The
            ' ExamNo lookup below relies on this order.
            For i As Short = 1 To clsMosBase.ExamQty

                'テキストファイルの設問を読込んでXMLをつくる
                listQuestTextXml.Add(clsXml.GetRootNode(clsXml.LoadXml(clsMosBase.GetExamTextFilePath(i), False)))
            Next

            'ルートノードの取得
            rootNode = clsXml.GetRootNode(xmlDoc)

            For Each node As XmlNode In rootNode
                ' Only the first exam element is used: when both setters succeed the loop exits,
                ' and a failure in either one abandons the whole restore.
                If (node.Name = "exam") Then
                    '試験情報の格納
                    exam = New clsExam

                    If (Not exam.SetResultQuestList(node)) Then
                        Return Nothing
                    End If

                    If (exam.SetQuestXml(listQuestTextXml, node)) Then
                        Exit For
                    End If
                    Return Nothing
                End If
            Next

            ' ランダム試験以外は試験のXMLを格納します
            If (Not IsNothing(exam) AndAlso exam.ExamNo <> clsMosBase.ExamRandomNo AndAlso Not exam.SetExamXml(listQuestTextXml(exam.ExamNo - 1))) Then
                ' Reached when SetExamXml fails for a non-random exam. The exam text comes from
                ' listQuestTextXml(ExamNo - 1), so ExamNo 3 uses the third file loaded above. With
                ' no exam element, exam stays Nothing and that is what the method returns.
                Return Nothing
            End If

        Catch ex As Exception
            'ログ出力
            logger.Error(ex.ToString())
            ' Any exception, such as a missing text file or an ExamNo above ExamQty, is logged and
            ' becomes Nothing.
            Return Nothing
        End Try

        Return exam
    End Function

    ''' <summary>
    ''' バックアップ情報から問題コンテナ部分のみを抽出しリストで返す
    ''' </summary>
    ''' <returns></returns>
    Public Function ReadBackupContainerListXml(ByRef exam As clsExam) As List(Of clsExamQuestContainer)
        Dim container As clsExamQuestContainer = Nothing
        ' Returned empty, not Nothing, when questContainer has no container children.
        Dim examQuestContainerList As List(Of clsExamQuestContainer) = New List(Of clsExamQuestContainer)

        If (IsNothing(xmlDoc)) Then
            Return Nothing
        End If

        Try

            'ルートノードの取得
            Dim rootNode As XmlNode = clsXml.GetRootNode(xmlDoc)
            '問題コンテナ情報の取得
            Dim questContainerNode As XmlNode = rootNode.Item("questContainer")

            For Each questnode As XmlNode In questContainerNode
                If (questnode.Name = "container") Then
                    'コンテナ情報格納
                    container = New clsExamQuestContainer

                    ' 対象一件の問題コンテナのxmlを格納します
                    If (Not container.SetQuestXml(exam, questnode)) Then
                        ' One failing container discards every container already parsed.
                        Return Nothing
                    End If
                    examQuestContainerList.Add(container)
                End If
            Next

        Catch ex As XmlException
            'ログ出力
            logger.Error(ex.ToString())
            ' Only XmlException is caught here; other exceptions reach the caller.
            Return Nothing
        End Try

        Return examQuestContainerList

    End Function

    ''' <summary>
    ''' バックアップ情報から見直し種別の取得
    ''' </summary>
    ''' <returns></returns>
    Public Function ReadBackupReviewModeXml() As velrovikExam.ReviewModes
        ' WriteBackupXml stores the enum as its integer text, so CInt and CType turn it back. For
        ' example, "2" becomes the ReviewModes member whose value is 2.
        Dim reviewMode As velrovikExam.ReviewModes = velrovikExam.ReviewModes.None

        If (IsNothing(xmlDoc)) Then
            Return reviewMode
        End If

        Try

            'ルートノードの取得
            Dim rootNode As XmlNode = clsXml.GetRootNode(xmlDoc)
            '問題情報の取得
            reviewMode = CType(CInt(rootNode.Item("questContainer").Attributes("reviewMode").Value), velrovikExam.ReviewModes)

        Catch ex As XmlException
            'ログ出力
            logger.Error(ex.ToString())
            Return velrovikExam.ReviewModes.None
        End Try

        Return reviewMode

    End Function


    ''' <summary>
    ''' バックアップ情報からランダムモードか否かを取得
    ''' </summary>
    ''' <returns></returns>
    Public Function ReadBackupRandomModeXml() As Boolean
        ' randomMode was written with CStr of a Boolean, giving "True" or "False", which CBool
        ' parses back.
        Dim isRandomMode As Boolean = False

        If (IsNothing(xmlDoc)) Then
            Return False
        End If

        Try

            'ルートノードの取得
            Dim rootNode As XmlNode = clsXml.GetRootNode(xmlDoc)
            '問題情報の取得
            isRandomMode = CBool(rootNode.Item("questContainer").Attributes("randomMode").Value)

        Catch ex As XmlException
            'ログ出力
            logger.Error(ex.ToString())
            Return False
        End Try

        Return isRandomMode

    End Function

    ''' <summary>
    ''' バックアップ情報から問題コンテナのインデックスの取得
    ''' </summary>
    ''' <returns></returns>
    Public Function ReadBackupQuestContainerIndexXml() As Integer
        ' This is the focused container's index exactly as the caller passed it to WriteBackupXml;
        ' it is stored and returned without adjustment.
        Dim questContainerIndex As Integer = 0

        If (IsNothing(xmlDoc)) Then
            Return 0
        End If

        Try

            'ルートノードの取得
            Dim rootNode As XmlNode = clsXml.GetRootNode(xmlDoc)
            '問題情報の取得
            questContainerIndex = CInt(rootNode.Item("questContainer").Attributes("questContainerIndex").Value)

        Catch ex As XmlException
            'ログ出力
            logger.Error(ex.ToString())
            Return 0
        End Try

        Return questContainerIndex

    End Function

    Public Function WriteBackupXml(exam As clsExam, questContainerList As List(Of clsExamQuestContainer), reviewMode As velrovikExam.ReviewModes, questContainerIndex As Integer) As Boolean
        Dim ret As Boolean = True

        If (IsNothing(xmlDoc)) Then
            Return False
        End If

        Try

            'ルートノードの取得
            Dim rootNode As XmlNode = clsXml.GetRootNode(xmlDoc)

            'ノードが生成されていない場合は生成する
            If (IsNothing(rootNode)) Then
                ' On the first save into an empty document, this creates the root element.
                rootNode = xmlDoc.CreateElement("root")
                xmlDoc.AppendChild(rootNode)
            End If

            '全削除
            rootNode.RemoveAll()

            '試験情報の追加
            rootNode.AppendChild(exam.GetResultXml(xmlDoc, True))

            ' Because RemoveAll emptied the root first, the exam element and this element are the
            ' root's only children after each save, so the old backup is fully replaced.
            Dim eQuestCon As XmlElement = xmlDoc.CreateElement("questContainer")
            eQuestCon.SetAttribute("reviewMode", CStr(CType(reviewMode, Integer)))
            ' コンテナコレクションのフォーカスコンテナのインデックスも保存しておきます
            eQuestCon.SetAttribute("questContainerIndex", CStr(questContainerIndex))

            ' 試験のランダムモード(有効/無効)も保存しておきます
            eQuestCon.SetAttribute("randomMode", CStr(exam.IsRandom))

            For i As Integer = 0 To questContainerList.Count - 1
                Dim eCont As XmlElement = questContainerList(i).GetResultXml(xmlDoc)
                ' idx is 1-based: the first container in the list gets idx "1", the second "2", in
                ' list order.
                eCont.SetAttribute("idx", CStr(i + 1))

                ' 結果Xmlの追加
                eQuestCon.AppendChild(eCont)
            Next

            rootNode.AppendChild(eQuestCon)

            '保存
            xmlDoc.Save(_FilePath)

        Catch ex As XmlException
            'ログ出力
            logger.Error(ex.ToString())
            ' Only XmlException becomes False. By then RemoveAll may already have cleared the
            ' in-memory document.
            ret = False
        End Try

        Return ret
    End Function

End Class
