' Builds the search conditions for the new course search: a category list, difficulty, answer
' format, the faculty and field combos, and the January, February and March exam buttons. Each
' click handler builds a history label, returns early when IsExistSearchTree already holds ">"
' plus that label, and otherwise calls a search function. Each search function builds a constraint
' with a MakeJoken routine, counts matches with GetRecords(fgResult), advances pb_nSearchTreeIndex
' only when rows were found, and returns the count. The handler treats a nonzero count as success
' and calls AddSearchTree; on zero it calls RollbackSQLHistory. The three nJKNewBunruiList arrays
' are filled by JKNewBunruiList in step with the items of lboxJKNewMondai, and the click handler
' reads them by list index.
Imports System.Data.OleDb
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Wraps a whole label when the NOT checkbox is ticked, and a closing ")" is appended by hand
    ''' each time. For example, items A and B with NOT ticked give "NOT(A + B)".
    ''' </summary>
    Private Const STR_TREENOT As String = "NOT("
    ''' <summary>
    ''' Joins multiple selections in a label; it goes between entries only, never after the last
    ''' one.
    ''' </summary>
    Private Const STR_TREEORSEP As String = " + "

    ''' <summary>
    ''' The three arrays below are parallel, and index i describes item i of lboxJKNewMondai.
    ''' JKNewBunruiList re-dimensions and refills all three together, so they must not be resized
    ''' separately.
    ''' </summary>
    Private nJKNewBunruiListLevel() As Integer              ' 分類リストのレベル
    Private nJKNewBunruiListCode() As Integer               ' 分類リストの分類コード
    Private nJKNewBunruiListName() As String                ' 分類リストの分類名

    ' 【設問内容】ボタンクリック
    Private Sub btnJKNewMondaiNaiyo_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnJKNewMondaiNaiyo.Click
        Dim sBunrui() As String, sCode() As String, sSearchTree As String = "", bNOT As Boolean = chkJKNewMondaiNaiyouNot.IsChecked.Value

        ' With no selection the first loaded row is searched. With an empty list nothing is
        ' searched.
        Select Case lboxJKNewMondai.SelectedItems.Count
            Case 0
                If nJKNewBunruiListName Is Nothing OrElse nJKNewBunruiListName.Length = 0 Then Exit Sub
                ReDim sBunrui(0)
                ReDim sCode(0)
                sBunrui(0) = nJKNewBunruiListName(0)
                sCode(0) = nJKNewBunruiListCode(0)
                ' With NOT ticked and name X, this yields "NOT(X)". The history key always gets a
                ' ">" prefix.
                sSearchTree = IIf(bNOT, STR_TREENOT, "") & sBunrui(0) & IIf(bNOT, ")", "")
                ' A label already in the history is not searched again, so no query runs and
                ' nothing is rolled back.
                If Not IsExistSearchTree(">" & sSearchTree) Then
                    ' The function returns a record count; VB converts any nonzero Integer to
                    ' True, so zero matches take the rollback branch.
                    If JKNewMondaiNaiyou(sCode, bNOT) Then
                        AddSearchTree(">" & sSearchTree)
                    Else
                        RollbackSQLHistory()
                    End If
                End If
            Case 1
                ReDim sBunrui(0)
                ReDim sCode(0)
                ' SelectedIndex can index the arrays directly because the list items were added in
                ' the same order the arrays were filled.
                sBunrui(0) = nJKNewBunruiListName(lboxJKNewMondai.SelectedIndex)
                sCode(0) = nJKNewBunruiListCode(lboxJKNewMondai.SelectedIndex)
                sSearchTree = IIf(bNOT, STR_TREENOT, "") & sBunrui(0) & IIf(bNOT, ")", "")
                If Not IsExistSearchTree(">" & sSearchTree) Then
                    If JKNewMondaiNaiyou(sCode, bNOT) Then
                        AddSearchTree(">" & sSearchTree)
                    Else
                        RollbackSQLHistory()
                    End If
                End If
            Case Else
                ' The arrays are sized to the number of selections, and the loop below fills
                ' exactly that many slots.
                ReDim sBunrui(lboxJKNewMondai.SelectedItems.Count - 1)
                ReDim sCode(lboxJKNewMondai.SelectedItems.Count - 1)
                sSearchTree = ""
                Dim nCount As Integer = 0
                ' Walks Items rather than SelectedItems, so names and codes come out in list order
                ' whatever order they were clicked in.
                For nIndex As Integer = 0 To lboxJKNewMondai.Items.Count - 1
                    If CType(lboxJKNewMondai.Items(nIndex), ListBoxItem).IsSelected Then
                        sBunrui(nCount) = nJKNewBunruiListName(nIndex)
                        sCode(nCount) = nJKNewBunruiListCode(nIndex)
                        ' The separator is added only while nCount is below the last slot. With 3
                        ' selections UBound is 2, so slots 0 and 1 get " + ", giving "A + B + C".
                        sSearchTree &= sBunrui(nCount) & IIf(nCount < UBound(sBunrui), STR_TREEORSEP, "")
                        nCount += 1
                        ' Stops scanning once every selected item has been collected; the
                        ' remaining items cannot be selected.
                        If nCount > UBound(sBunrui) Then Exit For
                    End If
                Next nIndex
                ' NOT applies to the whole OR group, not to each entry.
                sSearchTree = IIf(bNOT, STR_TREENOT, "") & sSearchTree & IIf(bNOT, ")", "")
                If Not IsExistSearchTree(">" & sSearchTree) Then
                    If JKNewMondaiNaiyou(sCode, bNOT) Then
                        AddSearchTree(">" & sSearchTree)
                    Else
                        RollbackSQLHistory()
                    End If
                End If
        End Select
    End Sub

    ' 【分類】リストを検索
    Private Sub JKNewBunruiList(ByVal sBunrui As String)
        ' Reloads lboxJKNewMondai and the three parallel arrays for one leading code character;
        ' the click handler depends on the two staying aligned.
        Dim nRecCnt As Integer = 0                         ' レコード数
        Dim sSQL As String = ""                            ' SQL文
        Try
            Using oleConn As New OleDbConnection
                ' DB接続クラスの初期化
                oleConn.ConnectionString() = CreateDBConnStr()
                ' 分類コードから、分類リストを作成する
                sSQL = "SELECT BunruiName2, Lebel, BunruiCode, BunruiName FROM BunruiIndex WHERE MID(CSTR(BunruiCode), 1, 1) = '" & Replace(sBunrui, "'", "''") & "' ORDER BY BunruiCode"
                Using oleAdapter As New OleDbDataAdapter(sSQL, oleConn)
                    Dim oleDS As New DataSet
                    oleAdapter.Fill(oleDS)
                    nRecCnt = oleDS.Tables(0).Rows.Count
                    ' With zero rows this becomes ReDim (-1), a zero-length array, which is
                    ' exactly what the click handler's Length = 0 guard checks for.
                    ReDim nJKNewBunruiListLevel(nRecCnt - 1)
                    ReDim nJKNewBunruiListCode(nRecCnt - 1)
                    ReDim nJKNewBunruiListName(nRecCnt - 1)
                    ' The list is cleared after the arrays are resized, so both end up empty
                    ' together when no rows come back.
                    lboxJKNewMondai.Items.Clear()
                    If 0 < nRecCnt Then
                        For nIndex As Integer = 0 To nRecCnt - 1
                            Dim colRow As DataRow = oleDS.Tables(0).Rows(nIndex)
                            ' Columns are read by position: 0 is the text shown, 1 the level, 2
                            ' the code, 3 the name used in history labels.
                            nJKNewBunruiListLevel(nIndex) = colRow(1)
                            nJKNewBunruiListCode(nIndex) = colRow(2)
                            nJKNewBunruiListName(nIndex) = colRow(3).ToString
                            Dim lboxItem As New ListBoxItem()
                            lboxItem.Content = colRow(0).ToString
                            ' Levels 5 to 2 each get their own background; any other level,
                            ' including 1, is shown in white.
                            Select Case nJKNewBunruiListLevel(nIndex)
                                Case 5
                                    lboxItem.Background = Brushes.Yellow
                                Case 4
                                    lboxItem.Background = Brushes.SkyBlue
                                Case 3
                                    lboxItem.Background = Brushes.LightGreen
                                Case 2
                                    lboxItem.Background = Brushes.LightGray
                                Case Else
                                    lboxItem.Background = Brushes.White
                            End Select
                            lboxJKNewMondai.Items.Add(lboxItem)
                            colRow = Nothing
                        Next nIndex
                    End If
                End Using
                oleConn.Close()
            End Using
        Catch ex As Exception
            ' The dialog shows the current method name, the Err number and the description; the
            ' exception is not rethrown.
            MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ' 【設問内容】検索（全文）
    Private Function JKNewMondaiNaiyou(ByVal sCode() As String, ByRef bNOT As Boolean) As Integer
        ' Stays 0 unless GetRecords completes, so an early failure returns 0 and the caller rolls
        ' back.
        Dim nRecCnt As Integer = 0

        Try
            ' Focus, the sound and the wait cursor are set up before the constraint is built and
            ' the query is run.
            Me.Focus()
            PlaySoundFile("Click4.wav")
            Me.Cursor = Cursors.Wait
            DoEvents()
            ' 制約式作成
            MakeJokenBunruiNew(sCode, bNOT)
            ' レコード数を求める
            nRecCnt = GetRecords(fgResult)
            ' The count display is updated even when nothing matched.
            ShowRecCount()
            ' データが存在する場合
            If 0 < nRecCnt Then
                ' 検索履歴インデックスをインクリメント
                pb_nSearchTreeIndex += 1
            Else
                ' The cursor is reset before the message box opens, so the dialog is not shown
                ' under a wait cursor.
                Me.Cursor = Nothing
                MessageBox.Show("該当するデータが１件もありません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If
            '   検索履歴表示の色
            SetColorSearchTree(pb_nSearchTreeIndex)
        Catch ex As Exception
            Me.Cursor = Nothing
            MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            ' Assigning the result in Finally returns nRecCnt on every path. If an exception comes
            ' after GetRecords, the count already obtained is still returned.
            JKNewMondaiNaiyou = nRecCnt
            Me.Cursor = Nothing
        End Try
    End Function

    ' 【難易度】ボタンクリック
    Private Sub btnJKNanido_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnJKNanido.Click
        ' Only the codes and the label are built here; the query itself is run by JKNanido.
        Dim nNanidoCode() As Integer = Nothing, sSearchTree As String = "", bNOT As Boolean = chkJKNanidoNot.IsChecked.Value

        Try
            ' 何も選択されていない場合、処理を終了する
            If lboxJKNanido.SelectedItems.Count = 0 Then Exit Sub
            ' One code slot per selected item; the empty case has already returned.
            ReDim nNanidoCode(lboxJKNanido.SelectedItems.Count - 1)
            sSearchTree = ""
            ' Unlike the category handler, this indexes SelectedItems directly, so the label
            ' follows that collection's order.
            For nListIndex As Integer = LBound(nNanidoCode) To UBound(nNanidoCode)
                ' Labels map to codes 4, 3, 2, 1 from "やさしい" down to "難しい". Any other text gets 0.
                Select Case lboxJKNanido.SelectedItems(nListIndex).Content.ToString
                    Case "やさしい"
                        nNanidoCode(nListIndex) = 4
                    Case "普通"
                        nNanidoCode(nListIndex) = 3
                    Case "やや難しい"
                        nNanidoCode(nListIndex) = 2
                    Case "難しい"
                        nNanidoCode(nListIndex) = 1
                    Case Else
                        nNanidoCode(nListIndex) = 0
                End Select
                sSearchTree &= lboxJKNanido.SelectedItems(nListIndex).Content.ToString
                ' The separator is added only between entries, the same way as in the category
                ' handler.
                If nListIndex < UBound(nNanidoCode) Then sSearchTree &= STR_TREEORSEP
            Next nListIndex
            sSearchTree = IIf(bNOT, STR_TREENOT, "") & sSearchTree & IIf(bNOT, ")", "")
            ' 検索履歴に存在しない場合、検索実行
            If IsExistSearchTree(">" & sSearchTree) Then Exit Sub
            ' A nonzero count means success; zero matches roll back the SQL history.
            If JKNanido(nNanidoCode, bNOT) Then
                ' 検索履歴にツリー構造を追加
                AddSearchTree(">" & sSearchTree)
            Else
                ' ロールバック実行
                RollbackSQLHistory()
            End If
        Catch ex As Exception
            MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ' 【難易度】検索
    Private Function JKNanido(ByVal nNanidoCode() As Integer, ByVal bNOT As Boolean) As Integer
        ' Same flow as JKNewMondaiNaiyou, with the constraint built by MakeJokenNanido.
        Dim nRecCnt As Integer = 0

        Try
            Me.Focus()
            PlaySoundFile("Click4.wav")
            Me.Cursor = Cursors.Wait
            DoEvents()
            ' 制約式作成
            MakeJokenNanido(nNanidoCode, bNOT)
            ' レコード数を求める
            nRecCnt = GetRecords(fgResult)
            ShowRecCount()
            ' データが存在する場合
            If 0 < nRecCnt Then
                ' 検索履歴インデックスをインクリメント
                pb_nSearchTreeIndex += 1
            Else
                Me.Cursor = Nothing
                MessageBox.Show("該当するデータが１件もありません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If
            '   検索履歴表示の色
            SetColorSearchTree(pb_nSearchTreeIndex)
        Catch ex As Exception
            Me.Cursor = Nothing
            MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            JKNanido = nRecCnt
            Me.Cursor = Nothing
        End Try
    End Function


    ' 【解答形式】ボタンクリック
    Private Sub btnJKKaitou_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnJKKaitou.Click
        Dim nKaitouCode() As Integer = Nothing, sSearchTree As String = "", bNOT As Boolean = chkJKKaitouNot.IsChecked.Value
        Try
            ' 何も選択されていない場合、処理を終了する
            If lboxJKKaitou.SelectedItems.Count = 0 Then Exit Sub
            ' One code slot per selected answer format.
            ReDim nKaitouCode(lboxJKKaitou.SelectedItems.Count - 1)
            sSearchTree = ""
            For nListIndex As Integer = LBound(nKaitouCode) To UBound(nKaitouCode)
                ' The codes do not follow list order: "記述" 1, "穴埋め" 2, "選択" 3, "マーク" 4, "論述" 5,
                ' anything else 0.
                Select Case lboxJKKaitou.SelectedItems(nListIndex).Content.ToString
                    Case "記述"
                        nKaitouCode(nListIndex) = 1
                    Case "マーク"
                        nKaitouCode(nListIndex) = 4
                    Case "穴埋め"
                        nKaitouCode(nListIndex) = 2
                    Case "論述"
                        nKaitouCode(nListIndex) = 5
                    Case "選択"
                        nKaitouCode(nListIndex) = 3
                    Case Else
                        nKaitouCode(nListIndex) = 0
                End Select
                sSearchTree &= lboxJKKaitou.SelectedItems(nListIndex).Content.ToString
                If nListIndex < UBound(nKaitouCode) Then sSearchTree &= STR_TREEORSEP
            Next nListIndex
            sSearchTree = IIf(bNOT, STR_TREENOT, "") & sSearchTree & IIf(bNOT, ")", "")
            ' 検索履歴に存在しない場合、検索実行
            If IsExistSearchTree(">" & sSearchTree) Then Exit Sub
            ' Same success test as the other handlers: any nonzero count counts as a hit.
            If JKKaitouHoushiki(nKaitouCode, bNOT) Then
                ' 検索履歴にツリー構造を追加
                AddSearchTree(">" & sSearchTree)
            Else
                ' ロールバック実行
                RollbackSQLHistory()
            End If
        Catch ex As Exception
            MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ' 【解答形式】検索
    Private Function JKKaitouHoushiki(ByRef nKaihouCode() As Integer, ByRef bNOT As Boolean) As Integer
        ' Same flow as JKNewMondaiNaiyou, with the constraint built by MakeJokenKaitou.
        Dim nRecCnt As Integer = 0

        Try
            Me.Focus()
            PlaySoundFile("Click4.wav")
            Me.Cursor = Cursors.Wait
            DoEvents()
            ' 制約式作成
            MakeJokenKaitou(nKaihouCode, bNOT)
            ' レコード数を求める
            nRecCnt = GetRecords(fgResult)
            ShowRecCount()
            ' データが存在する場合
            If 0 < nRecCnt Then
                ' 検索履歴インデックスをインクリメント
                pb_nSearchTreeIndex += 1
            Else
                Me.Cursor = Nothing
                MessageBox.Show("該当するデータが１件もありません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If
            '   検索履歴表示の色
            SetColorSearchTree(pb_nSearchTreeIndex)
        Catch ex As Exception
            Me.Cursor = Nothing
            MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            JKKaitouHoushiki = nRecCnt
            Me.Cursor = Nothing
        End Try
    End Function

    ' 【系統】選択時イベント
    Private Sub cboJKKeitou_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cboJKKeitou.SelectionChanged
        Try
            ' Nothing is loaded when no field is selected, for example after the item list has
            ' been cleared.
            If cboJKKeitou.SelectedItem Is Nothing Then Exit Sub
            ' Lists the BunyaName values under the chosen KeitouName and leaves out a row whose
            ' BunyaName equals that KeitouName. Both values are quote-escaped.
            Dim sSQL As String = "SELECT BunyaName FROM KeitouIndex" &
                " WHERE KeitouName = '" & Replace(cboJKKeitou.SelectedItem.ToString, "'", "''") & "'" &
                " AND BunyaName <> '" & Replace(cboJKKeitou.SelectedItem.ToString, "'", "''") & "'" &
                " ORDER BY KeitouCode"
            SetJKComboBox(sSQL, cboJKBunya)
            ' Clears any earlier sub-field text, so btnJKGakubu searches at field level until a
            ' new sub-field is picked.
            cboJKBunya.Text = ""
        Catch ex As Exception
            MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ' 【学部】ボタンクリック
    Private Sub btnJKGakubu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnJKGakubu.Click
        Dim sSearchTree As String = ""

        Try
            '   条件の指定がない場合、処理を終了する
            If cboJKKeitou.Text = "" Then
                Exit Sub
            Else
                ' With no sub-field, the search covers the whole field (bFlag True) and the label
                ' is the field text.
                If cboJKBunya.Text = "" Then
                    sSearchTree = cboJKKeitou.Text
                    If IsExistSearchTree(">" & sSearchTree) Then Exit Sub
                    If JKGakubu(True) Then
                        ' 検索履歴にツリー構造を追加
                        AddSearchTree(">" & sSearchTree)
                    Else
                        ' ロールバック実行
                        RollbackSQLHistory()
                    End If
                Else
                    ' With a sub-field, bFlag is False and the label is the sub-field text only,
                    ' without the field name.
                    sSearchTree = cboJKBunya.Text
                    If IsExistSearchTree(">" & sSearchTree) Then Exit Sub
                    If JKGakubu(False) Then
                        ' 検索履歴にツリー構造を追加
                        AddSearchTree(">" & sSearchTree)
                    Else
                        ' ロールバック実行
                        RollbackSQLHistory()
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ' 【系統】検索
    Private Sub SetKeitouWord()
        Try
            ' GROUP BY leaves one entry per KeitouName, ordered by the highest KeitouCode in each
            ' group.
            Dim sSQL As String = "SELECT KeitouName FROM KeitouIndex GROUP BY KeitouName ORDER BY MAX(KeitouCode)"
            SetJKComboBox(sSQL, cboJKKeitou)
        Catch ex As Exception
            MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ' 【検索】コンボボックス設定
    Private Sub SetJKComboBox(ByVal sSQL As String, ByVal cboJK As ComboBox)
        ' Fills any combo from the first column of sSQL's result, replacing its current items.
        Dim nRecCnt As Integer = 0

        Try
            Using oleConn As New OleDbConnection
                oleConn.ConnectionString = CreateDBConnStr()
                Using oleAdapter As New OleDbDataAdapter(sSQL, oleConn)
                    Dim oleDS As New DataSet
                    oleAdapter.Fill(oleDS)
                    nRecCnt = oleDS.Tables(0).Rows.Count
                    ' The items are cleared even when the query returns no rows, so the combo ends
                    ' up empty.
                    cboJK.Items.Clear()
                    If 0 < nRecCnt Then
                        For nIndex As Integer = 0 To nRecCnt - 1
                            cboJK.Items.Add(oleDS.Tables(0).Rows(nIndex).Item(0).ToString)
                        Next
                    End If
                End Using
                oleConn.Close()
            End Using
        Catch ex As Exception
            ' Errors whose description contains "DB_SEC_E_AUTH_FAILED" are swallowed without a
            ' message; every other error is shown.
            If InStr(Err.Description, "DB_SEC_E_AUTH_FAILED") = 0 Then MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ' 【学部】コマンドボタン処理
    Private Function JKGakubu(ByVal bFlag As Boolean) As Integer
        Dim nRecCnt As Integer = 0
        Try
            Me.Focus()
            PlaySoundFile("Click4.wav")
            Me.Cursor = Cursors.Wait
            DoEvents()
            ' When bFlag is True only KeitouName is filtered; when it is False, BunyaName is added
            ' as well. Both texts are quote-escaped.
            Dim sSQL As String = "SELECT KeitouCode FROM KeitouIndex WHERE KeitouName = '" & Replace(cboJKKeitou.Text, "'", "''") & "'" &
                IIf(Not bFlag, " AND BunyaName = '" & Replace(cboJKBunya.Text, "'", "''") & "'", "") & " ORDER BY KeitouCode"
            ' 制約式作成
            MakeJokenGakubu(GetItemFromSQL(sSQL), bFlag)
            ' レコード数を求める
            nRecCnt = GetRecords(fgResult)
            ShowRecCount()
            ' データが存在する場合
            If 0 < nRecCnt Then
                ' 検索履歴インデックスをインクリメント
                pb_nSearchTreeIndex += 1
            Else
                Me.Cursor = Nothing
                MessageBox.Show("該当するデータが１件もありません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If
            '   検索履歴表示の色
            SetColorSearchTree(pb_nSearchTreeIndex)
        Catch ex As Exception
            Me.Cursor = Nothing
            MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            ' As in the other search functions, the count reaches the caller through Finally,
            ' including after a caught error.
            JKGakubu = nRecCnt
            Me.Cursor = Nothing
        End Try
    End Function

    ' 【１月試験】ボタンクリック
    Private Sub btnJKJan_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnJKJan.Click
        ' The label is fixed, and JKNittei receives the month number 1.
        Dim sSearchTree As String = "１月試験"
        Try
            '   検索履歴に存在しない場合、検索実行
            If IsExistSearchTree(">" & sSearchTree) Then Exit Sub
            If JKNittei(1) Then
                '   検索履歴にツリー構造を追加
                AddSearchTree(">" & sSearchTree)
            Else
                '   ロールバック実行
                RollbackSQLHistory()
            End If
        Catch ex As Exception
            MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ' 【２月試験】ボタンクリック
    Private Sub btnJKFeb_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnJKFeb.Click
        ' Same pattern as the January button, with month number 2.
        Dim sSearchTree As String = "２月試験"
        Try
            '   検索履歴に存在しない場合、検索実行
            If IsExistSearchTree(">" & sSearchTree) Then Exit Sub
            If JKNittei(2) Then
                '   検索履歴にツリー構造を追加
                AddSearchTree(">" & sSearchTree)
            Else
                '   ロールバック実行
                RollbackSQLHistory()
            End If
        Catch ex As Exception
            MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ' 【３月試験】ボタンクリック
    Private Sub btnJKMar_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnJKMar.Click
        ' Same pattern as the January button, with month number 3.
        Dim sSearchTree As String = "３月試験"
        Try
            '   検索履歴に存在しない場合、検索実行
            If IsExistSearchTree(">" & sSearchTree) Then Exit Sub
            If JKNittei(3) Then
                '   検索履歴にツリー構造を追加
                AddSearchTree(">" & sSearchTree)
            Else
                '   ロールバック実行
                RollbackSQLHistory()
            End If
        Catch ex As Exception
            MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

End Class
