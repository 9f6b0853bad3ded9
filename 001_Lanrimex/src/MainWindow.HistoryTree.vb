' Handles the history tree on the main window: dragging a node out as a copy, a right-click menu
' that copies, deletes or renames nodes, and import and export of the history as a comma-separated
' text file. Drag state lives in shared fields: the press point in pv_pointDropDownInitial, which
' is cleared on release, and the dragged item in pv_objDragDropData. Renaming swaps a node header
' for a TextBox and keeps the old header in pv_sBeforeEditNode; the edit finishes through
' AfterEditNode from either the key handler or the focus handler. Deleting and renaming change the
' stored history first and the tree second. Import gives each line new keys from GetMaxTestRenban
' and GetMaxTestID, and export writes the column layout that GetHistoryData reads back.
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports C1.WPF
Imports Microsoft.WindowsAPICodePack.Dialogs
Imports Lanrimex.Ole.Edit
Imports Microsoft.WindowsAPICodePack

Partial Public Class MainWindow
    Inherits System.Windows.Window

    '■■■ドラッグアンドドロップ関係の処理■■■

    'ドロップ可能な場所か確認
    Private Sub tvHistory_PreviewMouseMove(sender As Object, e As MouseEventArgs) Handles tvHistory.PreviewMouseMove
        Try
            ' A drag starts only while the left button is down and a press point is recorded, and
            ' QueryContinueDrag clears that point on release, so moving without pressing never
            ' starts one. Because Or does not short-circuit, every condition is evaluated.
            If sender Is Nothing Or pv_pointDropDownInitial = Nothing Or e.LeftButton = MouseButtonState.Released Then Exit Sub

            Dim pointMove = PointToScreen(e.GetPosition(Me))

            Dim diff = pv_pointDropDownInitial - pointMove
            ' Movement of less than 10 units from the press point is ignored, so a plain click
            ' does not start a drag. For example, an offset of (6, 8) has length 10 and starts
            ' one, while (3, 4) has length 5 and does not.
            If diff.Length < 10 Then Exit Sub

            'Dragするアイテムがあるか調べる
            Dim objTV As C1TreeView = TryCast(sender, C1TreeView)
            ' AllowDrop stays on only for the drag; QueryContinueDrag turns it back off when the
            ' button is released.
            objTV.AllowDrop = True

            Dim tvTemp As C1TreeView = TryCast(sender, C1TreeView)
            ' The node under the pointer is selected first, so the SelectedItem captured below is
            ' the node being dragged and not an earlier selection. A node with an empty header is
            ' left unselected.
            If tvTemp.GetNode(e.GetPosition(Me)).Header.ToString = "" Then
            Else
                tvTemp.GetNode(e.GetPosition(Me)).IsSelected = True
            End If
            tvTemp = Nothing

            'ドラッグ＆ドロップのデータと開始名セット
            pv_sDragDropSource = STR_DDHISTORY
            ' The drag payload is only the control's name, so the item itself travels through
            ' pv_objDragDropData, tagged with STR_DDHISTORY as its source. DoDragDrop does not
            ' return until the drag ends.
            pv_objDragDropData = objTV.SelectedItem
            DragDrop.DoDragDrop(sender, objTV.Name, DragDropEffects.Copy)

            objTV = Nothing
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
    Private Sub tvHistory_QueryContinueDrag(sender As Object, e As QueryContinueDragEventArgs) Handles tvHistory.QueryContinueDrag
        Try
            ' Releasing the left button drops the item and resets the press point, so moving
            ' again does not restart the drag.
            If (e.KeyStates And DragDropKeyStates.LeftMouseButton) = 0 Then
                e.Action = DragAction.Drop
                pv_pointDropDownInitial = Nothing
                Dim objTV As C1TreeView = TryCast(sender, C1TreeView)
                ' Dropping also turns AllowDrop off again, undoing what PreviewMouseMove turned
                ' on.
                objTV.AllowDrop = False
            End If
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
    '■■■ドラッグアンドドロップ関係の処理■■■

    '■■■右クリックメニュー関係の処理■■■
    Private Sub tvHistory_PreviewMouseRightButtonDown(sender As Object, e As MouseButtonEventArgs) Handles tvHistory.PreviewMouseRightButtonDown
        Try
            If (sender Is Nothing) Or (e.OriginalSource Is Nothing) Then Exit Sub

            Dim tv As C1TreeView = TryCast(sender, C1TreeView)
            If tv.SelectedItem IsNot Nothing Then
                ' A String header is a node in its normal state, so the right-click moves the
                ' selection to the node under the pointer. Any other header, such as the rename
                ' TextBox, keeps the selection and only refocuses that node. When nothing is
                ' selected yet, the right-click selects nothing.
                If DirectCast(tv.SelectedItem, C1.WPF.C1TreeViewItem).Header.GetType Is Type.GetType("System.String") Then
                    If tv.GetNode(e.GetPosition(Me)).Header.ToString = "" Then
                    Else
                        tv.GetNode(e.GetPosition(Me)).IsSelected = True
                    End If
                Else
                    CType(tv.SelectedItem, C1.WPF.C1TreeViewItem).Focus()
                End If
            End If

            tv = Nothing
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
    Private Sub tvHistory_ContextMenuOpening(sender As Object, e As ContextMenuEventArgs) Handles tvHistory.ContextMenuOpening
        If tvHistory.SelectedItem Is Nothing Then
            ContextMenuHistory_IntoWel.IsEnabled = False
            ContextMenuHistory_Delete.IsEnabled = False
            ContextMenuHistory_Rename.IsEnabled = False
        Else
            ContextMenuHistory_IntoWel.IsEnabled = True
            ContextMenuHistory_Delete.IsEnabled = True

            ' Only nodes tagged "1" can be renamed, which is the problem-code level in DeleteNode.
            ' AfterEditNode relies on this and passes the parent's header, the date, as the key.
            ContextMenuHistory_Rename.IsEnabled = (CType(tvHistory.SelectedItem, FrameworkElement).Tag = "1")
        End If
    End Sub
    Private Sub ContextMenuHistory_IntoWel_Click(sender As Object, e As RoutedEventArgs) Handles ContextMenuHistory_IntoWel.Click
        '履歴ウエルへコピー
        CopyToWelFromHistory(False)
    End Sub
    Private Sub ContextMenuHistory_Delete_Click(sender As Object, e As RoutedEventArgs) Handles ContextMenuHistory_Delete.Click
        Try
            ' Choosing Cancel leaves both the stored history and the tree unchanged.
            If MessageBoxResult.Cancel = MessageBox.Show("指定した履歴を削除してよろしいですか？", "確認", MessageBoxButton.OKCancel, MessageBoxImage.Question) Then
                Exit Sub
            End If

            DeleteNode()
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
    Private Sub ContextMenuHistory_Rename_Click(sender As Object, e As RoutedEventArgs) Handles ContextMenuHistory_Rename.Click
        Try
            Dim tv As C1TreeView = tvHistory

            '編集開始ノードを記録
            pv_sBeforeEditNode = DirectCast(tv.SelectedItem, C1TreeViewItem).Header

            'TextBoxオブジェクトを作って、Headerにセット
            Dim tb As New TextBox
            ' New names are limited to 128 characters. The node stays in edit mode until
            ' AfterEditNode writes a plain value back into the header.
            tb.MaxLength = 128
            tb.Text = DirectCast(tv.SelectedItem, C1TreeViewItem).Header.ToString
            DirectCast(tv.SelectedItem, C1TreeViewItem).Header = tb

            'まだ編集中に戻っていないような気がする
            DoEvents()
            ' Either handler ends the edit. Each removes both handlers before calling
            ' AfterEditNode, so only the first one to fire takes effect.
            AddHandler tb.KeyUp, New KeyEventHandler(AddressOf nodeItem_KeyUp)
            AddHandler tb.LostFocus, New RoutedEventHandler(AddressOf nodeItem_LostFocus)

            Dim tbv As TextBox = DirectCast(DirectCast(tv.SelectedItem, C1TreeViewItem).Header, TextBox)
            tbv.Focus()
            ' The caret goes to the end with nothing selected, so typing appends to the existing
            ' name.
            tbv.Select(tbv.Text.Length, 0)

            tv = Nothing
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
    Private Sub nodeItem_KeyUp(sender As Object, e As RoutedEventArgs)
        Try
            '編集中（Enteror Escでキャンセル）
            Select Case DirectCast(e, KeyEventArgs).Key
                ' Tab and Enter commit the new name. Escape also ends the edit, but it passes
                ' bCanceled as True and the typed text is discarded.
                Case Key.Tab, Key.Enter, Key.Return, Key.Escape
                    ' The handlers are removed before AfterEditNode swaps the TextBox out of the
                    ' header, so a focus loss during that swap cannot run AfterEditNode a second
                    ' time.
                    RemoveHandler DirectCast(sender, TextBox).KeyUp, New KeyEventHandler(AddressOf nodeItem_KeyUp)
                    RemoveHandler DirectCast(sender, TextBox).LostFocus, New RoutedEventHandler(AddressOf nodeItem_LostFocus)
                    AfterEditNode(DirectCast(e, KeyEventArgs).Key = Key.Escape)
            End Select
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
    ''' <summary>
    ''' When focus leaves the TextBox, the new name is committed, just as with Enter.
    ''' </summary>
    Private Sub nodeItem_LostFocus(sender As Object, e As RoutedEventArgs)

        Try
            '解除
            RemoveHandler DirectCast(sender, TextBox).KeyUp, New KeyEventHandler(AddressOf nodeItem_KeyUp)
            RemoveHandler DirectCast(sender, TextBox).LostFocus, New RoutedEventHandler(AddressOf nodeItem_LostFocus)

            AfterEditNode()
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub DeleteNode()
        Try
            Dim tv As C1TreeView = tvHistory
            ' The Tag gives the node's level: "0" is a date at the top, "1" a problem code under a
            ' date, and "2" a school type under a problem code. DeleteHistoryNode receives the
            ' headers along that path, with empty strings for the levels below the selected node.
            Dim sType As String = DirectCast(tv.SelectedItem, FrameworkElement).Tag

            Dim tnItem As C1TreeViewItem = Nothing
            Dim oParentItem As C1TreeViewItem = Nothing

            Select Case sType
                Case "0"    '日付
                    '履歴情報から削除
                    DeleteHistoryNode(DirectCast(tv.SelectedItem, C1TreeViewItem).Header.ToString, "", "")
                    '画面から削除
                    tv.Items.Remove(tv.SelectedItem)

                Case "1"    '問題コード
                    '履歴情報から削除
                    tnItem = DirectCast(tv.SelectedItem, C1TreeViewItem).ParentItem
                    ' tnItem keeps the date node, so it can be removed if it has no children left.
                    DeleteHistoryNode(DirectCast(DirectCast(tv.SelectedItem, C1TreeViewItem).ParentItem, C1TreeViewItem).Header.ToString, DirectCast(tv.SelectedItem, C1TreeViewItem).Header.ToString, "")
                    '画面から削除
                    DirectCast(tv.SelectedItem, C1TreeViewItem).ParentCollection.Remove(tv.SelectedItem)

                Case "2"    '学校種
                    '履歴情報から削除
                    tnItem = DirectCast(tv.SelectedItem, C1TreeViewItem).ParentItem.ParentItem
                    oParentItem = DirectCast(tv.SelectedItem, C1TreeViewItem).ParentItem
                    ' For a school-type node only the first seven characters of its header are
                    ' passed as the key, so the header needs at least seven characters. A shorter
                    ' one makes Substring raise before DeleteHistoryNode is called, and the error
                    ' box appears with nothing removed.
                    DeleteHistoryNode(DirectCast(DirectCast(tv.SelectedItem, C1TreeViewItem).ParentItem.ParentItem, C1TreeViewItem).Header.ToString, DirectCast(DirectCast(tv.SelectedItem, C1TreeViewItem).ParentItem, C1TreeViewItem).Header.ToString, DirectCast(tv.SelectedItem, C1TreeViewItem).Header.ToString.Substring(0, 7))
                    '画面から削除
                    DirectCast(tv.SelectedItem, C1TreeViewItem).ParentCollection.Remove(tv.SelectedItem)
            End Select

            '削除する項目を持つノードが空になってしまった場合には、親ノードも削除
            If oParentItem IsNot Nothing AndAlso oParentItem.Items.Count <= 0 Then
                oParentItem.ParentCollection.Remove(oParentItem)
            End If
            If tnItem IsNot Nothing AndAlso tnItem.Items.Count <= 0 Then
                tnItem.ParentCollection.Remove(tnItem)
            End If

            ' An empty tree gets its placeholder string item back.
            If tv.Items.Count <= 0 Then
                tv.Items.Add("履歴")
            End If

            tv = Nothing
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
    Private Sub AfterEditNode(Optional bCanceled As Boolean = False)
        Try
            Dim tv As C1TreeView = tvHistory

            ' The text is read before the header is restored, because the next line discards the
            ' TextBox. Spaces at either end are trimmed.
            Dim sNewValue As String = DirectCast(DirectCast(tv.SelectedItem, C1TreeViewItem).Header, TextBox).Text.Trim
            '編集モードを終了 -> これを計算しないと、後続の文字列処理で落ちてしまう｡
            DirectCast(tv.SelectedItem, C1TreeViewItem).Header = Nothing
            DirectCast(tv.SelectedItem, C1TreeViewItem).Header = pv_sBeforeEditNode
            ' On cancel the old header is already back in place, so nothing else changes.
            If bCanceled Then Exit Sub

            '名前が重複しないか確認
            For Each targetNode As C1TreeViewItem In DirectCast(tv.SelectedItem, C1TreeViewItem).ParentCollection
                If targetNode.Header.GetType Is Type.GetType("System.String") Then
                    If targetNode.Header.trim = sNewValue Then
                        MessageBox.Show("同日、同名の名前がすでに登録されています。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                        Exit Sub
                    End If
                End If
            Next

            ' The stored history is renamed first, keyed by the parent (date) header and the old
            ' name. The tree header changes only when RenameHistoryNode returns an empty string,
            ' so the old name stays if that call fails.
            If RenameHistoryNode(DirectCast(DirectCast(tv.SelectedItem, C1TreeViewItem).ParentItem, C1TreeViewItem).Header, pv_sBeforeEditNode, sNewValue) = "" Then
                'ノード名称を変更
                DirectCast(tv.SelectedItem, C1TreeViewItem).Header = sNewValue
            End If

            tv = Nothing
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string on success, or otherwise an error message. Finally resets the wait
    ''' cursor on every path.
    ''' </summary>
    Private Function InportHistory(sFilePath As String) As String
        Dim sBuffer As String = ""
        Dim sErrXML As String = ""
        Dim sRet As String = ""

        Dim nMax1 As Integer = 0
        Dim nMax2 As Integer = 0
        Dim nOldTestID As Integer = -1

        Try
            Me.Cursor = Cursors.Wait
            DoEvents()

            ' Exit Try jumps to Finally, which returns this message.
            If IO.File.Exists(sFilePath) = False Then
                sErrXML = "指定されたファイルが存在しません。"
                Exit Try
            End If

            Dim oData As HISTORY
            Using oReader = New IO.StreamReader(sFilePath, System.Text.Encoding.Default)
                sBuffer = oReader.ReadLine()
                ' The header line only chooses the layout. More than ten commas selects the longer
                ' layout, parsed as 2004, and ten or fewer selects the eleven-column 2003 layout;
                ' for example, a header with 15 commas gives 2004.
                Dim nLayoutYear As Integer = CInt(IIf(10 < (sBuffer.Length - sBuffer.Replace(",", "").Length), 2004, 2003))

                Do While True
                    sBuffer = oReader.readline()
                    If sBuffer Is Nothing Then Exit Do

                    oData = GetHistoryData(sBuffer, nLayoutYear)
                    ' A line is imported only when the fifth character of its FileNo matches
                    ' MY_SUBJECT_CODE. With subject V, lines marked K, L or S are accepted too.
                    ' And binds tighter than Or, so each V test is paired with its own letter.
                    If MY_SUBJECT_CODE = oData.sFileNo.Substring(4, 1) Or _
                        MY_SUBJECT_CODE = "V" And oData.sFileNo.Substring(4, 1) = "K" Or _
                        MY_SUBJECT_CODE = "V" And oData.sFileNo.Substring(4, 1) = "L" Or _
                        MY_SUBJECT_CODE = "V" And oData.sFileNo.Substring(4, 1) = "S" Then
                        ' Every imported line gets a new key one above the current largest key,
                        ' and that largest key is read again for each line.
                        sRet = GetMaxTestRenban(nMax1, sErrXML)
                        If sRet <> "" Then
                            sErrXML = sRet
                            Exit Do
                        End If
                        oData.nTestKey = nMax1 + 1

                        ' nOldTestID holds the file's original ID, saved before the ID is
                        ' overwritten below. Consecutive lines with the same original ID share one
                        ' new ID: with file IDs 5, 5, 7 and a maximum of 20, the first two lines
                        ' both get 21, and the third reads the maximum again and gets one above
                        ' it.
                        If nOldTestID <> oData.nTestID Then
                            sRet = GetMaxTestID(nMax2, sErrXML)
                            If sRet <> "" Then
                                sErrXML = sRet
                                Exit Do
                            End If
                            nOldTestID = oData.nTestID
                        End If
                        oData.nTestID = nMax2 + 1

                        ' A non-empty result stops the import, and the lines after it are not
                        ' read.
                        sRet = AddTestLogIndex(oData, sErrXML)
                        If sRet <> "" Then
                            Exit Do
                        End If
                    Else
                        ' A line for another subject is skipped without stopping the import.
                        ' Reading goes on, and this message is returned unless later code replaces
                        ' it.
                        sErrXML = "科目が異なる履歴データです。"
                    End If
                Loop
                oReader.close()
            End Using
        Catch ex As Exception
            ' Any exception, from parsing or from the counter calls, ends the import and becomes a
            ' number:description message. Lines already passed to AddTestLogIndex are not undone
            ' here.
            sErrXML = Err.Number & ":" & Err.Description
        Finally
            Me.Cursor = Nothing

            InportHistory = sErrXML
        End Try
    End Function
    ''' <summary>
    ''' Parses one line by moving nStart along it. Numeric fields run to the next comma. Quoted
    ''' fields run from the opening quote at nStart to the next quote, so a quoted value may contain
    ''' commas but not quotes.
    ''' </summary>
    Private Function GetHistoryData(sBuffer As String, nYear As Integer) As HISTORY
        Dim oRet As New HISTORY
        Dim nStart As Integer = 0
        Dim nEnd As Integer = 0

        Try
            '履歴キー
            nEnd = sBuffer.IndexOf(",", nStart)
            oRet.nTestKey = CInt(sBuffer.Substring(nStart, nEnd - nStart))
            nStart = nEnd + 1
            '履歴ID
            nEnd = sBuffer.IndexOf(",", nStart)
            oRet.nTestID = CInt(sBuffer.Substring(nStart, nEnd - nStart))
            nStart = nEnd + 1
            '作成日時
            nEnd = sBuffer.IndexOf(",", nStart)
            ' CDate reads the date by the current culture's rules.
            oRet.dtDate = CDate(sBuffer.Substring(nStart, nEnd - nStart))
            nStart = nEnd + 1
            'FileNo
            nEnd = sBuffer.IndexOf("""", nStart + 1)
            ' Worked trace: with the opening quote at position q and the value ABC12, the closing
            ' quote is at q+6. The value is Substring(q+1, 5), nEnd moves onto the comma at q+7,
            ' and the next field starts at q+8.
            oRet.sFileNo = sBuffer.Substring(nStart + 1, nEnd - nStart - 1)
            nEnd += 1
            nStart = nEnd + 1
            '年度
            nEnd = sBuffer.IndexOf("""", nStart + 1)
            oRet.sNendoCode = sBuffer.Substring(nStart + 1, nEnd - nStart - 1)
            nEnd += 1
            nStart = nEnd + 1
            '大学
            nEnd = sBuffer.IndexOf("""", nStart + 1)
            oRet.sDaigakumei = sBuffer.Substring(nStart + 1, nEnd - nStart - 1)
            nEnd += 1
            nStart = nEnd + 1
            '入試方式
            nEnd = sBuffer.IndexOf("""", nStart + 1)
            oRet.sNitteiHoushiki = sBuffer.Substring(nStart + 1, nEnd - nStart - 1)
            nEnd += 1
            nStart = nEnd + 1
            '学部学科
            nEnd = sBuffer.IndexOf("""", nStart + 1)
            oRet.sGakubuGakka = sBuffer.Substring(nStart + 1, nEnd - nStart - 1)
            nEnd += 1
            nStart = nEnd + 1
            '問
            nEnd = sBuffer.IndexOf(",", nStart)
            oRet.nMondaiNo = CInt(sBuffer.Substring(nStart, nEnd - nStart))
            nStart = nEnd + 1
            '検索条件
            nEnd = sBuffer.IndexOf("""", nStart + 1)
            oRet.sFindItems = sBuffer.Substring(nStart + 1, nEnd - nStart - 1)
            nEnd += 1
            nStart = nEnd + 1
            'メモ
            nEnd = sBuffer.IndexOf("""", nStart + 1)
            oRet.sMemo = sBuffer.Substring(nStart + 1, nEnd - nStart - 1)
            nEnd += 1
            nStart = nEnd + 1

            ' The 2004 layout has five more quoted columns after the memo.
            If 2003 < nYear Then
                'DaimonNo
                nEnd = sBuffer.IndexOf("""", nStart + 1)
                oRet.sDaimonNo = sBuffer.Substring(nStart + 1, nEnd - nStart - 1)
                nEnd += 1
                nStart = nEnd + 1
                '校種
                nEnd = sBuffer.IndexOf("""", nStart + 1)
                oRet.sKousyuName = sBuffer.Substring(nStart + 1, nEnd - nStart - 1)
                nEnd += 1
                nStart = nEnd + 1
                '県
                nEnd = sBuffer.IndexOf("""", nStart + 1)
                oRet.sPrefName = sBuffer.Substring(nStart + 1, nEnd - nStart - 1)
                nEnd += 1
                nStart = nEnd + 1
                '共通問題情報
                nEnd = sBuffer.IndexOf("""", nStart + 1)
                oRet.sCommonNo = sBuffer.Substring(nStart + 1, nEnd - nStart - 1)
                nEnd += 1
                nStart = nEnd + 1
                '問題作成時名称
                Try
                    ' On a line that ends after the common-number column, this lookup raises. The
                    ' inner handler then takes that last value as the set name and leaves the
                    ' common number empty.
                    nEnd = sBuffer.IndexOf("""", nStart + 1)
                    oRet.sSetName = sBuffer.Substring(nStart + 1, nEnd - nStart - 1)
                    nEnd += 1
                    nStart = nEnd + 1
                Catch ex As Exception
                    oRet.sSetName = oRet.sCommonNo
                    oRet.sCommonNo = ""
                End Try
            Else
                ' Older lines have none of these columns, so the values are derived. The DaimonNo
                ' is the first six FileNo characters plus the problem number in hexadecimal, so
                ' problem 12 appends "C". The name fields get a single space, and the set name is
                ' the test ID as read from the file, before InportHistory renumbers it.
                oRet.sDaimonNo = oRet.sFileNo.Substring(0, 6) & Hex(oRet.nMondaiNo)
                oRet.sKousyuName = " "
                oRet.sPrefName = " "
                oRet.sCommonNo = ""
                oRet.sSetName = oRet.nTestID.ToString
            End If
        Catch ex As Exception
            ' On a parse error the message box is shown, and Finally still returns the partly
            ' filled record, so InportHistory carries on with it.
            Me.Cursor = Nothing
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            GetHistoryData = oRet
        End Try
    End Function
    ''' <summary>
    ''' Writes the HEADER_HISTORY line and then every stored record in the 2004 layout that
    ''' GetHistoryData reads. Returns an empty string on success, or an error message.
    ''' </summary>
    Private Function ExportHistory(sFilePath As String) As String
        Dim sErrXML As String = ""
        Dim aryHistory() As HISTORY = Nothing
        Dim sLine As String = ""

        Try
            Me.Cursor = Cursors.Wait
            DoEvents()

            Dim sRet As String = GetHistoryAll(aryHistory, sErrXML)
            If sRet <> "" Then
                sErrXML = sRet & ":" & sErrXML
                Exit Try
            End If

            ' The old file is deleted first because OpenWrite does not truncate; otherwise a
            ' shorter export would leave old bytes at the end.
            If IO.File.Exists(sFilePath) Then IO.File.Delete(sFilePath)

            Using fs As IO.FileStream = IO.File.OpenWrite(sFilePath)
                ' Encoding.Default matches the encoding that InportHistory reads with.
                Using sw As New IO.StreamWriter(fs, System.Text.Encoding.Default)
                    ' The file is new and empty, so seeking to the end leaves the position at
                    ' zero.
                    sw.BaseStream.Seek(0, IO.SeekOrigin.End)
                    sw.WriteLine(HEADER_HISTORY)

                    For n As Integer = LBound(aryHistory) To UBound(aryHistory)
                        With aryHistory(n)
                            ' The memo column is always written as a single space, so memos are
                            ' not exported. Values go between quotes as they are, and
                            ' GetHistoryData reads each one up to the next quote. The date uses
                            ' the fixed pattern yyyy/MM/dd HH:mm:ss, where the slash is the
                            ' culture's date separator.
                            sLine = .nTestKey.ToString & "," & .nTestID.ToString & "," & .dtDate.ToString("yyyy/MM/dd HH:mm:ss") & _
                                ",""" & .sFileNo & """,""" & .sNendoCode & """,""" & .sDaigakumei & """,""" & .sNitteiHoushiki & _
                                """,""" & .sGakubuGakka & """," & .nMondaiNo.ToString & ",""" & .sFindItems & ""","" "",""" & _
                                .sDaimonNo & """,""" & .sKousyuName & """,""" & .sPrefName & """,""" & .sCommonNo & """,""" & .sSetName & """"
                            sw.WriteLine(sLine)
                        End With
                    Next
                    sw.Flush()
                    sw.Close()
                End Using
                fs.Close()
            End Using
        Catch ex As Exception
            sErrXML = Err.Number & ":" & Err.Description
        Finally
            Me.Cursor = Nothing

            ExportHistory = sErrXML
        End Try
    End Function


End Class
