Imports System.Windows

Partial Public Class MainWindow
    Inherits Window

    'パス名あり
    Private Function OpenWpFile_A(sDaimonNo As String, nYear As Integer, bExistCheck As Boolean,
                                  Optional bJumpAns As Boolean = False) As Boolean

        Dim nMaxPageCount As Integer, sArea As String = ""

        Dim sFilePath As String, sResult As String
        Dim sDocApp As String = "", sDocExt As String = ""
        Dim objApp As Object = Nothing

        ' The result stays False unless the end label is reached, so every early exit reports
        ' failure.
        OpenWpFile_A = False
        Try

            '製品番号からファイル番号とページ数を取得
            sResult = GetFileNo(sDaimonNo, sArea, nMaxPageCount)
            ' A non-empty result is an error message from GetFileNo, and the function stops
            ' without building a path.
            If sResult <> "" Then
                MessageBox.Show(sResult, "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Function
            End If

            If LanrimexUserSettings.Instance.initDocApp.ToUpper = "WORD" Then
                sDocApp = "Word" : sDocExt = ".DOC"
            Else
                sDocApp = "Ichitaro" : sDocExt = ".JTD"
            End If

            'ファイルパスを設定
            sFilePath = System.IO.Path.Combine(LanrimexCommonSettings.Instance.dataDir(nYear - 2000), sDocApp, sArea.Substring(0, 4), sArea & IIf(2010 <= nYear And bJumpAns = True, "a", "") & sDocExt)

            'ファイルがない場合
            If System.IO.File.Exists(sFilePath) = False Then
                'ファイル存在チェックのみでない場合
                If bExistCheck = False Then
                    MessageBox.Show("指定されたファイルが存在しません。" & vbCrLf & "ファイル名：" & sFilePath, "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                End If
                ' A missing file always returns False, but the message is only shown when the
                ' document is actually to be opened.
                Exit Function
            End If

            'ファイル存在チェックのみの場合
            If bExistCheck = True Then
                ' In check-only mode the file is never opened; finding it is enough to return
                ' True.
                GoTo 設定と終
            End If
            '文書を開く
            If LanrimexUserSettings.Instance.initDocApp.ToUpper = "WORD" Then
                If CreateObjectWord(objApp) Then
                    ' The window stays hidden while the document is opened and positioned, and is
                    ' shown afterwards.
                    objApp.Visible = False
                End If
                objApp.Documents.Open(sFilePath, , True) 'Openのみ指摘されるため、ReadOnlyを廃止して対応

                If 15 <= objApp.Version Then
                    objApp.ActiveWindow.View.ReadingLayout = False
                End If

                ' From 2010 the answer is its own file with an "a" suffix, chosen in the path
                ' above, so a jump is only needed for earlier years.
                If bJumpAns = True AndAlso 2010 > nYear Then 'Wordで解答にジャンプする場合
                    If 2004 <= nYear Then
                        objApp.Selection.GoTo(-1, , , "【解答】")
                    Else
                        Dim sBookmark As String = ""
                        Try
                            If MY_SUBJECT_CODE = "J" Then
                                ' The last character of the question number picks the bookmark,
                                ' e.g. "3" gives index 2. If that fails, the document still opens,
                                ' just without the jump.
                                sBookmark = BOOKMARK_JANS(Right(sDaimonNo, 1) - 1)
                            Else
                                sBookmark = BOOKMARK_ANS(Right(sDaimonNo, 1) - 1)
                            End If
                            objApp.Selection.GoTo(-1, , , sBookmark)
                        Catch ex As Exception
                        End Try
                    End If
                End If

                objApp.Visible = True  '表示
                objApp.Activate()
                ' Only this reference is dropped; Word stays open for the user.
                objApp = Nothing
            Else
                CreateObjectTaro(objApp)
                objApp.Documents.Open(sFilePath, , , , , , , 3)
                If bJumpAns = True AndAlso 2010 > nYear Then
                    If 2004 <= nYear Then
                        objApp.TaroLibrary.JumpBookmark("【解答】")
                    Else
                        Dim sBookmark As String = ""
                        Try
                            If MY_SUBJECT_CODE = "J" Then
                                sBookmark = BOOKMARK_JANS(Right(sDaimonNo, 1) - 1)
                            Else
                                sBookmark = BOOKMARK_ANS(Right(sDaimonNo, 1) - 1)
                            End If
                            objApp.TaroLibrary.JumpBookmark(sBookmark)
                        Catch ex As Exception
                        End Try
                    End If
                End If
                objApp.Visible = True
                objApp.Activate()
            End If

設定と終:
            OpenWpFile_A = True

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description,
                            "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Function
End Class
