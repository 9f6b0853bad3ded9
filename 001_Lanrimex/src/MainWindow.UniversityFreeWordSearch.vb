' Drives the JK university and free-word search entry points of the main window. The kana buttons
' call JKDaigaku50List, which fills lboxJKDaigaku50 from the database. It also keeps
' sJKDaigaku50ListUnivCode in step with the list items and records the kana that produced them in
' sJKDaigaku50ListMoji. btnJKDaigaku_Click then runs JKDaigaku, using either the selected item's
' code or that stored kana. On hits it adds a ">"-prefixed search-tree entry, and on zero hits it
' rolls back the SQL history. The row and kana combo boxes load from AiueoIndex, and the Go
' button, the Enter key and the option dialog all end in ZenbunKensaku.
Imports System.Data.OleDb
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports C1.WPF.FlexGrid

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region " 変数 "

    ''' <summary>
    ''' Parallel to lboxJKDaigaku50.Items: slot i holds the UnivCode of list item i. It is
    ''' re-dimensioned on every list fill and set to Nothing when the fill returns no rows, so it is
    ''' only indexed after checking that the list has items.
    ''' </summary>
    Private sJKDaigaku50ListUnivCode() As String ' JK大学50音順リストから選択されたアイテムの大学コード
    ''' <summary>
    ''' Kana that produced the current list contents. It is reset to "" before every fill and set
    ''' again only when rows come back. JKDaigaku reads it as the AiueoName filter when called with
    ''' bFlag True.
    ''' </summary>
    Private sJKDaigaku50ListMoji As String       ' JK大学50音順リスト検索変数

#End Region

#Region " 女子大リストのクリックイベント "
    '====================================================================================
    Private Sub btnDaigakuTi_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuTi.Click
        ' Every kana button below follows this same pattern. The caption text is used verbatim as
        ' the AiueoName query parameter, so a caption that matches no AiueoIndex row produces an
        ' empty list.
        JKDaigaku50List(DirectCast(sender, Button).Content.ToString()) ' ボタンキャプションを渡す
    End Sub
    Private Sub btnDaigakuTu_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuTu.Click
        JKDaigaku50List(DirectCast(sender, Button).Content.ToString()) ' ボタンキャプションを渡す
    End Sub
    Private Sub btnDaigakuTe_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuTe.Click
        JKDaigaku50List(DirectCast(sender, Button).Content.ToString()) ' ボタンキャプションを渡す
    End Sub
    Private Sub btnDaigakuTo_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuTo.Click
        JKDaigaku50List(DirectCast(sender, Button).Content.ToString()) ' ボタンキャプションを渡す
    End Sub
    Private Sub btnDaigakuNa_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuNa.Click
        JKDaigaku50List(DirectCast(sender, Button).Content.ToString()) ' ボタンキャプションを渡す
    End Sub
    Private Sub btnDaigakuNi_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuNi.Click
        JKDaigaku50List(DirectCast(sender, Button).Content.ToString()) ' ボタンキャプションを渡す
    End Sub
    Private Sub btnDaigakuNu_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuNu.Click
        JKDaigaku50List(DirectCast(sender, Button).Content.ToString()) ' ボタンキャプションを渡す
    End Sub
    Private Sub btnDaigakuNe_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuNe.Click
        JKDaigaku50List(DirectCast(sender, Button).Content.ToString()) ' ボタンキャプションを渡す
    End Sub
    Private Sub btnDaigakuNo_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuNo.Click
        JKDaigaku50List(DirectCast(sender, Button).Content.ToString()) ' ボタンキャプションを渡す
    End Sub
    Private Sub btnDaigakuHa_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuHa.Click
        JKDaigaku50List(DirectCast(sender, Button).Content.ToString()) ' ボタンキャプションを渡す
    End Sub
    Private Sub btnDaigakuHi_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuHi.Click
        JKDaigaku50List(DirectCast(sender, Button).Content.ToString()) ' ボタンキャプションを渡す
    End Sub
    Private Sub btnDaigakuHu_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuHu.Click
        JKDaigaku50List(DirectCast(sender, Button).Content.ToString()) ' ボタンキャプションを渡す
    End Sub
    Private Sub btnDaigakuHe_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuHe.Click
        JKDaigaku50List(DirectCast(sender, Button).Content.ToString()) ' ボタンキャプションを渡す
    End Sub
    Private Sub btnDaigakuHo_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuHo.Click
        JKDaigaku50List(DirectCast(sender, Button).Content.ToString()) ' ボタンキャプションを渡す
    End Sub
    Private Sub btnDaigakuMa_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuMa.Click
        JKDaigaku50List(DirectCast(sender, Button).Content.ToString()) ' ボタンキャプションを渡す
    End Sub
    Private Sub btnDaigakuMi_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuMi.Click
        JKDaigaku50List(DirectCast(sender, Button).Content.ToString()) ' ボタンキャプションを渡す
    End Sub
    Private Sub btnDaigakuMu_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuMu.Click
        JKDaigaku50List(DirectCast(sender, Button).Content.ToString()) ' ボタンキャプションを渡す
    End Sub
    Private Sub btnDaigakuMe_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuMe.Click
        JKDaigaku50List(DirectCast(sender, Button).Content.ToString()) ' ボタンキャプションを渡す
    End Sub
    Private Sub btnDaigakuMo_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuMo.Click
        JKDaigaku50List(DirectCast(sender, Button).Content.ToString()) ' ボタンキャプションを渡す
    End Sub
    Private Sub btnDaigakuYa_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuYa.Click
        JKDaigaku50List(DirectCast(sender, Button).Content.ToString()) ' ボタンキャプションを渡す
    End Sub
    Private Sub btnDaigakuYu_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuYu.Click
        JKDaigaku50List(DirectCast(sender, Button).Content.ToString()) ' ボタンキャプションを渡す
    End Sub
    Private Sub btnDaigakuYo_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuYo.Click
        JKDaigaku50List(DirectCast(sender, Button).Content.ToString()) ' ボタンキャプションを渡す
    End Sub
    Private Sub btnDaigakuRa_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuRa.Click
        JKDaigaku50List(DirectCast(sender, Button).Content.ToString()) ' ボタンキャプションを渡す
    End Sub
    Private Sub btnDaigakuRi_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuRi.Click
        JKDaigaku50List(DirectCast(sender, Button).Content.ToString()) ' ボタンキャプションを渡す
    End Sub
    Private Sub btnDaigakuRu_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuRu.Click
        JKDaigaku50List(DirectCast(sender, Button).Content.ToString()) ' ボタンキャプションを渡す
    End Sub
    Private Sub btnDaigakuRe_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuRe.Click
        JKDaigaku50List(DirectCast(sender, Button).Content.ToString()) ' ボタンキャプションを渡す
    End Sub
    Private Sub btnDaigakuRo_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuRo.Click
        JKDaigaku50List(DirectCast(sender, Button).Content.ToString()) ' ボタンキャプションを渡す
    End Sub
    Private Sub btnDaigakuWa_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuWa.Click
        JKDaigaku50List(DirectCast(sender, Button).Content.ToString()) ' ボタンキャプションを渡す
    End Sub
    Private Sub btnDaigakuWo_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuWo.Click
        JKDaigaku50List(DirectCast(sender, Button).Content.ToString()) ' ボタンキャプションを渡す
    End Sub
    Private Sub btnDaigakuWn_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuWn.Click
        JKDaigaku50List(DirectCast(sender, Button).Content.ToString()) ' ボタンキャプションを渡す
    End Sub
#End Region

#Region " JK大学検索 "
    '====================================================================================
    '  JK大学検索ボタン
    '
    '------------------------------------------------------------------------------------
    '
    '  戻り値:なし()
    '
    '==================================================================================== 
    Private Sub btnJKDaigaku_Click(sender As Object, e As RoutedEventArgs) Handles btnJKDaigaku.Click
        ' The search-tree label is ">" followed by this word, and the duplicate check and the
        ' added tree entry use that same label.
        Dim sTargetWord As String = ""

        Try
            ' JK50音順大学リストから選択されたアイテムを検索
            With lboxJKDaigaku50  ' 50音順女子大リスト
                ' An empty list (no fill yet, or the last kana had no universities) makes the
                ' button do nothing at all.
                If 0 < .Items.Count Then   ' リストの件数チェック
                    ' With nothing selected, the search covers every university under the stored
                    ' kana rather than a single one.
                    If .SelectedIndex < 0 Then    ' リストが選択されていない

                        ' JK大学50音順リストの検索文字をパラメータにセット
                        sTargetWord = sJKDaigaku50ListMoji

                        ' If the same label is already in the search tree, the search is skipped
                        ' entirely, so no SQL history step is created and none needs rolling back.
                        If IsExistSearchTree(">" & sTargetWord) Then ' 検索ツリーの項目の存在チェック
                            Exit Sub    '　既に存在する場合は抜ける
                        End If

                        '　JK大学の指定文字列での除外検索
                        If 0 <> JKDaigaku(True) Then
                            ' 検索が成功した場合
                            ' 検索ツリーに項目を追加する
                            AddSearchTree(">" & sTargetWord)
                        Else
                            ' 検索が失敗した場合
                            ' SQLを1つ戻す
                            RollbackSQLHistory()
                        End If
                    Else
                        ' リストが選択されている

                        ' リストの選択項目のテキストをパラメータにセット
                        sTargetWord = .SelectedItem.ToString

                        ' Same duplicate guard as the unselected branch, keyed on the selected
                        ' university's displayed name.
                        If IsExistSearchTree(">" & sTargetWord) Then ' 検索ツリーの項目の存在チェック
                            Exit Sub    '　既に存在する場合は抜ける
                        End If

                        '　JK大学の指定文字列での除外検索
                        If 0 <> JKDaigaku(False, sJKDaigaku50ListUnivCode(.SelectedIndex)) Then
                            ' The tree is only extended after a non-zero hit count, which keeps
                            ' tree entries aligned with searches that produced results.
                            AddSearchTree(">" & sTargetWord)
                        Else
                            ' Reached whenever JKDaigaku returns 0. That includes an exception
                            ' raised before GetRecords set the count, because the Finally block
                            ' still returns nCount.
                            RollbackSQLHistory()
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            ' エラーメッセージの出力
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
#End Region

#Region " 五十音順（行）コンボボックスセレクションチェンジドイベント "
    '====================================================================================
    '  五十音順（行）コンボボックスセレクションチェンジドイベント
    '
    '------------------------------------------------------------------------------------
    '　戻り値:なし
    '  機能  :
    '==================================================================================== 
    Private Sub cboJKKanaGyou_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cboJKKanaGyou.SelectionChanged
        Try
            ' Single quotes in the row name are doubled for the SQL literal. With no selection the
            ' query filters on GyouName = '' instead of failing.
            Dim sSQL As String = "SELECT AiueoName FROM AiueoIndex WHERE GyouName = '" & Replace(If(cboJKKanaGyou.SelectedItem Is Nothing, "", cboJKKanaGyou.SelectedItem.ToString), "'", "''") & "' ORDER BY AiueoCode"
            ' Reloads the kana combo with the entries of the chosen row, in AiueoCode order.
            SetJKComboBox(sSQL, cboJKKana)
            ' Clears any previously typed or chosen kana so that the JKDaigaku combo branch never
            ' pairs the new row with a kana from the old row.
            cboJKKana.Text = ""
        Catch ex As Exception
            ' エラーメッセージの出力
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
#End Region

#Region " 五十音順（行）の名称セット "
    '====================================================================================
    '  五十音順（行）の名称セット
    '
    '------------------------------------------------------------------------------------
    '
    '  戻り値:なし
    '
    '==================================================================================== 
    Private Sub SetGyouWord()
        Try
            ' Each row appears once, ordered by the largest AiueoCode it contains. For example, a
            ' row whose highest code is 5 is listed before a row whose highest code is 10,
            ' whatever their names.
            Dim sSQL As String = "SELECT GyouName FROM AiueoIndex GROUP BY GyouName ORDER BY MAX(AiueoCode)"
            SetJKComboBox(sSQL, cboJKKanaGyou)
        Catch ex As Exception
            ' エラーメッセージの出力
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
#End Region

#Region " JK大学50音リスト作成事前準備（全表示）"
    '====================================================================================
    '  JK大学50音リスト作成事前準備（全表示）
    '
    '------------------------------------------------------------------------------------
    '
    '  戻り値:なし
    '
    '==================================================================================== 
    Private Sub JKInitDaigaku50List()
        ' Calling with no argument passes "", which omits the AiueoName filter and lists every
        ' matching university. In that case sJKDaigaku50ListMoji ends up "".
        JKDaigaku50List()
    End Sub
#End Region

#Region " JK大学50音順リスト作成 "
    '====================================================================================
    '  JK大学50音順リスト作成
    '
    '  引数  :sMoji   ボタンに設定されている文字(No data が設定されたボタンなら"")
    '------------------------------------------------------------------------------------
    '　戻り値:なし
    '  機能  :
    '==================================================================================== 
    Private Sub JKDaigaku50List(Optional sMoji As String = "")
        Dim nCnt As Integer = 0 ' 変数宣言
        Dim sSql As String = ""

        Try
            ' データベース接続
            Using oCn As New OleDbConnection
                oCn.ConnectionString = CreateDBConnStr()
                ' The joins list only universities that have at least one MainIndex row and a
                ' matching AiueoIndex entry. DISTINCT collapses the duplicates that several
                ' MainIndex rows would create. Columns 0 (name) and 2 (code) are read by position
                ' below, so their order must be kept.
                sSql = "SELECT DISTINCT(UnivIndex.UnivName), UnivIndex.Furigana, UnivIndex.UnivCode FROM MainIndex, UnivIndex, AiueoIndex WHERE MainIndex.UnivCode = UnivIndex.UnivCode AND AiueoIndex.AiueoCode = UnivIndex.AiueoCode"
                ' 五十音順リストの選択ボタンの文字を検索句に追加(""ならNo data対策)
                If sMoji <> "" Then
                    ' OleDb binds ? placeholders by position, not by name. The parameter added at
                    ' the matching sMoji check is the only one, so both sMoji checks must stay in
                    ' step.
                    sSql = sSql & " AND AiueoIndex.AiueoName = ?"
                End If
                ' Sorting by Furigana fixes the list order, and therefore the index pairing with
                ' the code array.
                sSql = sSql & " ORDER BY UnivIndex.Furigana" ' OrderBy節追加(Furigana)
                ' SQLの実行
                Using oAdp As New OleDbDataAdapter(sSql, oCn)
                    If sMoji <> "" Then
                        ' The "@AiueoName" name is only a label. Binding is by position against
                        ' the single ? placeholder.
                        oAdp.SelectCommand.Parameters.AddWithValue("@AiueoName", sMoji)
                    End If
                    Dim oDS As New DataSet
                    oAdp.Fill(oDS)

                    ' Fill always creates Tables(0), so the row count is 0 rather than an error
                    ' when nothing matches.
                    nCnt = oDS.Tables(0).Rows.Count    ' 抽出件数セット
                    With lboxJKDaigaku50  ' 50音順女子大リスト
                        ' JK大学50音順リストの大学名称をクリアしておく（データが無いボタンを押しても前のデータが表示されたままになる
                        sJKDaigaku50ListMoji = ""   ' 一覧作成前に大学50音順一覧を解除するとエラーになるので変える前に解除
                        ' Items are cleared on both paths, so a kana with no data leaves an empty
                        ' list instead of the previous results.
                        .Items.Clear()      ' JK50音順大学リストクリア
                        If 0 < nCnt Then     ' 抽出データ無しでないの場合
                            ' Sized to match the item count. For example, nCnt 3 gives slots 0 to
                            ' 2, matching the three list items added in the loop.
                            ReDim sJKDaigaku50ListUnivCode(nCnt - 1)    ' 作成する配列をnCnt件分に変えてから使う
                            For i As Integer = 0 To nCnt - 1
                                .Items.Add(oDS.Tables(0).Rows(i)(0).ToString())             ' 大学名・省略名抽出
                                sJKDaigaku50ListUnivCode(i) = oDS.Tables(0).Rows(i)(2).ToString()   ' 大学コード抽出
                            Next i
                            ' Records the kana only when rows exist. For the unfiltered full list
                            ' this stores "".
                            sJKDaigaku50ListMoji = sMoji    ' 件数があるので入れる
                        Else        ' 抽出データが無い場合
                            ' Left as Nothing. btnJKDaigaku_Click checks Items.Count before
                            ' indexing, and the list is empty here.
                            sJKDaigaku50ListUnivCode = Nothing   '配列を空にする
                        End If
                    End With
                End Using
                ' データベースクローズ
                oCn.Close()
            End Using
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description,
                            "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
#End Region

#Region " JK大学検索 "
    '====================================================================================
    '  JK大学検索
    '
    '  引数  :bFlag       True:大学50音順リストの文字で検索
    '       :sUnivCode    大学コード
    '------------------------------------------------------------------------------------
    '　戻り値:検索件数
    '  機能  :
    '==================================================================================== 
    Private Function JKDaigaku(bFlag As Boolean,
                                Optional sUnivCode As String = "") As Integer
        ' Stays 0 unless GetRecords completes, and the Finally block returns whatever value it
        ' holds at exit.
        Dim nCount As Integer = 0   ' 検索件数

        Try
            ' フォーカス取得
            Me.Focus()

            ' クリック音声出力
            PlaySoundFile("Click4.wav")

            ' カーソルをビジー状態にする
            Me.Cursor = System.Windows.Input.Cursors.Wait

            ' エベントの待機
            DoEvents()

            ' A university code takes precedence over both kana sources and builds the condition
            ' from that single university.
            If sUnivCode <> "" Then
                '   大学コードを渡す場合
                MakeJokenDaigakuName(sUnivCode)
            Else
                ' Otherwise the AiueoCode values for the chosen kana are looked up and handed to
                ' MakeJokenDaigaku, together with bFlag.
                Dim sSQL As String = "SELECT AiueoCode FROM AiueoIndex"
                If bFlag = True Then
                    '   大学50音順リスト検索結果
                    sSQL = sSQL & " WHERE AiueoName = '" & Replace(sJKDaigaku50ListMoji, "'", "''") & "'"

                Else
                    '   五十音順（行）コンボボックス、五十音順（列）コンボボックス検索結果
                    sSQL = sSQL & " WHERE GyouName = '" & Replace(cboJKKanaGyou.Text, "'", "''") & "'"
                    ' In the combo path both the row name and the kana text must match. An empty
                    ' kana text therefore matches only rows whose AiueoName is ''.
                    sSQL = sSQL & " AND AiueoName = '" & Replace(cboJKKana.Text, "'", "''") & "'"
                End If

                ' Gives the code list a stable order before it is passed on.
                sSQL = sSQL & " ORDER BY AiueoCode"
                '  条件句（大学）作成
                MakeJokenDaigaku(GetItemFromSQL(sSQL), bFlag)
            End If

            ' 検索SQL実行
            nCount = GetRecords(fgResult)

            ' レコード件数の表示
            Call ShowRecCount()

            ' The search-tree position advances only on hits. The tree is recoloured on both
            ' paths, so a zero-hit search repaints the tree at the unchanged index.
            If 0 < nCount Then
                ' 検索件数が1件以上の場合
                ' 検索ツリー使用位置カウントアップ
                pb_nSearchTreeIndex = pb_nSearchTreeIndex + 1
            Else
                ' カーソルを元に戻す
                Me.Cursor = Nothing
                ' 検索結果0件のメッセージ表示
                MessageBox.Show("該当するデータが１件もありません。",
                                "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If
            ' 検索ツリーの着色処理
            SetColorSearchTree(pb_nSearchTreeIndex)

        Catch ex As Exception
            ' カーソル戻し
            Me.Cursor = Nothing

            ' エラーメッセージの出力
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description,
                "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            ' 正常終了
            JKDaigaku = nCount
            ' カーソルを元に戻す
            Me.Cursor = Nothing
        End Try
    End Function
#End Region

#Region " 発刊日、50音順小組合せ検索コントロールチェック "
    '====================================================================================
    '  発刊日、50音順小組合せ検索コントロールチェック
    '
    '------------------------------------------------------------------------------------
    '　戻り値:なし
    '  機能  :
    '==================================================================================== 
    Private Sub rdoHidukeJun_Checked(sender As Object, e As RoutedEventArgs) Handles rdoHidukeJun.Checked
        ' Checking this radio button reruns SetKeyword, just as the other radio button does.
        SetKeyword()
    End Sub
#End Region

#Region " 発刊日、50音順小組合せ検索コントロールチェック "
    '====================================================================================
    '  発刊日、50音順小組合せ検索コントロールチェック
    '
    '------------------------------------------------------------------------------------
    '　戻り値:なし
    '  機能  :
    '==================================================================================== 
    Private Sub rdo50OnJun_Checked(sender As Object, e As RoutedEventArgs) Handles rdo50OnJun.Checked
        ' Checking this radio button reruns SetKeyword, just as rdoHidukeJun does.
        SetKeyword()
    End Sub
#End Region

#Region " 自由語入力SearchBoxクリック "
    '====================================================================================
    '  自由語入力SearchBoxクリック
    '
    '------------------------------------------------------------------------------------
    '　戻り値:なし
    '  機能  :
    '==================================================================================== 
    Private Sub btnGo_Click(sender As Object, e As RoutedEventArgs) Handles btnGo.Click
        ' The Boolean result of ZenbunKensaku is ignored here, unlike in btnJKOption_Click.
        ZenbunKensaku()
    End Sub
#End Region

#Region " ヘルプボタンをクリック "
    '====================================================================================
    '  ヘルプボタンをクリック
    '
    '------------------------------------------------------------------------------------
    '　戻り値:なし
    '  機能  :
    '==================================================================================== 
    Private Sub btnGoHelp_Click(sender As Object, e As RoutedEventArgs) Handles btnGoHelp.Click
        Try
            ' The help page is resolved relative to the application folder, under
            ' Files\search_tips.htm.
            Dim sFileName As String = Path.Combine(My.Application.Info.DirectoryPath, "Files", "search_tips.htm")

            ' A missing file is reported together with the full path that was checked.
            If Not File.Exists(sFileName) Then
                MessageBox.Show("ヘルプファイルが見つかりません" & vbCrLf & vbCrLf & sFileName, "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Else
                Try
                    ' Any exception from launching the file is caught by the empty inner handler,
                    ' so no message is shown for it.
                    Process.Start(sFileName)
                Catch ex As Exception
                End Try
            End If

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub
#End Region

#Region " JKオプション検索 "
    '====================================================================================
    '　JKオプション検索
    '
    '------------------------------------------------------------------------------------
    '　戻り値:なし
    '  機能  :
    '==================================================================================== 
    Private Sub btnJKOption_Click(sender As Object, e As RoutedEventArgs) Handles btnJKOption.Click
        Try
            ' JKオプション検索画面オープン
            Dim oWin = New JKOptionWindow(pv_sJKOptionKEYWORD1, pv_sJKOptionKEYWORD2, pv_sJKOptionKEYWORD3, pv_sJKOptionKEYWORD4)
            ' Setting Owner ties the modal dialog to this window.
            oWin.Owner = Me
            oWin.ShowDialog()

            ' An empty sResult is treated as a cancel, and all four stored keywords are discarded.
            If "" = oWin.sResult Then
                ' キャンセルされた時
                pv_sJKOptionKEYWORD1 = ""
                pv_sJKOptionKEYWORD2 = ""
                pv_sJKOptionKEYWORD3 = ""
                pv_sJKOptionKEYWORD4 = ""
            Else
                ' JKオプション検索

                ' JKオプション検索キーワードの退避
                pv_sJKOptionKEYWORD1 = oWin.sJK1
                pv_sJKOptionKEYWORD2 = oWin.sJK2
                pv_sJKOptionKEYWORD3 = oWin.sJK3
                ' The fourth stored keyword comes from the dialog's sNOT property, not from a
                ' fourth sJK value.
                pv_sJKOptionKEYWORD4 = oWin.sNOT
                '自由語入力欄に入力したキーワードを表示
                cboFreeWord.Text = oWin.sResult

                ' インスタンス破棄
                oWin = Nothing

                ' 検索
                If True = ZenbunKensaku() Then
                    ' JKオプション検索キーワードのクリア
                    pv_sJKOptionKEYWORD1 = ""
                    pv_sJKOptionKEYWORD2 = ""
                    pv_sJKOptionKEYWORD3 = ""
                    pv_sJKOptionKEYWORD4 = ""
                End If
            End If

        Catch ex As Exception
            ' エラーメッセージの出力
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description,
                            "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
#End Region

#Region " エンターキーによる検索実行 "
    '====================================================================================
    '　エンターキーによる検索実行
    '
    '------------------------------------------------------------------------------------
    '　戻り値:なし
    '  機能  :
    '==================================================================================== 
    Private Sub cboFreeWord_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles cboFreeWord.PreviewKeyDown
        Try
            ' キー入力により処理を分ける。
            Select Case e.Key
                Case Key.Enter
                    ' Marking the Enter key handled in the preview stage stops the combo box from
                    ' processing it as well.
                    e.Handled = True
                    ZenbunKensaku()
                ' All other keys return without setting Handled, so normal typing in the combo box
                ' is unaffected.
                Case Else  '　エンター以外のキーを押された場合。
                    Exit Sub
            End Select
        Catch ex As Exception
            ' Any exception thrown by ZenbunKensaku during an Enter search is reported with this
            ' handler's method name.
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
#End Region

End Class
