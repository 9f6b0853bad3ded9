' Builds a working document for one question by copying that question's area and then its answer
' area out of a per-year source file into a new document made from a blank template. Word or
' Ichitaro is used, as the user setting chooses. OpenWpFile_B first resolves the template path and
' the source path. Unless only an existence check is asked for, it then drives the chosen
' application through COM twice: open the source, select between two bookmarks, copy, close, and
' paste at the end of the new document. The clipboard carries each area, so every copy must be
' pasted before the next copy is made.
Imports System.IO
Imports System.Reflection
Imports System.Windows

Partial Public Class MainWindow
    Inherits Window

#Region "wpファイルを開く"

    ''' <summary>
    ''' Returns True when the source file exists and, unless bExistCheck is set, when both areas
    ''' were pasted and the application shown; it returns False after any reported error. With
    ''' bExistCheck True no application is started and a missing source file shows no message, so
    ''' the call works as a quiet existence test. sInfo is typed into the new document before
    ''' anything is pasted. bJumpAns decides whether the cursor ends on the answer bookmark or at
    ''' the top.
    ''' </summary>
    Private Function OpenWpFile_B(ByVal sDaimonNo As String,
                              ByVal nYear As Integer,
                              ByVal nDaimonID As Integer,
                              ByVal sInfo As String,
                              ByVal bExistCheck As Boolean,
                              ByVal bJumpAns As Boolean) As Boolean

        Dim ret As Boolean = False
        Dim sDaimonFileName As String = ""
        Dim sFromWp As String
        Dim sApp As String = ""
        Dim sExt As String = ""
        Dim sFromTemplate As String
        Dim nStart As Integer
        Dim nEnd As Integer
        Dim appOffice As Object = Nothing
        Dim sErrMsg As String

        Dim oTemplateDoc As Object

        ret = False
        Try

            ' The setting is compared in upper case, so any casing of "word" selects Word and
            ' every other value selects Ichitaro. The same test is repeated later to choose the
            ' automation branch and the cleanup in the handler.
            If LanrimexUserSettings.Instance.initDocApp.ToUpper = "WORD" Then
                sApp = "Word"
                sExt = ".DOC"
                sFromTemplate = Path.Combine(LanrimexCommonSettings.Instance.initTempDir, sApp, "B5縦-無地.dot")
            Else
                sApp = "Ichitaro"
                sExt = ".JTD"
                sFromTemplate = Path.Combine(LanrimexCommonSettings.Instance.initTempDir, sApp, "B5縦-無地.jtt")
            End If

            ' A missing template ends the call with False before the source path is computed.
            If Not File.Exists(sFromTemplate) Then
                MessageBox.Show("指定されたファイルが存在しません。" & vbCrLf & "ファイル名：" & sFromTemplate, "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Function
            End If

            ' GetFileNo fills sDaimonFileName through its ByRef argument; a non-empty return
            ' string is an error text and is shown as it is.
            sErrMsg = mdlCommon2.GetFileNo(sDaimonNo, sDaimonFileName, nDaimonID)
            If sErrMsg <> "" Then
                MessageBox.Show(sErrMsg, "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Function
            End If

            '問題ファイルのPath
            sFromWp = Path.Combine(LanrimexCommonSettings.Instance.dataDir(nYear - 2000), sApp, sDaimonFileName.Substring(0, 4), sDaimonFileName & sExt)

            ' The source path is dataDir indexed by year minus 2000, then the application folder,
            ' then a folder named by the first four characters of the file name. For nYear 2015,
            ' Word and a file name ABCD0123, that is dataDir(15)\Word\ABCD\ABCD0123.DOC.
            If Not File.Exists(sFromWp) Then
                If Not bExistCheck Then
                    MessageBox.Show("指定されたファイルが存在しません。" & vbCrLf & "ファイル名：" & sFromWp, "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                End If

            Else

                If Not bExistCheck Then

                    If LanrimexUserSettings.Instance.initDocApp.ToUpper = "WORD" Then
                        '******************Wordを起動
                        If mdlCommon2.CreateObjectWord(appOffice) Then
                            ' CreateObjectWord hands back the application through its ByRef
                            ' argument; it is kept hidden while the copying runs.
                            appOffice.Visible = False
                        End If

                        ' oTemplateDoc holds the same Word application object, not a document, so
                        ' its Selection and ActiveWindow refer to whichever document was added,
                        ' opened or closed last.
                        oTemplateDoc = appOffice
                        oTemplateDoc.Documents.Add(sFromTemplate)

                        ' 赤枠（大問の枠）消える現象対応
                        If 15 <= oTemplateDoc.Version Then
                            ' Checked after every Add and Open, because each of these opens a new
                            ' window with its own view setting.
                            oTemplateDoc.ActiveWindow.View.ReadingLayout = False
                        End If

                        ' sInfo goes in before any paste, so it stays at the top and both pasted
                        ' areas follow it.
                        oTemplateDoc.Selection.InsertAfter(sInfo) '大問

                        '問題ファイル⇔プレートテンプレート間のコピー
                        oTemplateDoc.Documents.Open(sFromWp)

                        ' 赤枠（大問の枠）消える現象対応
                        If 15 <= oTemplateDoc.Version Then
                            oTemplateDoc.ActiveWindow.View.ReadingLayout = False
                        End If

                        '問題エリアをコピー
                        Try
                            ' Bookmark nDaimonID-1 starts this question and
                            ' bookmark nDaimonID starts the next one, so the copied range runs
                            ' from one to the other.
                            oTemplateDoc.Selection.Goto(wdGoToBookmark, , , mdlCommon.BOOKMARK_DOC(nDaimonID - 1))
                        Catch ex As Exception
                            ' The active window here is the source document. Closing it and
                            ' quitting a still hidden Word leaves no instance behind before the
                            ' function returns False.
                            oTemplateDoc.ActiveWindow.Close()
                            If Not appOffice.Visible Then appOffice.Quit(0)
                            appOffice = Nothing
                            MessageBox.Show("ブックマークが見つかりません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                            Exit Function
                        End Try

                        '貼り付け先を設定
                        nStart = oTemplateDoc.Selection.Start

                        '解答エリアをコピー
                        Try
                            ' The end of the question area is the start of the next question's
                            ' bookmark. When that bookmark is missing, the first answer bookmark
                            ' is used instead, and a further Goto with fixed arguments moves the
                            ' selection before nEnd is read.
                            oTemplateDoc.Selection.Goto(wdGoToBookmark, , , mdlCommon.BOOKMARK_DOC(nDaimonID))
                        Catch ex As Exception
                            oTemplateDoc.Selection.Goto(wdGoToBookmark, , , mdlCommon.BOOKMARK_ANS(0))
                            oTemplateDoc.Selection.Goto(3, 3, 1)

                        End Try

                        '貼り付け先を設定
                        nEnd = oTemplateDoc.Selection.Start

                        'コピーエリアの設定
                        oTemplateDoc.Selection.SetRange(nStart, nEnd)
                        oTemplateDoc.Selection.Copy()
                        ' Closing the source window must come after Copy and before the paste.
                        ' Selection then falls back to the template document, and the paste lands
                        ' there rather than in the source.
                        oTemplateDoc.ActiveWindow.Close()

                        '以降で貼り付け
                        oTemplateDoc.Selection.EndKey(wdStory)
                        ' The selection goes to the end of the story, is collapsed and gets a line
                        ' break, so each pasted area starts on its own line after the existing
                        ' text.
                        oTemplateDoc.Selection.Collapse(0)
                        oTemplateDoc.Selection.InsertAfter(vbCrLf)
                        oTemplateDoc.Selection.Paste()
                        oTemplateDoc.Selection.Goto(3)

                        '問題ファイル⇔プレートテンプレート間のコピー
                        oTemplateDoc.Documents.Open(sFromWp)

                        ' 赤枠（大問の枠）消える現象対応
                        If 15 <= oTemplateDoc.Version Then
                            oTemplateDoc.ActiveWindow.View.ReadingLayout = False
                        End If

                        'ブックマークへ移動
                        oTemplateDoc.Selection.Goto(wdGoToBookmark, , , mdlCommon.BOOKMARK_ANS(nDaimonID - 1))

                        '貼り付け先を設定
                        nStart = oTemplateDoc.Selection.Start

                        ' Unlike the question area, the start bookmark of the answer area has no
                        ' handler of its own, so a missing one is reported by the outer handler.
                        ' For the end, the next answer bookmark is tried first, then a bookmark
                        ' named 【解答】, then the end of the document.
                        Try
                            oTemplateDoc.Selection.Goto(wdGoToBookmark, , , mdlCommon.BOOKMARK_ANS(nDaimonID))
                        Catch ex As Exception
                            Try
                                oTemplateDoc.Selection.Goto(wdGoToBookmark, , , "【解答】")
                            Catch
                                oTemplateDoc.Selection.EndKey(wdStory)
                            End Try

                        End Try

                        '貼り付け先を設定
                        nEnd = oTemplateDoc.Selection.Start

                        'コピーエリアの設定
                        oTemplateDoc.Selection.SetRange(nStart, nEnd)
                        oTemplateDoc.Selection.Copy()
                        oTemplateDoc.ActiveWindow.Close()

                        '以降で貼り付け
                        oTemplateDoc.Selection.EndKey(wdStory)
                        oTemplateDoc.Selection.Collapse(0)

                        oTemplateDoc.Selection.InsertAfter(vbCrLf)
                        oTemplateDoc.Selection.Paste()
                        ' Visible is set on the application, so Word is shown only now, after both
                        ' pastes.
                        oTemplateDoc.Visible = True
                        If bJumpAns Then
                            Dim sSerchString As String = ""
                            Try
                                If mdlSubject_E.MY_SUBJECT_CODE = "J" Then
                                    ' The bookmark index is the last character of sDaimonNo,
                                    ' converted implicitly, minus one; a number ending in 3
                                    ' selects index 2. Subject code J uses the BOOKMARK_JANS list
                                    ' instead of BOOKMARK_ANS. A last character that is not a
                                    ' digit, or a missing bookmark, raises an error that lands in
                                    ' the catch below.
                                    sSerchString = mdlCommon.BOOKMARK_JANS(Right(sDaimonNo, 1) - 1)
                                Else
                                    sSerchString = mdlCommon.BOOKMARK_ANS(Right(sDaimonNo, 1) - 1)
                                End If
                                '解答を選択
                                oTemplateDoc.Selection.GoTo(wdGoToBookmark, , , sSerchString)
                                oTemplateDoc.Selection.HomeKey() 'ctrl HOME

                            Catch ex As Exception
                                ' Any failure to reach the answer leaves the cursor at the start
                                ' of the document.
                                oTemplateDoc.Selection.HomeKey(wdStory)
                            End Try
                        Else
                            oTemplateDoc.Selection.HomeKey(wdStory)
                        End If

                        ' The references are dropped after Activate brings Word forward, and the
                        ' application stays open for the user.
                        oTemplateDoc = Nothing
                        appOffice.Activate()
                        appOffice = Nothing

                    Else

                        '******************一太郎を起動
                        mdlCommon2.CreateObjectTaro(appOffice)

                        With appOffice
                            .Visible = False
                            .Documents.Open(sFromTemplate)

                            ' In the Ichitaro branch the template is opened as a document rather
                            ' than added as a new one. sInfo is inserted at its cursor before the
                            ' Delete call that follows.
                            .TaroLibrary.Insert(sInfo, 0) '大問

                            '----------ナンバーリングを消す処理
                            .TaroLibrary.Delete()

                            '問題ファイル⇔プレートテンプレート間のコピー
                            .Documents.Open(sFromWp, , , , , , , 3)

                            '問題エリアをコピー
                            Try
                                .TaroLibrary.JumpBookmark(mdlCommon.BOOKMARK_DOC(nDaimonID - 1))
                            Catch ex As Exception
                                ' As in the Word branch, a missing question bookmark here quits
                                ' the library and returns False.
                                .TaroLibrary.Quit()
                                MessageBox.Show("ブックマークが見つかりません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)

                                Exit Function
                            End Try

                            '範囲指定開始//本領域の設定
                            .TaroLibrary.RangeMode = 2
                            ' Range selection starts at the question bookmark and is closed by
                            ' RangeEnd after the cursor has moved.
                            .TaroLibrary.RangeStart()

                            '解答エリアをコピー
                            Try
                                .TaroLibrary.JumpBookmark(mdlCommon.BOOKMARK_DOC(nDaimonID))
                            Catch ex As Exception
                                .TaroLibrary.JumpBookmark(mdlCommon.BOOKMARK_ANS(0))
                            End Try

                            ' After the jump to the end bookmark, the cursor moves up one line and
                            ' to that line's start, so the range ends at the start of the line
                            ' above the bookmark.
                            .TaroLibrary.CursorUp()
                            .TaroLibrary.StartOfLine(1)

                            '範囲指定終了//下だけの設定
                            .TaroLibrary.RangeEnd()
                            ' Clip copies the selected range. The Quit after it is wrapped so that
                            ' a failure is ignored and the paste still follows.
                            .TaroLibrary.Clip()
                            'Jedit Bug 対応
                            Try
                                .TaroLibrary.Quit() ' 20040316 add
                            Catch ex As Exception
                            End Try
                            '以降で貼り付け
                            .TaroLibrary.JumpEnd()
                            .TaroLibrary.Paste()

                            '-----------------------
                            '問題ファイル⇔プレートテンプレート間のコピー
                            .Documents.Open(sFromWp, , , , , , , 3)

                            'ブックマークへ移動
                            .TaroLibrary.JumpBookmark(mdlCommon.BOOKMARK_ANS(nDaimonID - 1))

                            '範囲指定開始//本領域の設定
                            .TaroLibrary.RangeMode = 2
                            .TaroLibrary.RangeStart()

                            Try
                                ' The fallback order matches the Word branch: next answer
                                ' bookmark, then 【解答】, then the end of the document.
                                .TaroLibrary.JumpBookmark(mdlCommon.BOOKMARK_ANS(nDaimonID))
                            Catch ex As Exception
                                Try
                                    .TaroLibrary.JumpBookmark("【解答】")
                                Catch
                                    .TaroLibrary.JumpEnd()
                                End Try
                            End Try

                            .TaroLibrary.CursorUp()
                            .TaroLibrary.StartOfLine(1)

                            '範囲指定終了//下だけの設定
                            .TaroLibrary.RangeEnd()
                            .TaroLibrary.Clip()
                            Try
                                .TaroLibrary.Quit() ' 20040316 add
                            Catch ex As Exception
                            End Try

                            '以降で貼り付け
                            .TaroLibrary.JumpEnd()
                            ' Before the second paste the cursor goes to the end and down one
                            ' line, and any open range is cancelled, so the answer area is pasted
                            ' after the question area.
                            .TaroLibrary.NextLine()
                            .TaroLibrary.CancelAllRange()
                            .TaroLibrary.Paste()

                            If bJumpAns Then
                                Dim sSerchString As String = ""
                                Try
                                    If mdlSubject_E.MY_SUBJECT_CODE = "J" Then
                                        sSerchString = mdlCommon.BOOKMARK_JANS(Right(sDaimonNo, 1) - 1)
                                    Else
                                        sSerchString = mdlCommon.BOOKMARK_ANS(Right(sDaimonNo, 1) - 1)
                                    End If

                                    ' Here the answer bookmark name is used as a search string,
                                    ' not as a bookmark jump. Any error moves the cursor to the
                                    ' start of the document.
                                    .TaroLibrary.ErrorBreakMode(, , 0)
                                    .TaroLibrary.JumpSearchString(sSerchString, 3, 0)

                                Catch ex As Exception
                                    .TaroLibrary.JumpStart()
                                End Try
                            Else
                                .TaroLibrary.JumpStart()
                            End If

                            .Visible = True
                        End With

                    End If
                    ' Both branches leave copied content on the clipboard, so it is cleared once
                    ' the target document is built.
                    Clipboard.Clear()
                End If
                ' This line is also reached when bExistCheck is set, so an existence check returns
                ' True only when the source file is present.
                ret = True
            End If

        Catch ex As Exception

            ' Only a hidden Word, started here, is quit; a Word the user has open and an Ichitaro
            ' instance are left open.
            If LanrimexUserSettings.Instance.initDocApp.ToUpper = "WORD" Then
                '***************Wordを開放
                If appOffice IsNot Nothing Then
                    Try
                        If Not appOffice.Visible Then appOffice.Quit(0)
                    Catch
                    End Try
                End If
                appOffice = Nothing
            End If
            ' This exact message text is reported as an Ichitaro internal error. Any other
            ' exception shows the method name, Err.Number and Err.Description.
            If ex.Message = "内部エラーが発生しました。" Then
                MessageBox.Show("一太郎の内部エラーが発生しました。", "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
            Else
                MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
            End If
        End Try
        Return ret

    End Function

#End Region

End Class
