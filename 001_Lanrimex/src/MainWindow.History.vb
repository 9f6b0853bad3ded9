' Builds and uses a work-history tree from the TestLogIndex table: each day holds sets, and each
' set holds questions. ViewHistory loads every row through GetHistoryAll and nests tree items
' tagged "0", "1" and "2" by level. CopyToWelFromHistory switches on that Tag to decide how much
' of the tree to walk. It rebuilds each question's HISTORY by handing item headers to
' GetHistoryFromNode, which splits the pipe-joined header that ViewHistory wrote, so the field
' order in both places must stay the same. DeleteHistoryNode and RenameHistoryNode change rows
' that match the first ten characters of Date plus optional set or question filters.
Option Explicit On
Imports System.Data
Imports System.Data.OleDb
Imports System.Windows
Imports System.Windows.Input
Imports C1.WPF

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "進捗ページ（履歴）"
    ''' <summary>
    ''' 作業履歴の表示
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ViewHistory()
        Dim sErrMsg As String = ""
        ' Filled ByRef by GetHistoryAll; it stays Nothing only if that call fails, and the method
        ' exits before using it in that case.
        Dim allHistory() As HISTORY = Nothing '履歴全件取得
        Dim sNodeText As String = "" '現在の行の項目内容（履歴日付またはTestID）
        Dim sLastDay As String = "" '直前の履歴日付項目内容
        Dim sLastTestID As String = "" '直前のTestID

        Dim objHis1 As C1TreeViewItem = Nothing '履歴日付項目
        Dim objHis2 As C1TreeViewItem = Nothing 'セット名項目
        Dim objHis3 As C1TreeViewItem = Nothing '大問項目

        Try

            ' GetHistoryAll returns "" on success; otherwise it returns the error number as text
            ' and puts the description in sErrMsg, and both are shown before leaving.
            Dim sRet As String = GetHistoryAll(allHistory, sErrMsg)
            If sRet <> "" Then
                MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & sRet & vbCrLf & sErrMsg, "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            End If

            ' Zero rows reach here as a zero-length array, because GetHistoryAll does ReDim (0 To
            ' -1), so Length is 0 rather than the array being Nothing.
            If 0 < allHistory.Length Then
                '全削除
                tvHistory.Items.Clear()
            Else
                '履歴無し
                tvHistory.Items.Clear()
                ' The placeholder is a plain string, not a C1TreeViewItem, so it carries no Tag
                ' and no children.
                tvHistory.Items.Add("履歴")
                Exit Sub
            End If

            sNodeText = ""
            sLastDay = ""
            sLastTestID = ""

            ' Tree building depends on the ORDER BY in GetHistoryAll. Rows arrive grouped by day,
            ' then by TestID, so a new day node starts whenever the day text changes, and a new
            ' set node starts whenever TestID changes within that day.
            For intCnt As Integer = LBound(allHistory) To UBound(allHistory)

                ''履歴日付項目
                sNodeText = Mid$(allHistory(intCnt).dtDate.ToString("yyyy/MM/dd"), 1, 10)
                ' Cutting the formatted date to ten characters keeps only the day, so two rows
                ' from the same day at different times fall under one day node.
                If sNodeText <> sLastDay Then
                    objHis1 = New C1TreeViewItem()
                    ' Tag "0" marks the day level; CopyToWelFromHistory reads it to walk every set
                    ' and question below.
                    objHis1.Tag = "0"
                    objHis1.Header = sNodeText
                    tvHistory.Items.Add(objHis1)
                    sLastDay = sNodeText
                    sLastTestID = ""
                End If

                'セット名項目
                sNodeText = allHistory(intCnt).nTestID.ToString
                ' sLastTestID is reset when a new day starts, so the same TestID under a new day
                ' still gets its own set node.
                If sNodeText <> sLastTestID Then
                    objHis2 = New C1TreeViewItem()
                    ' Tag "1" marks the set level.
                    objHis2.Tag = "1"
                    ' A blank SetName falls back to the TestID as the header, and that header is
                    ' what CopyToWelFromHistory later reads back as the set name.
                    If Trim$(allHistory(intCnt).sSetName) = "" Then
                        objHis2.Header = sNodeText
                    Else
                        objHis2.Header = Trim$(allHistory(intCnt).sSetName)
                    End If
                    objHis1.Items.Add(objHis2)
                    sLastTestID = sNodeText
                End If

                '問題項目
                objHis3 = New C1TreeViewItem()
                ' Tag "2" marks a single question.
                objHis3.Tag = "2"
                ' The seven fields are joined with "|" in the order that GetHistoryFromNode splits
                ' them (index 0 is sDaimonNo), so none of them may contain "|" or the split fields
                ' will no longer line up.
                objHis3.Header = allHistory(intCnt).sDaimonNo & "|" & allHistory(intCnt).sNendoCode & "|" & allHistory(intCnt).sKousyuName & "|" & allHistory(intCnt).sPrefName & "|" & allHistory(intCnt).sDaigakumei & "|" & allHistory(intCnt).sGakubuGakka & "|" & allHistory(intCnt).sNitteiHoushiki
                ' objHis1 and objHis2 are always set here, because the first row always differs
                ' from the empty sLastDay and from sLastTestID, which is reset to "".
                objHis2.Items.Add(objHis3)

            Next
        Catch ex As Exception
            ' VB's Err object mirrors the caught exception, so its number and description are what
            ' get shown.
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' 作業履歴の取得
    ''' </summary>
    ''' <param name="typHistory">（Out）全ての履歴</param>
    ''' <returns>エラー時にエラー番号を返す</returns>
    ''' <remarks></remarks>
    Private Function GetHistoryAll(ByRef typHistory() As HISTORY, ByRef sErrMsg As String) As String
        ' Holds the error number as text; the Finally block returns it, so "" means success.
        Dim sErr As String = ""
        Try
            sErrMsg = ""

            ' The connection is never opened here; OleDbDataAdapter.Fill opens a closed connection
            ' itself and closes it again afterwards.
            Using objConn As New OleDbConnection With {.ConnectionString = CreateDBConnStr()}
                ' Date DESC puts the newest day first in the tree; the TestID and TestKey order
                ' inside it is what ViewHistory relies on to group sets.
                Dim szSql As String = "SELECT * FROM TestLogIndex ORDER BY Date DESC, TestID, TestKey"
                Using objDA As New OleDbDataAdapter(szSql, objConn)
                    Dim objDS As New DataSet()
                    objDA.Fill(objDS)
                    Dim dtHistory As DataTable = objDS.Tables(0)

                    ' The array is sized to the row count, so zero rows give the bounds 0 To -1,
                    ' which is an empty array.
                    ReDim typHistory(0 To dtHistory.Rows.Count - 1)

                    For iLopCnt As Integer = 0 To dtHistory.Rows.Count - 1
                        ' Apart from CommonNo and SetName, these conversions get no DBNull guard,
                        ' so a NULL in any of them throws and ends in the Catch with the array
                        ' only partly filled.
                        typHistory(iLopCnt).nTestKey = CInt(dtHistory.Rows(iLopCnt)("TestKey"))
                        typHistory(iLopCnt).nTestID = CInt(dtHistory.Rows(iLopCnt)("TestID"))
                        typHistory(iLopCnt).dtDate = CDate(dtHistory.Rows(iLopCnt)("Date"))
                        typHistory(iLopCnt).sFileNo = CStr(dtHistory.Rows(iLopCnt)("FileNo"))
                        typHistory(iLopCnt).sNendoCode = CStr(dtHistory.Rows(iLopCnt)("NendoCode"))
                        typHistory(iLopCnt).sDaigakumei = CStr(dtHistory.Rows(iLopCnt)("Daigakumei"))
                        typHistory(iLopCnt).sNitteiHoushiki = CStr(dtHistory.Rows(iLopCnt)("NitteiHoushiki"))
                        typHistory(iLopCnt).sGakubuGakka = CStr(dtHistory.Rows(iLopCnt)("GakubuGakka"))
                        typHistory(iLopCnt).nMondaiNo = CInt(dtHistory.Rows(iLopCnt)("MondaiNo"))
                        typHistory(iLopCnt).sFindItems = CStr(dtHistory.Rows(iLopCnt)("FindItems"))
                        typHistory(iLopCnt).sDaimonNo = CStr(dtHistory.Rows(iLopCnt)("DaimonNo"))
                        typHistory(iLopCnt).sKousyuName = CStr(dtHistory.Rows(iLopCnt)("KousyuName"))
                        typHistory(iLopCnt).sPrefName = CStr(dtHistory.Rows(iLopCnt)("PrefName"))
                        ' Appending "" turns a DBNull into an empty string in VB, so a missing
                        ' CommonNo or SetName reads as "".
                        typHistory(iLopCnt).sCommonNo = CStr(dtHistory.Rows(iLopCnt)("CommonNo") & "")
                        typHistory(iLopCnt).sSetName = CStr(dtHistory.Rows(iLopCnt)("SetName") & "")

                    Next
                    dtHistory = Nothing
                End Using
                objConn.Close()
            End Using
        Catch ex As Exception
            ' Err.Number is an Integer and is stored in a String, so the caller receives the
            ' number as text.
            sErrMsg = Err.Description
            sErr = Err.Number
        Finally
            ' Assigning the result in Finally returns "" or the error number on every path,
            ' including after an exception.
            GetHistoryAll = sErr
        End Try
    End Function

    ''' <summary>
    ''' 作業履歴の削除
    ''' </summary>
    ''' <param name="nodeDate">[in]日時</param>
    ''' <param name="sSetName">[in]セット名称</param>
    ''' <returns>エラー時「値」を False時「""」を返す</returns>
    ''' <remarks></remarks>
    Private Function DeleteHistoryNode(ByVal nodeDate As String, Optional ByVal sSetName As String = "", Optional ByVal sDaimonNo As String = "") As String
        ' Stays "" unless the delete throws; an error is also shown to the user here before the
        ' number is returned.
        Dim sErr As String = ""
        Dim sSql As String
        Try
            ' LEFT(Date,10) compares the stored date as text, so nodeDate must be in the same
            ' ten-character form for any row to match.
            sSql = "DELETE FROM TestLogIndex WHERE LEFT(Date,10) = ?"
            ' The optional arguments narrow the scope: the date alone deletes a whole day, adding
            ' a set name deletes one set, and adding DaimonNo narrows it to one question.
            If sSetName <> "" Then
                sSql = sSql & " AND SetName = ?"
            End If
            If sDaimonNo <> "" Then
                sSql = sSql & " AND DaimonNo = ?"
            End If
            Using objConn As New OleDbConnection With {.ConnectionString = CreateDBConnStr()}
                objConn.Open()
                Using objOcd1 As New OleDbCommand(sSql, objConn)
                    ' OleDb binds "?" placeholders by position, not by name, so the parameters are
                    ' added in the same order in which the clauses were appended above.
                    objOcd1.Parameters.AddWithValue("@Date", nodeDate)
                    If sSetName <> "" Then
                        objOcd1.Parameters.AddWithValue("@SetName", sSetName)
                    End If
                    If sDaimonNo <> "" Then
                        objOcd1.Parameters.AddWithValue("@DaimonNo", sDaimonNo)
                    End If
                    ' The affected-row count is ignored, so a filter that matches nothing still
                    ' returns "".
                    objOcd1.ExecuteNonQuery()
                End Using
                objConn.Close()
            End Using
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
            ' The error number comes back as text; the caller gets "" when there is no error.
            sErr = Err.Number
        Finally
            DeleteHistoryNode = sErr
        End Try
    End Function

    ''' <summary>
    ''' 作業履歴のセット名称を上書き
    ''' </summary>
    ''' <param name="nodeDate">[in]作業した日付</param>
    ''' <param name="beforeItem">[in]変更前のセット名称</param>
    ''' <param name="afterItem">[in]変更後のセット名称</param>
    ''' <returns>エラー時に 「Err.Number」</returns>
    ''' <remarks></remarks>
    Private Function RenameHistoryNode(ByVal nodeDate As String, ByVal beforeItem As String, ByVal afterItem As String) As String
        Dim sErr As String = ""
        Dim sSQL As String
        Try
            ' Every row of that day that carries the old set name gets the new one; the
            ' placeholders are, in order, the new name, the date and the old name.
            sSQL = "UPDATE TestLogIndex SET SetName = ? WHERE LEFT(Date,10) = ? AND SetName = ?"
            Using objConn As New OleDbConnection With {.ConnectionString = CreateDBConnStr()}
                objConn.Open()
                Using objOcd As New OleDbCommand(sSQL, objConn)
                    ' Added in placeholder order, because OleDb ignores the parameter names.
                    objOcd.Parameters.AddWithValue("@AfterSetName", afterItem)
                    objOcd.Parameters.AddWithValue("@Date", nodeDate)
                    objOcd.Parameters.AddWithValue("@BeforeSetName", beforeItem)
                    ' No match is not an error, so renaming a set that has no rows that day still
                    ' returns "".
                    objOcd.ExecuteNonQuery()
                End Using
                objConn.Close()
            End Using
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
            ' On failure the number is returned as text after the message is shown; success
            ' returns "".
            sErr = Err.Number
        Finally
            RenameHistoryNode = sErr
        End Try
    End Function

    ''' <summary>
    ''' 作業履歴からビューアにコピー
    ''' </summary>
    ''' <param name="bItemOnly">False:選択した項目配下すべて</param>
    Private Sub CopyToWelFromHistory(Optional ByVal bItemOnly As Boolean = False)
        ' One flag is shared by the "not set up" and "duplicate" notices, so after either one is
        ' shown, both stay silent for the rest of this call.
        Dim bDataChk As Boolean = False
        Dim sHisDate As String = ""
        Dim sHisSet As String = ""
        Dim sHisDai As String = ""
        Dim sRet As String = ""
        Dim typHis As HISTORY = Nothing

        Try
            ' The wait cursor is cleared in Finally, which also covers the Exit Sub paths below.
            Me.Cursor = Cursors.Wait : DoEvents()

            ' Rows are added to a copy of the grid's table, and the grid is rebound only at the
            ' end, so an early exit leaves the grid unchanged.
            Dim dtBook As DataTable = CType(fgWel.ItemsSource, DataView).Table.Copy()

            ' The Tag set in ViewHistory picks the level; with nothing selected, SelectedItem is
            ' Nothing, which raises error 91, and that error is silenced in the Catch.
            Select Case tvHistory.SelectedItem.Tag
                Case "0"
                    '全件追加
                    If Not bItemOnly Then
                        ' Counts every question under the day to pick the duplicate message; for
                        ' example, two sets of three questions give 6, so duplicates get the
                        ' one-time notice instead of "already added".
                        Dim nQuestionCount As Integer = 0
                        For Each obj1 As C1TreeViewItem In tvHistory.SelectedItem.Items
                            For Each obj2 As C1TreeViewItem In obj1.Items
                                nQuestionCount = nQuestionCount + 1
                            Next
                        Next

                        sHisDate = tvHistory.SelectedItem.Header.ToString()
                        For Each objHis1 As C1TreeViewItem In tvHistory.SelectedItem.Items
                            sHisSet = objHis1.Header.ToString()
                            For Each objHis2 As C1TreeViewItem In objHis1.Items
                                sHisDai = objHis2.Header.ToString()

                                ' Only the header fields are known at this point;
                                ' GetHistoryOtherInfo must fill the rest, and a non-empty result
                                ' aborts the whole copy before any rebind.
                                typHis = GetHistoryFromNode(sHisDai, sHisDate, sHisSet)
                                sRet = GetHistoryOtherInfo(typHis)
                                If sRet <> "" Then
                                    Me.Cursor = Nothing
                                    MessageBox.Show(sRet, "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                                    Exit Sub
                                End If
                                ' The year from the question code, minus 2000, indexes both
                                ' settings arrays; for example, a year of 2010 reads index 10. The
                                ' question is skipped when that year has no data directory or is
                                ' flagged.
                                If LanrimexCommonSettings.Instance.dataDir(GetYearFromFileName(typHis.sDaimonNo) - 2000) = "" Or pb_bDataRefNone(GetYearFromFileName(typHis.sDaimonNo) - 2000) Then
                                    If Not bDataChk Then
                                        MessageBox.Show("セットアップされていない年度の問題が含まれています。" & vbCrLf & "該当する問題はトレイに入れることはできません。" & vbCrLf & "セットアップされている年度の問題のみ追加します。", "メッセージ", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                                        bDataChk = True
                                    End If
                                ElseIf 0 < dtBook.Select("問題コード = '" & typHis.sDaimonNo & "'").Length Then
                                    If 1 < nQuestionCount Then
                                        If Not bDataChk Then
                                            MessageBox.Show("重複している問題があります。" & vbCrLf & "重複していない問題のみ追加します。", "メッセージ", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                                            bDataChk = True
                                        End If
                                    Else
                                        MessageBox.Show("すでに追加されています。", "メッセージ", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                                    End If
                                Else
                                    ' The new row is ticked and left unmarked as new; the
                                    ' remaining columns are copied from the completed HISTORY.
                                    Dim dr As DataRow = dtBook.NewRow()
                                    'チェックマーク以降
                                    dr("チェック") = True
                                    dr("新着") = ""
                                    dr("編集") = typHis.sHenshu
                                    dr("解答") = typHis.sKaitou
                                    dr("年度") = typHis.sNendoCode
                                    dr("校種") = typHis.sKousyuName
                                    dr("県名") = typHis.sPrefName
                                    dr("大学") = typHis.sDaigakumei
                                    dr("学部学科") = typHis.sGakubuGakka
                                    dr("日程") = typHis.sNitteiHoushiki
                                    dr("大問") = typHis.nDaimonID
                                    dr("分類１") = typHis.sBunrui(0)
                                    dr("分類２") = typHis.sBunrui(1)
                                    dr("分類３") = typHis.sBunrui(2)
                                    dr("分類４") = typHis.sBunrui(3)
                                    dr("分類５") = typHis.sBunrui(4)
                                    dr("分類６") = typHis.sBunrui(5)
                                    dr("分類７") = typHis.sBunrui(6)
                                    dr("分類８") = typHis.sBunrui(7)
                                    dr("難易度") = typHis.sNannido
                                    dr("解答方式") = typHis.sHoshiki
                                    dr("メモ") = typHis.sMemo
                                    dr("問題コード") = typHis.sDaimonNo
                                    dr("非_CommonNo") = typHis.sCommonNo
                                    dr("非_NyushiInfo") = typHis.sNyushiInfo
                                    dr("非_FileID") = typHis.sFileID
                                    dr("非_検索条件") = typHis.sFindItems
                                    dtBook.Rows.Add(dr)
                                End If
                            Next
                        Next

                        ' The rebind happens once after the loop; InitializeWelGrid then reapplies
                        ' the user's saved column order.
                        fgWel.ItemsSource = dtBook.AsDataView
                        Call InitializeWelGrid(LanrimexUserSettings.Instance.columnsOrderWel)
                    End If
                Case "1"
                    '選択されているセット分追加
                    If Not bItemOnly Then
                        ' At the set level, the date comes from the parent day item.
                        sHisDate = tvHistory.SelectedItem.ParentItem.Header.ToString()
                        sHisSet = tvHistory.SelectedItem.Header.ToString()

                        For Each objHis2 As C1TreeViewItem In tvHistory.SelectedItem.Items
                            sHisDai = objHis2.Header.ToString()

                            typHis = GetHistoryFromNode(sHisDai, sHisDate, sHisSet)
                            sRet = GetHistoryOtherInfo(typHis)
                            If sRet <> "" Then
                                Me.Cursor = Nothing
                                MessageBox.Show(sRet, "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                                Exit Sub
                            End If
                            If LanrimexCommonSettings.Instance.dataDir(GetYearFromFileName(typHis.sDaimonNo) - 2000) = "" Or pb_bDataRefNone(GetYearFromFileName(typHis.sDaimonNo) - 2000) Then
                                If Not bDataChk Then
                                    MessageBox.Show("セットアップされていない年度の問題が含まれています。" & vbCrLf & "該当する問題はトレイに入れることはできません。" & vbCrLf & "セットアップされている年度の問題のみ追加します。", "メッセージ", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                                    bDataChk = True
                                End If
                            ElseIf 0 < dtBook.Select("問題コード = '" & typHis.sDaimonNo & "'").Length Then
                                ' Here the duplicate message depends only on how many questions
                                ' this one set holds.
                                If 1 < tvHistory.SelectedItem.Items.Count Then
                                    If Not bDataChk Then
                                        MessageBox.Show("重複している問題があります。" & vbCrLf & "重複していない問題のみ追加します。", "メッセージ", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                                        bDataChk = True
                                    End If
                                Else
                                    MessageBox.Show("すでに追加されています。", "メッセージ", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                                End If
                            Else
                                Dim dr As DataRow = dtBook.NewRow()
                                'チェックマーク以降
                                dr("チェック") = True
                                dr("新着") = ""
                                dr("編集") = typHis.sHenshu
                                dr("解答") = typHis.sKaitou
                                dr("年度") = typHis.sNendoCode
                                dr("校種") = typHis.sKousyuName
                                dr("県名") = typHis.sPrefName
                                dr("大学") = typHis.sDaigakumei
                                dr("学部学科") = typHis.sGakubuGakka
                                dr("日程") = typHis.sNitteiHoushiki
                                dr("大問") = typHis.nDaimonID
                                dr("分類１") = typHis.sBunrui(0)
                                dr("分類２") = typHis.sBunrui(1)
                                dr("分類３") = typHis.sBunrui(2)
                                dr("分類４") = typHis.sBunrui(3)
                                dr("分類５") = typHis.sBunrui(4)
                                dr("分類６") = typHis.sBunrui(5)
                                dr("分類７") = typHis.sBunrui(6)
                                dr("分類８") = typHis.sBunrui(7)
                                dr("難易度") = typHis.sNannido
                                dr("解答方式") = typHis.sHoshiki
                                dr("メモ") = typHis.sMemo
                                dr("問題コード") = typHis.sDaimonNo
                                dr("非_CommonNo") = typHis.sCommonNo
                                dr("非_NyushiInfo") = typHis.sNyushiInfo
                                dr("非_FileID") = typHis.sFileID
                                dr("非_検索条件") = typHis.sFindItems
                                dtBook.Rows.Add(dr)
                            End If
                        Next
                        fgWel.ItemsSource = dtBook.AsDataView
                        Call InitializeWelGrid(LanrimexUserSettings.Instance.columnsOrderWel)
                    End If
                Case "2"
                    ' At the question level, the day is the grandparent item and the set is the
                    ' parent item.
                    sHisDate = tvHistory.SelectedItem.ParentItem.ParentItem.Header.ToString()
                    sHisSet = tvHistory.SelectedItem.ParentItem.Header.ToString()
                    sHisDai = tvHistory.SelectedItem.Header.ToString()

                    typHis = GetHistoryFromNode(sHisDai, sHisDate, sHisSet)
                    sRet = GetHistoryOtherInfo(typHis)
                    If sRet <> "" Then
                        Me.Cursor = Nothing
                        MessageBox.Show(sRet, "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                        Exit Sub
                    End If
                    ' A single question shows the notice directly, because there is no later item
                    ' to suppress it for.
                    If LanrimexCommonSettings.Instance.dataDir(GetYearFromFileName(typHis.sDaimonNo) - 2000) = "" Or pb_bDataRefNone(GetYearFromFileName(typHis.sDaimonNo) - 2000) Then
                        MessageBox.Show("セットアップされていない年度の問題が含まれています。" & vbCrLf & "該当する問題はトレイに入れることはできません。" & vbCrLf & "セットアップされている年度の問題のみ追加します。", "メッセージ", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                    ElseIf 0 < dtBook.Select("問題コード = '" & typHis.sDaimonNo & "'").Length Then
                        MessageBox.Show("すでに追加されています。", "メッセージ", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                    Else
                        Dim dr As DataRow = dtBook.NewRow()
                        'チェックマーク以降
                        dr("チェック") = True
                        dr("新着") = ""
                        dr("編集") = typHis.sHenshu
                        dr("解答") = typHis.sKaitou
                        dr("年度") = typHis.sNendoCode
                        dr("校種") = typHis.sKousyuName
                        dr("県名") = typHis.sPrefName
                        dr("大学") = typHis.sDaigakumei
                        dr("学部学科") = typHis.sGakubuGakka
                        dr("日程") = typHis.sNitteiHoushiki
                        dr("大問") = typHis.nDaimonID
                        dr("分類１") = typHis.sBunrui(0)
                        dr("分類２") = typHis.sBunrui(1)
                        dr("分類３") = typHis.sBunrui(2)
                        dr("分類４") = typHis.sBunrui(3)
                        dr("分類５") = typHis.sBunrui(4)
                        dr("分類６") = typHis.sBunrui(5)
                        dr("分類７") = typHis.sBunrui(6)
                        dr("分類８") = typHis.sBunrui(7)
                        dr("難易度") = typHis.sNannido
                        dr("解答方式") = typHis.sHoshiki
                        dr("メモ") = typHis.sMemo
                        dr("問題コード") = typHis.sDaimonNo
                        dr("非_CommonNo") = typHis.sCommonNo
                        dr("非_NyushiInfo") = typHis.sNyushiInfo
                        dr("非_FileID") = typHis.sFileID
                        dr("非_検索条件") = typHis.sFindItems
                        dtBook.Rows.Add(dr)

                        ' The grid is rebound only when a row was actually added.
                        fgWel.ItemsSource = dtBook.AsDataView
                        Call InitializeWelGrid(LanrimexUserSettings.Instance.columnsOrderWel)
                    End If
            End Select
        Catch ex As Exception
            ' Error 91 is what an empty selection produces, so no dialog is shown for it.
            If Err.Number <> 91 Then '91=オブジェクト変数またはWithブロック変数が設定されていません。
                Me.Cursor = Nothing
                MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
            End If
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' 作業履歴に記録されているノードから配列に設定
    ''' </summary>
    ''' <param name="sNode">[in]問題情報（sDaimonNo|sNendoCode|sKousyuName|sPrefName|sDaigakumei|sGakubuGakka|sNitteiHoushiki）</param>
    ''' <param name="sDate">[in]作業した日付</param>
    ''' <param name="sSetName">[in]セット名称</param>
    ''' <returns>配列</returns>
    ''' <remarks></remarks>
    Private Function GetHistoryFromNode(ByVal sNode As String, ByVal sDate As String, ByVal sSetName As String) As HISTORY
        ' Fields that are not parsed from the header keep their defaults until GetHistoryOtherInfo
        ' fills them.
        Dim typRet As New HISTORY
        Try
            ' A header with fewer than seven parts makes an index throw; the fields filled before
            ' that point are kept and returned after the message.
            Dim sWork() As String = sNode.Split("|"c)
            typRet.sDaimonNo = sWork(0)
            typRet.sNendoCode = sWork(1)
            typRet.sKousyuName = sWork(2)
            typRet.sPrefName = sWork(3)
            typRet.sDaigakumei = sWork(4)
            typRet.sGakubuGakka = sWork(5)
            typRet.sNitteiHoushiki = sWork(6)
            ' The ten-character day header parses to that day at midnight, since the time was
            ' dropped when the tree was built.
            typRet.dtDate = CDate(sDate)
            typRet.sSetName = sSetName
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            ' Returned from Finally, so the caller always gets a HISTORY, even a partly filled one
            ' after an error.
            GetHistoryFromNode = typRet
        End Try
    End Function

#End Region

End Class
