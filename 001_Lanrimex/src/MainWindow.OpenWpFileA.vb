' Opens stored question documents in the word processor chosen by the initDocApp user setting,
' driving it through late-bound automation objects. Each method first turns a question number into
' a file number with GetFileNo. It then builds the path from the year's data directory, an
' application folder, the file number's first four characters and a .DOC or .JTD extension.
' OpenWpFile_A opens one file and can jump to its answer, OpenWpFile_A2004 calls it once in
' check-only mode before opening, and OpenWpFile_C joins a run of question files into one new
' document through the clipboard.
Imports System.Windows

Partial Public Class MainWindow
    Inherits Window

    'パス名あり
    Private Function OpenWpFile_A(sDaimonNo As String, nYear As Integer, bExistCheck As Boolean,
                                  Optional bJumpAns As Boolean = False) As Boolean

        Dim nDaimonID As Integer, sFileNo As String = ""

        Dim sFilePath As String, sResult As String
        Dim sDocApp As String = "", sDocExt As String = ""
        Dim objApp As Object = Nothing

        ' The result stays False unless control reaches the 設定と終 label, so every early Exit
        ' Function and the Catch report failure to the caller.
        OpenWpFile_A = False
        Try

            '製品番号からファイル番号とページ数を取得
            sResult = GetFileNo(sDaimonNo, sFileNo, nDaimonID)
            ' A non-empty result from GetFileNo is an error message; it is shown as is and the
            ' method returns False.
            If sResult <> "" Then
                MessageBox.Show(sResult, "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Function
            End If

            ' Only a WORD setting, in any letter case, selects Word; every other value falls to
            ' the Ichitaro branch.
            If LanrimexUserSettings.Instance.initDocApp.ToUpper = "WORD" Then
                sDocApp = "Word" : sDocExt = ".DOC"
            Else
                sDocApp = "Ichitaro" : sDocExt = ".JTD"
            End If

            'ファイルパスを設定
            sFilePath = System.IO.Path.Combine(LanrimexCommonSettings.Instance.dataDir(nYear - 2000), sDocApp, sFileNo.Substring(0, 4), sFileNo & IIf(2010 <= nYear And bJumpAns = True, "a", "") & sDocExt)

            'ファイルがない場合
            If System.IO.File.Exists(sFilePath) = False Then
                'ファイル存在チェックのみでない場合
                If bExistCheck = False Then
                    ' The path shown uses dataDir at index nYear - 2000 (12 for 2012); from 2010
                    ' on, a jump to the answer appends "a" to the file number, so it names the
                    ' separate answer file rather than the question file.
                    MessageBox.Show("指定されたファイルが存在しません。" & vbCrLf & "ファイル名：" & sFilePath, "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                End If
                ' With bExistCheck set the method returns False without a message, which lets
                ' OpenWpFile_A2004 probe quietly for a common question's file.
                Exit Function
            End If

            'ファイル存在チェックのみの場合
            If bExistCheck = True Then
                ' Check-only mode skips opening the document and returns True through the label.
                GoTo 設定と終
            End If
            '文書を開く
            If LanrimexUserSettings.Instance.initDocApp.ToUpper = "WORD" Then
                ' The application stays hidden while the document loads and the cursor is
                ' positioned, and is shown only at the end.
                If CreateObjectWord(objApp) Then
                    objApp.Visible = False
                End If
                objApp.Documents.Open(sFilePath, , True) 'Openのみ指摘されるため、ReadOnlyを廃止して対応

                ' From version 15 on, reading layout is switched off so the document opens in the
                ' editing view.
                If 15 <= objApp.Version Then
                    objApp.ActiveWindow.View.ReadingLayout = False
                End If

                ' From 2010 the answer lives in its own "a" file, so bookmark jumps happen only
                ' for earlier years: 2004 to 2009 use one fixed answer bookmark, older years a
                ' bookmark per question.
                If bJumpAns = True AndAlso 2010 > nYear Then 'Wordで解答にジャンプする場合
                    If 2004 <= nYear Then
                        objApp.Selection.GoTo(wdGoToBookmark, , , "【解答】")
                    Else
                        Dim sBookmark As String = ""
                        Try
                            If MY_SUBJECT_CODE = "J" Then
                                ' The last character of the question number picks the table entry,
                                ' so a number ending in "3" gives index 2; if that character is
                                ' not a digit or the index is out of range, the exception is
                                ' caught and no jump is made.
                                sBookmark = BOOKMARK_JANS(Right(sDaimonNo, 1) - 1)
                            Else
                                sBookmark = BOOKMARK_ANS(Right(sDaimonNo, 1) - 1)
                            End If
                            objApp.Selection.GoTo(wdGoToBookmark, , , sBookmark)
                        Catch ex As Exception
                        End Try
                    End If
                End If

                objApp.Visible = True  '表示
                objApp.Activate()
                ' Clearing the variable drops only this method's reference to the automation
                ' object; the application stays open for the user.
                objApp = Nothing
            Else
                CreateObjectTaro(objApp)
                ' This branch follows the same steps as the Word one, jumping with
                ' TaroLibrary.JumpBookmark instead of a selection GoTo.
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
            ' Any automation or file error ends here; the message shows this method's name with
            ' the Err number and description, and the function returns False.
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description,
                            "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Function

    ''' <summary>
    ''' Opens a single question from 2004 on. A question that shares a common question
    ''' (非_CommonNo) opens the common question's file when that file is there, as the test
    ''' wizard's GetFilePath picks it; otherwise its own file.
    ''' </summary>
    Private Function OpenWpFile_A2004(sDaimonNo As String, nYear As Integer, bJumpAns As Boolean, sCommonNo As String) As Boolean
        Dim sFileNo As String = "", nDaimonID As Integer
        ' The first OpenWpFile_A call only checks for the common question's file, using the year
        ' taken from its file number and showing no message; the second call opens it.
        If sCommonNo <> "" AndAlso GetFileNo(sCommonNo, sFileNo, nDaimonID) = "" AndAlso OpenWpFile_A(sCommonNo, GetYearFromFileName(sFileNo), True, bJumpAns) Then
            Return OpenWpFile_A(sCommonNo, GetYearFromFileName(sFileNo), False, bJumpAns)
        End If
        ' Reached when there is no common question, its number is not found, or its file is
        ' missing.
        Return OpenWpFile_A(sDaimonNo, nYear, False, bJumpAns)
    End Function

    ''' <summary>
    ''' Opens a whole question (全問) from 2004 on as a new document from the blank B5 template:
    ''' sInfo as its heading, then the file of each of its questions in order. From 2004 on
    ''' GetFileNo names one file per question, its first six characters and the question ID
    ''' (1-9, then A, B, ...); the files of IDs 1, 2, ... are taken while they exist. With
    ''' bExistCheck set it only checks that the first file exists.
    ''' </summary>
    Private Function OpenWpFile_C(sDaimonNo As String, nYear As Integer, sInfo As String, bExistCheck As Boolean) As Boolean
        Dim sFileNo As String = "", nDaimonID As Integer, sResult As String
        Dim sDocApp As String, sDocExt As String, sTemplate As String, sDir As String
        Dim lstFiles As New List(Of String)
        Dim objApp As Object = Nothing

        OpenWpFile_C = False
        Try
            sResult = GetFileNo(sDaimonNo, sFileNo, nDaimonID)
            If sResult <> "" Then
                MessageBox.Show(sResult, "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Function
            End If

            If LanrimexUserSettings.Instance.initDocApp.ToUpper = "WORD" Then
                ' The template name is TMPL_PREVWP followed by the extension for the chosen
                ' application.
                sDocApp = "Word" : sDocExt = ".DOC" : sTemplate = TMPL_PREVWP & "dot"
            Else
                sDocApp = "Ichitaro" : sDocExt = ".JTD" : sTemplate = TMPL_PREVWP & "jtt"
            End If

            sDir = System.IO.Path.Combine(LanrimexCommonSettings.Instance.dataDir(nYear - 2000), sDocApp, sFileNo.Substring(0, 4))
            ' IDs stop at 35, so the last possible name ends in Z: nID 10 gives A and nID 35 gives
            ' Asc("A") + 25.
            For nID As Integer = 1 To 35
                Dim sFile As String = System.IO.Path.Combine(sDir, sFileNo.Substring(0, 6) & IIf(nID < 10, CStr(nID), Chr(Asc("A") + (nID - 10))) & sDocExt)
                If System.IO.File.Exists(sFile) = False Then Exit For
                lstFiles.Add(sFile)
            Next

            ' The message names the file for ID 1, the first one looked for.
            If lstFiles.Count = 0 Then
                If bExistCheck = False Then
                    MessageBox.Show("指定されたファイルが存在しません。" & vbCrLf & "ファイル名：" & System.IO.Path.Combine(sDir, sFileNo.Substring(0, 6) & "1" & sDocExt), "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                End If
                Exit Function
            End If
            ' Check-only mode returns before the template is looked for, so it succeeds even when
            ' the template is absent.
            If bExistCheck = True Then Return True

            sTemplate = System.IO.Path.Combine(LanrimexCommonSettings.Instance.initTempDir, sDocApp, sTemplate)
            If System.IO.File.Exists(sTemplate) = False Then
                MessageBox.Show("指定されたファイルが存在しません。" & vbCrLf & "ファイル名：" & sTemplate, "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Function
            End If

            ' Each question file is copied whole and closed, which makes the new document active
            ' again for the paste, in the same steps as OpenWpFile_B.
            If sDocApp = "Word" Then
                If CreateObjectWord(objApp) Then
                    objApp.Visible = False
                End If
                ' Documents.Add creates a new unsaved document based on the template, and the
                ' heading text sInfo goes in before any question.
                objApp.Documents.Add(sTemplate)
                If 15 <= objApp.Version Then
                    objApp.ActiveWindow.View.ReadingLayout = False
                End If
                objApp.Selection.InsertAfter(sInfo)
                For Each sFile As String In lstFiles
                    objApp.Documents.Open(sFile, , True)
                    ' The whole story of the just-opened question file is selected from its start
                    ' position to its end position.
                    objApp.Selection.HomeKey(wdStory)
                    Dim nStart As Integer = objApp.Selection.Start
                    objApp.Selection.EndKey(wdStory)
                    objApp.Selection.SetRange(nStart, objApp.Selection.Start)
                    objApp.Selection.Copy()
                    ' Closing the question window makes the new document active again, so the
                    ' following selection calls act on it.
                    objApp.ActiveWindow.Close()
                    objApp.Selection.EndKey(wdStory)
                    ' Collapse(0) collapses to the end of the selection, so the line break and
                    ' paste append after the existing text rather than replacing it.
                    objApp.Selection.Collapse(0)
                    objApp.Selection.InsertAfter(vbCrLf)
                    objApp.Selection.Paste()
                Next
                ' The cursor returns to the top of the joined document before the application is
                ' shown.
                objApp.Selection.HomeKey(wdStory)
                objApp.Visible = True
                objApp.Activate()
                objApp = Nothing
            Else
                CreateObjectTaro(objApp)
                With objApp
                    .Visible = False
                    ' This branch opens the template file itself rather than creating a new
                    ' document from it.
                    .Documents.Open(sTemplate)
                    .TaroLibrary.Insert(sInfo, 0)
                    .TaroLibrary.Delete()
                    For Each sFile As String In lstFiles
                        .Documents.Open(sFile, , , , , , , 3)
                        .TaroLibrary.JumpStart()
                        .TaroLibrary.RangeMode = 2
                        .TaroLibrary.RangeStart()
                        .TaroLibrary.JumpEnd()
                        .TaroLibrary.RangeEnd()
                        .TaroLibrary.Clip()
                        ' A failure while closing the question document is ignored, so the paste
                        ' into the template document still runs.
                        Try
                            .TaroLibrary.Quit()
                        Catch ex As Exception
                        End Try
                        .TaroLibrary.JumpEnd()
                        .TaroLibrary.Paste()
                    Next
                    .TaroLibrary.JumpStart()
                    .Visible = True
                End With
            End If
            ' After the loop the clipboard still holds the last question's content, so it is
            ' cleared once joining is done.
            Clipboard.Clear()
            OpenWpFile_C = True

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description,
                            "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Function
End Class
