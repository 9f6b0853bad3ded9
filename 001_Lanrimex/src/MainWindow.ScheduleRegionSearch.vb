' Runs the common-test searches behind the main window's schedule, method, region and
' university-name buttons, and fills the lists and combo boxes those searches read from. Each
' search follows the same path: a MakeJoken* helper sets the condition, GetRecords loads fgResult
' and returns the row count, and pb_nSearchTreeIndex advances only on hits. The click handler then
' adds a ">"-prefixed key to the search tree, or calls RollbackSQLHistory when the count is zero.
' Prefecture buttons rebuild lboxJKTiiki through JKTiikiList, which also fills the two fields
' below; btnJKTiiki_Click later reads them by the list's SelectedIndex, so the three must stay in
' step.
Imports System.Data.OleDb
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Holds each listed university's UnivCode, in the same order as the items in lboxJKTiiki, so
    ''' one SelectedIndex addresses both. JKTiikiList resizes it to the row count on every rebuild
    ''' and erases it to Nothing when the query returns no rows.
    ''' </summary>
    Private sJKTiikiListUnivCode() As String    ' 一覧に表示している大学のコード
    ''' <summary>
    ''' Cleared on every list rebuild and set to the prefecture button's caption only when that
    ''' prefecture returned rows. JKTiikiList(-1) leaves it empty, and btnJKTiiki_Click uses that
    ''' emptiness to tell an all-prefecture list from a single-prefecture list.
    ''' </summary>
    Private sJKTiikiListPref As String          ' 都道府県から始まるときの都道府県名

#Region "方式・日程別による検索"
    ''' <summary>
    ''' The "&gt;"-prefixed key is used both to test for and to add the search tree entry, so the
    ''' two calls must build it the same way.
    ''' </summary>
    Private Sub btnJK_A_Click(sender As Object, e As RoutedEventArgs) Handles btnJK_A.Click
        Dim sKey As String = "Ａ方式/Ａ日程"

        Try
            ' A key already in the search tree stops the handler before any query runs, so the
            ' same condition cannot be applied twice.
            If IsExistSearchTree(">" & sKey) = True Then Exit Sub

            ' A non-zero count adds the key to the tree; zero, including the 0 returned after a
            ' caught error, takes the RollbackSQLHistory branch instead.
            If (JKHoushiki("A") <> 0) Then
                AddSearchTree(">" & sKey)
            Else
                RollbackSQLHistory()
            End If

        Catch ex As Exception
            ' Err is still filled inside a Catch block, so Err.Number and Err.Description describe
            ' the exception caught here.
            MessageBox.Show(MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, _
                            "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the A handler, passing "B" to JKHoushiki.
    ''' </summary>
    Private Sub btnJK_B_Click(sender As Object, e As RoutedEventArgs) Handles btnJK_B.Click
        Dim sKey As String = "Ｂ方式/Ｂ日程"

        Try
            If IsExistSearchTree(">" & sKey) = True Then Exit Sub

            ' Any count above zero records the key; zero rolls the SQL history back instead.
            If (JKHoushiki("B") <> 0) Then
                AddSearchTree(">" & sKey)
            Else
                RollbackSQLHistory()
            End If

        Catch ex As Exception
            MessageBox.Show(MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, _
                            "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the A handler, passing "C" to JKHoushiki.
    ''' </summary>
    Private Sub btnJK_C_Click(sender As Object, e As RoutedEventArgs) Handles btnJK_C.Click
        Dim sKey As String = "Ｃ方式/Ｃ日程"

        Try
            If IsExistSearchTree(">" & sKey) = True Then Exit Sub

            If (JKHoushiki("C") <> 0) Then
                AddSearchTree(">" & sKey)
            Else
                RollbackSQLHistory()
            End If

        Catch ex As Exception
            MessageBox.Show(MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, _
                            "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Searches by term 1 through JKTerm, keyed in the search tree by the first-term label.
    ''' </summary>
    Private Sub btnJKZenki_Click(sender As Object, e As RoutedEventArgs) Handles btnJKZenki.Click
        Dim sKey As String = "前期/Ⅰ期/1次"

        Try
            If IsExistSearchTree(">" & sKey) = True Then Exit Sub

            ' JKTerm returns the row count fetched for term 1; zero leads to RollbackSQLHistory.
            If (JKTerm(1) <> 0) Then
                AddSearchTree(">" & sKey)
            Else
                RollbackSQLHistory()
            End If

        Catch ex As Exception
            MessageBox.Show(MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, _
                            "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Same as the first-term handler, but passes 2 to JKTerm.
    ''' </summary>
    Private Sub btnJKKouki_Click(sender As Object, e As RoutedEventArgs) Handles btnJKKouki.Click
        Dim sKey As String = "後期/Ⅱ期/2次"

        Try
            If IsExistSearchTree(">" & sKey) = True Then Exit Sub

            If (JKTerm(2) <> 0) Then
                AddSearchTree(">" & sKey)
            Else
                RollbackSQLHistory()
            End If

        Catch ex As Exception
            MessageBox.Show(MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, _
                            "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' 共通試験　日程区分の条件設定から、データを取得する
    ''' </summary>
    ''' <param name="nNittei">日程区分</param>
    ''' <returns>取得した件数</returns>
    Private Function JKNittei(nNittei As Integer) As Integer
        ' cnt starts at 0 and is assigned to the function name in Finally. If an exception hits
        ' before GetRecords, the function returns 0. If one hits after GetRecords has returned,
        ' say 12 rows, in ShowRecCount, the function still returns 12.
        Dim cnt As Integer = 0

        Try
            '---------------------------------
            ' カーソルを専用のものに変える
            '
            Me.Focus()
            ' The window takes focus and a click sound plays before the wait cursor is set.
            PlaySoundFile("Click4.wav")
            Me.Cursor = Cursors.Wait
            ' DoEvents lets the wait cursor paint before the blocking query starts.
            DoEvents()
            '---------------------------------

            MakeJokenNittei(nNittei)

            ' GetRecords loads the rows for the current conditions into fgResult and returns how
            ' many there are.
            cnt = GetRecords(fgResult)
            ShowRecCount()
            If (0 < cnt) Then
                ' The search tree index moves forward only when rows were found.
                ' SetColorSearchTree runs in both cases with the current index.
                pb_nSearchTreeIndex = pb_nSearchTreeIndex + 1
            Else
                ' The cursor is reset before the warning so the wait cursor does not stay up while
                ' the dialog is open.
                Me.Cursor = Nothing
                MessageBox.Show("該当するデータが１件もありません。", _
                                "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
            End If
            ' Recolors the search tree for the current position whether or not the index just
            ' advanced.
            SetColorSearchTree(pb_nSearchTreeIndex)

        Catch ex As Exception
            ' The cursor is reset before the error dialog, for the same reason as in the zero-row
            ' case.
            Me.Cursor = Nothing
            MessageBox.Show(MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, _
                            "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            '---------------------
            ' カーソルを元に戻す
            '
            JKNittei = cnt
            ' Finally restores the cursor on every exit path, including after the Catch block has
            ' shown an error.
            Me.Cursor = Nothing
            '---------------------
        End Try
    End Function

    ''' <summary>
    ''' 共通試験　方式区分の条件設定から、データを取得する
    ''' </summary>
    ''' <param name="sHoushiki">A/B/C</param>
    ''' <returns>取得した件数</returns>
    Private Function JKHoushiki(sHoushiki As String) As Integer
        ' Same structure as JKNittei, except the condition comes from MakeJokenHoushiki with the
        ' letter passed in by the A, B or C button handler.
        Dim cnt As Integer = 0

        Try
            '---------------------------------
            ' カーソルを専用のものに変える
            '
            Me.Focus()
            PlaySoundFile("Click4.wav")
            Me.Cursor = Cursors.Wait
            DoEvents()
            '---------------------------------

            MakeJokenHoushiki(sHoushiki)

            ' The returned count goes back to the button handler, which decides between adding a
            ' tree entry and rolling back.
            cnt = GetRecords(fgResult)
            ShowRecCount()
            If (0 < cnt) Then
                ' The index advances only when rows exist, so a zero-row search leaves the tree
                ' position where it was.
                pb_nSearchTreeIndex = pb_nSearchTreeIndex + 1
            Else
                Me.Cursor = Nothing
                MessageBox.Show("該当するデータが１件もありません。", _
                                "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
            End If
            SetColorSearchTree(pb_nSearchTreeIndex)

        Catch ex As Exception
            Me.Cursor = Nothing
            MessageBox.Show(MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, _
                            "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            '---------------------
            ' カーソルを元に戻す
            '
            JKHoushiki = cnt
            ' Runs after the return value is set, so the cursor is restored even when the Catch
            ' block has already run.
            Me.Cursor = Nothing
            '---------------------
        End Try
    End Function

    ''' <summary>
    ''' 共通試験　期別による検索
    ''' </summary>
    ''' <param name="nTerm">期：1/2</param>
    ''' <returns>取得した件数</returns>
    Private Function JKTerm(nTerm As Integer) As Integer
        ' Same structure as JKNittei, with the condition built by MakeJokenTerm from the term
        ' number (1 or 2, from the term buttons).
        Dim cnt As Integer = 0

        Try
            '---------------------------------
            ' カーソルを専用のものに変える
            '
            Me.Focus()
            PlaySoundFile("Click4.wav")
            Me.Cursor = Cursors.Wait
            DoEvents()
            '---------------------------------

            MakeJokenTerm(nTerm)

            ' The count is also the return value, unless an exception occurs before this
            ' assignment, in which case 0 is returned.
            cnt = GetRecords(fgResult)
            ShowRecCount()
            If (0 < cnt) Then
                ' Only a non-empty result moves pb_nSearchTreeIndex forward.
                pb_nSearchTreeIndex = pb_nSearchTreeIndex + 1
            Else
                Me.Cursor = Nothing
                MessageBox.Show("該当するデータが１件もありません。", _
                                "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
            End If
            SetColorSearchTree(pb_nSearchTreeIndex)

        Catch ex As Exception
            Me.Cursor = Nothing
            MessageBox.Show(MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, _
                            "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            '---------------------
            ' カーソルを元に戻す
            '
            JKTerm = cnt
            ' Resets the cursor on every path out of the function.
            Me.Cursor = Nothing
            '---------------------
        End Try
    End Function

#End Region

#Region "大学名を指定する検索"
    ''' <summary>
    ''' Each prefecture button passes its own numeric code and its caption. For example, this one
    ''' passes 11 with its Content, so the list query filters on PrefIndex.PrefCode = 11, and the
    ''' caption is stored in sJKTiikiListPref if rows come back.
    ''' </summary>
    Private Sub btnTiiki北海道_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki北海道.Click
        JKTiikiList(11, CType(sender, Button).Content.ToString)
    End Sub

    ''' <summary>
    ''' The code passed must match PrefIndex.PrefCode for this prefecture, or the list will come
    ''' back empty.
    ''' </summary>
    Private Sub btnTiiki青森_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki青森.Click
        JKTiikiList(21, CType(sender, Button).Content.ToString)
    End Sub

    ''' <summary>
    ''' The codes here are not in button order: this button passes 24 while the next one passes 22.
    ''' </summary>
    Private Sub btnTiiki秋田_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki秋田.Click
        JKTiikiList(24, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki岩手_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki岩手.Click
        JKTiikiList(22, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki宮城_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki宮城.Click
        JKTiikiList(23, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki福島_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki福島.Click
        JKTiikiList(26, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki山形_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki山形.Click
        JKTiikiList(25, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki茨城_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki茨城.Click
        JKTiikiList(31, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki栃木_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki栃木.Click
        JKTiikiList(32, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki群馬_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki群馬.Click
        JKTiikiList(33, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki埼玉_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki埼玉.Click
        JKTiikiList(34, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki千葉_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki千葉.Click
        JKTiikiList(35, CType(sender, Button).Content.ToString)
    End Sub

    ''' <summary>
    ''' Passes code 36 and the caption.
    ''' </summary>
    Private Sub btnTiiki東京_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki東京.Click
        JKTiikiList(36, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki神奈川_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki神奈川.Click
        JKTiikiList(37, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki新潟_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki新潟.Click
        JKTiikiList(41, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki富山_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki富山.Click
        JKTiikiList(42, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki石川_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki石川.Click
        JKTiikiList(43, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki福井_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki福井.Click
        JKTiikiList(44, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki山梨_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki山梨.Click
        JKTiikiList(45, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki長野_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki長野.Click
        JKTiikiList(46, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki岐阜_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki岐阜.Click
        JKTiikiList(47, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki静岡_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki静岡.Click
        JKTiikiList(48, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki愛知_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki愛知.Click
        JKTiikiList(49, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki三重_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki三重.Click
        JKTiikiList(51, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki滋賀_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki滋賀.Click
        JKTiikiList(52, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki京都_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki京都.Click
        JKTiikiList(53, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki大阪_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki大阪.Click
        JKTiikiList(54, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki兵庫_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki兵庫.Click
        JKTiikiList(55, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki奈良_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki奈良.Click
        JKTiikiList(56, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki和歌山_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki和歌山.Click
        JKTiikiList(57, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki鳥取_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki鳥取.Click
        JKTiikiList(61, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki島根_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki島根.Click
        JKTiikiList(62, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki岡山_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki岡山.Click
        JKTiikiList(63, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki広島_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki広島.Click
        JKTiikiList(64, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki山口_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki山口.Click
        JKTiikiList(65, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki徳島_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki徳島.Click
        JKTiikiList(66, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki香川_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki香川.Click
        JKTiikiList(67, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki愛媛_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki愛媛.Click
        JKTiikiList(68, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki高知_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki高知.Click
        JKTiikiList(69, CType(sender, Button).Content.ToString)
    End Sub

    ''' <summary>
    ''' Passes code 71 and the caption.
    ''' </summary>
    Private Sub btnTiiki福岡_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki福岡.Click
        JKTiikiList(71, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki佐賀_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki佐賀.Click
        JKTiikiList(72, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki長崎_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki長崎.Click
        JKTiikiList(73, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki熊本_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki熊本.Click
        JKTiikiList(74, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki大分_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki大分.Click
        JKTiikiList(75, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki宮崎_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki宮崎.Click
        JKTiikiList(76, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki鹿児島_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki鹿児島.Click
        JKTiikiList(77, CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnTiiki沖縄_Click(sender As Object, e As RoutedEventArgs) Handles btnTiiki沖縄.Click
        ' Last prefecture button; passes code 78 with its caption, like the ones above.
        JKTiikiList(78, CType(sender, Button).Content.ToString)
    End Sub

    ''' <summary>
    ''' Picks one of three searches from the list's state. With a prefecture list and nothing
    ''' selected, it searches the whole prefecture. With an item selected, it searches that
    ''' university. With an all-prefecture list and nothing selected, it does nothing.
    ''' </summary>
    Private Sub btnJKTiiki_Click(sender As Object, e As RoutedEventArgs) Handles btnJKTiiki.Click
        Dim sWord As String = ""

        Try
            With lboxJKTiiki
                ' An empty list, including after a rebuild that returned no rows, skips all
                ' searches, so the erased code array is never indexed.
                If (0 < .Items.Count) Then
                    '---------------------------------------------
                    ' 対象大学一覧から大学を選択していない時
                    ' または一覧に都道府県名が表示されている時は、
                    ' 配列に保存している一番上の都道府県のコードを渡す
                    '
                    If (sJKTiikiListPref <> "") Then
                        '-----------------------------------------
                        ' 都道府県名の単一県検索
                        '
                        If (.SelectedIndex < 0) Then
                            ' The tree key is the prefecture caption saved by JKTiikiList, not a
                            ' list item.
                            sWord = sJKTiikiListPref
                            If IsExistSearchTree(">" & sWord) = True Then Exit Sub
                            ' JKChiiki(True) with no university code looks up the PrefCode by
                            ' sJKTiikiListPref.
                            If (JKChiiki(True) <> 0) Then
                                AddSearchTree(">" & sWord)
                            Else
                                RollbackSQLHistory()
                            End If
                        Else
                            ' The key is the displayed university name, so two universities with
                            ' the same name would share one tree key.
                            sWord = .SelectedItem.ToString
                            If IsExistSearchTree(">" & sWord) = True Then Exit Sub
                            ' SelectedIndex reads the code array because JKTiikiList fills the
                            ' list items and the array in the same loop.
                            If (JKChiiki(False, sJKTiikiListUnivCode(.SelectedIndex)) <> 0) Then
                                AddSearchTree(">" & sWord)
                            Else
                                RollbackSQLHistory()
                            End If
                        End If
                    Else
                        '-----------------------------------------
                        ' 大学を指定した検索
                        '
                        If (.SelectedIndex >= 0) Then
                            ' Reached only for the list built by JKTiikiList(-1), where no
                            ' prefecture name is stored, so a selection is required.
                            sWord = .SelectedItem.ToString
                            If IsExistSearchTree(">" & sWord) = True Then Exit Sub
                            ' Same university-code search as in the prefecture branch.
                            If (JKChiiki(False, sJKTiikiListUnivCode(.SelectedIndex)) <> 0) Then
                                AddSearchTree(">" & sWord)
                            Else
                                RollbackSQLHistory()
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show(MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, _
                            "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Refills the prefecture combo with the prefectures of the chosen region, ordered by PrefCode.
    ''' Single quotes are doubled so they cannot end the SQL string. A null selection gives AreaName
    ''' = '', which the query compares like any other name.
    ''' </summary>
    Private Sub cboJKchiiki_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs) Handles cboJKchiiki.SelectionChanged
        Try
            Dim sSQL As String

            sSQL = "SELECT PrefName FROM PrefIndex" & _
                   " WHERE AreaName = '" & Replace(If(cboJKchiiki.SelectedItem Is Nothing, "", cboJKchiiki.SelectedItem.ToString), "'", "''") & "'" & _
                   " AND PrefCode<>99 " & _
                   " ORDER BY PrefCode"
            ' SetJKComboBox runs the query and loads its rows into cboJKTodoufuken.
            Call SetJKComboBox(sSQL, cboJKTodoufuken)
            ' Clears the prefecture text so a prefecture from the previous region is not left
            ' showing.
            cboJKTodoufuken.Text = ""

        Catch ex As Exception
            MessageBox.Show(MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, _
                            "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Loads one row per region into cboJKchiiki. Regions are ordered by the largest PrefCode they
    ''' contain, so a region whose codes run 21 to 26 sorts at 26, ahead of one that runs 31 to 37.
    ''' Rows with PrefCode 99 are left out.
    ''' </summary>
    Private Sub SetChiikiWord()
        Try
            Dim sSQL As String

            sSQL = "SELECT AreaName FROM PrefIndex WHERE PrefCode<>99 GROUP BY AreaName ORDER BY MAX(PrefCode)"
            ' The query builds the region combo that cboJKchiiki_SelectionChanged then reads to
            ' fill the prefecture combo.
            Call SetJKComboBox(sSQL, cboJKchiiki)

        Catch ex As Exception
            MessageBox.Show(MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, _
                            "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Any code of 0 or below lists every prefecture except 99. The caption defaults to empty, so
    ''' sJKTiikiListPref stays empty after this call.
    ''' </summary>
    Private Sub JKInitTiikiList()
        JKTiikiList(-1)
    End Sub

    ''' <summary>
    ''' 地域から大学一覧を作成する
    ''' </summary>
    ''' <param name="nPrefCode">都道府県コード（0以下は全都道府県）</param>
    ''' <param name="sPref">都道府県名</param>
    Private Sub JKTiikiList(nPrefCode As Integer, Optional sPref As String = "")
        ' rec holds the number of rows returned, and the list and code array are sized from it.
        Dim rec As Integer = 0
        Dim sSQL As String = ""

        Try
            ' The connection is owned by this Using block; the data adapter opens it for Fill and
            ' it is disposed when the block ends.
            Using cn As New OleDbConnection
                cn.ConnectionString = CreateDBConnStr()
                '-------------------------------------
                ' SQL文を生成する
                '
                sSQL = "SELECT DISTINCT(UnivIndex.UnivName), UnivIndex.Furigana, UnivIndex.UnivCode, PrefIndex.PrefCode"
                ' Joining MainIndex limits the list to universities that have MainIndex rows.
                ' DISTINCT applies to the whole selected row, so one university with many
                ' MainIndex rows still appears once.
                sSQL = sSQL & " FROM MainIndex, UnivIndex, PrefIndex"
                sSQL = sSQL & " WHERE MainIndex.UnivCode = UnivIndex.UnivCode"
                ' Joining on PrefCode brings in PrefIndex so the prefecture filter and the
                ' ordering can use it.
                sSQL = sSQL & " AND PrefIndex.PrefCode = UnivIndex.PrefCode"
                ' A positive code filters to one prefecture. The integer is concatenated straight
                ' into the SQL, so no quoting is needed.
                If (0 < nPrefCode) Then
                    sSQL = sSQL & " AND PrefIndex.PrefCode = " & nPrefCode
                Else
                    sSQL = sSQL & " AND PrefIndex.PrefCode <> 99"
                End If
                ' Ordering by PrefCode and then Furigana groups the all-prefecture list by
                ' prefecture, with reading order inside each group.
                sSQL = sSQL & " ORDER BY PrefIndex.PrefCode, UnivIndex.Furigana"

                Using oda As New OleDbDataAdapter(sSQL, cn)
                    Dim ds As New DataSet
                    ' Fill puts the result into the DataSet's first table, which the next line
                    ' counts.
                    oda.Fill(ds)
                    rec = ds.Tables(0).Rows.Count

                    With lboxJKTiiki
                        ' The caption is cleared before the rebuild, so an empty result or an
                        ' exception part-way through leaves no stale prefecture name.
                        sJKTiikiListPref = ""
                        .Items.Clear()
                        If (0 < rec) Then
                            Dim w As Integer
                            ' Sizing to rec - 1 gives indices 0 to rec - 1, one slot per list
                            ' item.
                            ReDim sJKTiikiListUnivCode(rec - 1)
                            For w = 0 To (rec - 1)
                                ' Column 0 (UnivName) is shown in the list and column 2 (UnivCode)
                                ' is stored at the same index.
                                .Items.Add(ds.Tables(0).Rows(w).Item(0).ToString)
                                sJKTiikiListUnivCode(w) = ds.Tables(0).Rows(w).Item(2).ToString
                            Next
                            ' The prefecture name is kept only when rows exist, so an empty list
                            ' never has a prefecture name attached.
                            sJKTiikiListPref = sPref
                        Else
                            ' Erase sets the array to Nothing. This is harmless because
                            ' btnJKTiiki_Click does nothing when the list is empty.
                            Erase sJKTiikiListUnivCode
                        End If
                    End With
                End Using
                '----------------------------
                ' 切断
                '
                cn.Close()
                '----------------------------
            End Using
        Catch ex As Exception
            ' A failure here can leave the list partly filled, with sJKTiikiListPref still empty.
            MessageBox.Show(MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, _
                            "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' 一覧から指定した大学を検索する
    ''' </summary>
    ''' <param name="bFlag">都道府県を検索の場合はTrue</param>
    ''' <param name="sUnivCode">大学コード</param>
    ''' <returns>取得した件数</returns>
    Private Function JKChiiki(bFlag As Boolean, Optional sUnivCode As String = "") As Integer
        ' A non-empty university code selects the university condition. Otherwise bFlag chooses
        ' how the prefecture is looked up: from the saved caption when True, or from the region
        ' and prefecture combo text when False.
        Dim cnt As Integer = 0

        Try
            '---------------------------------
            ' カーソルを専用のものに変える
            '
            Me.Focus()
            PlaySoundFile("Click4.wav")
            Me.Cursor = Cursors.Wait
            DoEvents()
            '---------------------------------

            '--------------------------------------------------
            ' SQL文を生成する
            '
            If (sUnivCode <> "") Then
                ' MakeJokenDaigakuName builds the condition from the code alone; bFlag is not used
                ' on this path.
                MakeJokenDaigakuName(sUnivCode)
            Else
                ' Builds a PrefCode lookup whose result goes to GetItemFromSQL and then, together
                ' with bFlag, to MakeJokenChiiki.
                Dim sSQL As String
                sSQL = "SELECT PrefCode FROM PrefIndex"
                If True = bFlag Then
                    ' Matches on the caption saved by JKTiikiList, with single quotes doubled.
                    sSQL = sSQL & " WHERE PrefName = '" & Replace(sJKTiikiListPref, "'", "''") & "'"
                Else
                    ' Both the region and the prefecture name must match, so blank combo text
                    ' matches only rows with empty names.
                    sSQL = sSQL & " WHERE AreaName = '" & Replace(cboJKchiiki.Text, "'", "''") & "'"
                    sSQL = sSQL & " AND PrefName = '" & Replace(cboJKTodoufuken.Text, "'", "''") & "'"
                End If
                ' ORDER BY decides which row comes first if more than one PrefCode matches.
                sSQL = sSQL & " ORDER BY PrefCode"
                '-------------------------------------
                ' 検索条件を設定する
                '
                MakeJokenChiiki(GetItemFromSQL(sSQL), bFlag)
            End If
            ' Everything from here on repeats the count, index and color steps of the other search
            ' functions.
            cnt = GetRecords(fgResult)
            ShowRecCount()
            If (0 < cnt) Then
                ' The index advances only when rows were found.
                pb_nSearchTreeIndex = pb_nSearchTreeIndex + 1
            Else
                ' The cursor is reset before the warning dialog is shown.
                Me.Cursor = Nothing
                MessageBox.Show("該当するデータが１件もありません。", _
                                "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
            End If
            SetColorSearchTree(pb_nSearchTreeIndex)

        Catch ex As Exception
            Me.Cursor = Nothing
            MessageBox.Show(MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, _
                            "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            '---------------------
            ' カーソルを元に戻す
            '
            JKChiiki = cnt
            ' The cursor is restored on every path out; the return value has already been set from
            ' cnt.
            Me.Cursor = Nothing
            '---------------------
        End Try
    End Function
#End Region

#Region "大学名による検索"
    ''' <summary>
    ''' Each initial-sound button passes its own caption to JKDaigaku50List, so the text shown on
    ''' the button is the search key.
    ''' </summary>
    Private Sub btnDaigakuA_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuA.Click
        JKDaigaku50List(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnDaigakuI_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuI.Click
        JKDaigaku50List(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnDaigakuU_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuU.Click
        JKDaigaku50List(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnDaigakuE_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuE.Click
        JKDaigaku50List(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnDaigakuO_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuO.Click
        JKDaigaku50List(CType(sender, Button).Content.ToString)
    End Sub

    ''' <summary>
    ''' Same pattern as the vowel buttons; the caption is the only argument.
    ''' </summary>
    Private Sub btnDaigakuKa_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuKa.Click
        JKDaigaku50List(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnDaigakuKi_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuKi.Click
        JKDaigaku50List(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnDaigakuKu_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuKu.Click
        JKDaigaku50List(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnDaigakuKe_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuKe.Click
        JKDaigaku50List(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnDaigakuKo_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuKo.Click
        JKDaigaku50List(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnDaigakuSa_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuSa.Click
        JKDaigaku50List(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnDaigakuSi_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuSi.Click
        JKDaigaku50List(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnDaigakuSu_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuSu.Click
        JKDaigaku50List(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnDaigakuSe_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuSe.Click
        JKDaigaku50List(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnDaigakuSo_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuSo.Click
        JKDaigaku50List(CType(sender, Button).Content.ToString)
    End Sub

    ''' <summary>
    ''' Last initial-sound button; like the others, it forwards only its caption.
    ''' </summary>
    Private Sub btnDaigakuTa_Click(sender As Object, e As RoutedEventArgs) Handles btnDaigakuTa.Click
        JKDaigaku50List(CType(sender, Button).Content.ToString)
    End Sub

#End Region

End Class
