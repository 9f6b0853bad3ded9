' Drives a three-level category search (top, middle and detail list boxes) backed by the
' BunruiIndex table. SetDaibunruiWord fills the top list, optionally filtered by subject, through
' SetJKListBox. The search button finds the deepest level that has a selection, builds a display
' label, and skips the search if that label is already in the search tree. Otherwise
' JKMondaiNaiyou turns the names into BunruiCode values, builds the condition and fetches records;
' the caller then adds a tree node on success or calls RollbackSQLHistory on an empty result.
' Mouse-up on two of the lists shows a hint tooltip read from the same table, and mouse-leave
' removes it.
Imports System.Data.OleDb
Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Shows a hint only when exactly one item is selected; no selection or a multi-selection
    ''' removes any tooltip. A NULL Hint becomes an empty string through ToString, which also
    ''' removes the tooltip.
    ''' </summary>
    Private Sub lboxJKSyoubunrui_MouseUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles lboxJKSyoubunrui.MouseUp
        Try
            If lboxJKSyoubunrui.SelectedItem Is Nothing Then
                RemoveToolTip(lboxJKSyoubunrui.ToolTip)
            ElseIf lboxJKSyoubunrui.SelectedItems.Count <> 1 Then
                RemoveToolTip(lboxJKSyoubunrui.ToolTip)
            Else
                Using conn As New OleDbConnection
                    conn.ConnectionString = Lanrimex.mdlCommon2.CreateDBConnStr()

                    ' Single quotes in the item text are doubled so that the name stays inside the
                    ' SQL string literal.
                    Dim sSQL As String = "SELECT Hint FROM BunruiIndex WHERE BunruiName2 = '" & lboxJKSyoubunrui.SelectedItem.ToString().Replace("'", "''") & "'"
                    Using adapter As New OleDbDataAdapter(sSQL, conn)
                        Dim set1 As New DataSet
                        adapter.Fill(set1)
                        Dim strHint As String = set1.Tables(0).Rows(0).Item(0).ToString

                        If strHint <> "" Then
                            ' The same pv_tooltipItemHint instance is reused for every hint: its
                            ' content is replaced and it is attached to the list box.
                            With pv_tooltipItemHint
                                .Content = strHint
                                .Visibility = Visibility.Visible
                                .IsOpen = True
                                lboxJKSyoubunrui.ToolTip = pv_tooltipItemHint
                            End With
                        Else
                            RemoveToolTip(lboxJKSyoubunrui.ToolTip)
                        End If
                    End Using
                    conn.Close()
                End Using
            End If

        Catch ex As Exception
            ' The error box shows the method name, "#", the error number, then the description on
            ' a new line. The other handlers in this class use the same format.
            MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
    Private Sub lboxJKSyoubunrui_MouseLeave(sender As Object, e As MouseEventArgs) Handles lboxJKSyoubunrui.MouseLeave
        RemoveToolTip(lboxJKSyoubunrui.ToolTip)
    End Sub
    ''' <summary>
    ''' Only the deepest level with exactly one selected parent is searched, and the level number
    ''' (1, 2 or 3) tells JKMondaiNaiyou which level the words belong to. For example, one top item
    ''' and two middle items select the middle branch with level 2 and both middle names. A
    ''' multi-selection at a level stops the descent to the level below it. With no top item
    ''' selected, nothing happens.
    ''' </summary>
    Private Sub btnJKMondaiNaiyou_Click(sender As Object, e As RoutedEventArgs) Handles btnJKMondaiNaiyou.Click
        Dim sWord() As String = Nothing
        Dim nItemCount As Integer
        Dim strWord As String = ""
        Dim bNOT As Boolean = chkJKMondaiNaiyouNot.IsChecked.Value

        Try
            Select Case lboxJKDaibunrui.SelectedItems.Count
                Case 0
                Case 1
                    Select Case lboxJKCyubunrui.SelectedItems.Count
                        Case 0
                            ReDim sWord(0)
                            sWord(0) = lboxJKDaibunrui.SelectedItem.ToString()
                            ' With NOT checked, a label "A" becomes STR_TREENOT & "A" & ")", so
                            ' the tree shows negated conditions differently from plain ones.
                            strWord = IIf(bNOT, STR_TREENOT, "") & sWord(0) & IIf(bNOT, ")", "")
                            ' The ">"-prefixed label is used both for this duplicate check and for
                            ' AddSearchTree, so the two strings must be built the same way. A
                            ' repeated label exits before any SQL runs.
                            If IsExistSearchTree(">" & strWord) Then Exit Sub
                            ' A zero result from JKMondaiNaiyou counts as False. In that case the
                            ' SQL history is rolled back and no tree node is added.
                            If JKMondaiNaiyou(sWord, 1, bNOT) Then
                                AddSearchTree(">" & strWord)
                            Else
                                RollbackSQLHistory()
                            End If
                        Case 1
                            Select Case lboxJKSyoubunrui.SelectedItems.Count
                                Case 0
                                    ReDim sWord(0)
                                    sWord(0) = lboxJKCyubunrui.SelectedItem.ToString()
                                    strWord = IIf(bNOT, STR_TREENOT, "") & sWord(0) & IIf(bNOT, ")", "")
                                    If IsExistSearchTree(">" & strWord) Then Exit Sub
                                    If JKMondaiNaiyou(sWord, 2, bNOT) Then
                                        AddSearchTree(">" & strWord)
                                    Else
                                        RollbackSQLHistory()
                                    End If
                                Case 1
                                    ReDim sWord(0)
                                    sWord(0) = lboxJKSyoubunrui.SelectedItem.ToString()
                                    strWord = IIf(bNOT, STR_TREENOT, "") & sWord(0) & IIf(bNOT, ")", "")
                                    If IsExistSearchTree(">" & strWord) Then Exit Sub
                                    If JKMondaiNaiyou(sWord, 3, bNOT) Then
                                        AddSearchTree(">" & strWord)
                                    Else
                                        RollbackSQLHistory()
                                    End If
                                Case Else
                                    ' Several selected detail items are all searched at level 3,
                                    ' the same as one item.
                                    ReDim sWord(lboxJKSyoubunrui.SelectedItems.Count - 1)
                                    strWord = ""
                                    For nItemCount = LBound(sWord) To UBound(sWord)
                                        sWord(nItemCount) = lboxJKSyoubunrui.SelectedItems(nItemCount).ToString
                                        ' STR_TREEORSEP goes between names but not after the last
                                        ' one: items X, Y, Z give X sep Y sep Z.
                                        strWord = strWord & sWord(nItemCount) & IIf(nItemCount < UBound(sWord), STR_TREEORSEP, "")
                                    Next
                                    strWord = IIf(bNOT, STR_TREENOT, "") & strWord & IIf(bNOT, ")", "")
                                    If IsExistSearchTree(">" & strWord) Then Exit Sub
                                    If JKMondaiNaiyou(sWord, 3, bNOT) Then
                                        AddSearchTree(">" & strWord)
                                    Else
                                        RollbackSQLHistory()
                                    End If
                            End Select
                        Case Else
                            ReDim sWord(lboxJKCyubunrui.SelectedItems.Count - 1) '0からlboxJKCyubunrui.SelectedItems.Count - 1で確保
                            strWord = ""
                            For nItemCount = LBound(sWord) To UBound(sWord)
                                sWord(nItemCount) = lboxJKCyubunrui.SelectedItems(nItemCount).ToString
                                strWord = strWord & sWord(nItemCount) & IIf(nItemCount < UBound(sWord), STR_TREEORSEP, "")
                            Next
                            strWord = IIf(bNOT, STR_TREENOT, "") & strWord & IIf(bNOT, ")", "")
                            If IsExistSearchTree(">" & strWord) Then Exit Sub
                            If JKMondaiNaiyou(sWord, 2, bNOT) Then
                                AddSearchTree(">" & strWord)
                            Else
                                RollbackSQLHistory()
                            End If
                    End Select
                ' Several top items skip the middle and detail lists entirely and search at level
                ' 1 with every selected top name.
                Case Else
                    ReDim sWord(lboxJKDaibunrui.SelectedItems.Count - 1)
                    strWord = ""
                    For nItemCount = LBound(sWord) To UBound(sWord)
                        sWord(nItemCount) = lboxJKDaibunrui.SelectedItems(nItemCount).ToString
                        strWord = strWord & sWord(nItemCount) & IIf(nItemCount < UBound(sWord), STR_TREEORSEP, "")
                    Next
                    strWord = IIf(bNOT, STR_TREENOT, "") & strWord & IIf(bNOT, ")", "")
                    If IsExistSearchTree(">" & strWord) Then Exit Sub
                    If JKMondaiNaiyou(sWord, 1, bNOT) Then
                        AddSearchTree(">" & strWord)
                    Else
                        RollbackSQLHistory()
                    End If
            End Select
        Catch ex As Exception
            MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub
    ''' <summary>
    ''' Returns the number of records found, which the caller treats as a success flag. Because the
    ''' return value is assigned in Finally, any exception before GetRecords still returns 0, so the
    ''' caller rolls back its SQL history.
    ''' </summary>
    Private Function JKMondaiNaiyou(sWord() As String, nCase As Integer, bNOT As Boolean) As Integer
        Dim nRecCount As Integer = 0
        Dim sSQL As String = ""
        Dim sItem(0) As String

        Try
            Me.Focus()
            PlaySoundFile("Click4.wav")

            ' カーソルをビジー状態にする
            Me.Cursor = Cursors.Wait
            ' Lets the wait cursor appear before the blocking database calls below.
            DoEvents()

            ReDim sItem(UBound(sWord))

            ' Each selected name is looked up on its own to get its BunruiCode. A name with no
            ' matching row leaves an empty string in that slot of sItem.
            For nICount As Integer = LBound(sItem) To UBound(sItem)
                sSQL = "SELECT BunruiCode FROM BunruiIndex WHERE BunruiName2 = '" & sWord(nICount).Replace("'", "''") & "'"
                sItem(nICount) = GetItemFromSQL(sSQL)
            Next

            '検索条件作成
            MakeJokenBunrui(sItem, nCase, bNOT)

            ' GetRecords fills fgResult and returns the row count. ShowRecCount then updates the
            ' displayed count whether or not rows were found.
            nRecCount = GetRecords(fgResult)

            Call ShowRecCount()

            ' The search-tree index moves forward only when rows were found. SetColorSearchTree
            ' runs in both cases, so an empty result recolours the existing index.
            If 0 < nRecCount Then
                pb_nSearchTreeIndex += 1
            Else
                ' The cursor is reset before the message box so that the box is not shown under
                ' the wait cursor.
                Me.Cursor = Nothing
                MessageBox.Show("該当するデータが１件もありません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If

            SetColorSearchTree(pb_nSearchTreeIndex)

        Catch ex As Exception
            Me.Cursor = Nothing
            MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            JKMondaiNaiyou = nRecCount
            Me.Cursor = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the first column of the first row as text. It returns an empty string when there are
    ''' no rows or when the query fails; a failure also shows an error box.
    ''' </summary>
    Private Function GetItemFromSQL(sSQL As String) As String
        Dim strRet As String = ""

        '戻り値：データベースから
        '　　　　読み込んだ項目名
        Try
            Using conn As New OleDbConnection
                conn.ConnectionString = Lanrimex.mdlCommon2.CreateDBConnStr()

                Using adapter As New OleDbDataAdapter(sSQL, conn)
                    Dim set1 As New DataSet
                    adapter.Fill(set1)
                    With set1.Tables(0)
                        If 0 < .Rows.Count Then
                            strRet = If(.Rows(0)(0).ToString, "")
                        End If
                    End With
                End Using
                conn.Close()
            End Using
        Catch ex As Exception
            Me.Cursor = Nothing
            MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Return strRet
    End Function

    ''' <summary>
    ''' Fills the top-level list with BunruiIndex rows whose Lebel is 3, in BunruiCode order. For
    ''' subject codes M and V the checked subject radio adds a grouping filter.
    ''' </summary>
    Private Sub SetDaibunruiWord()
        Dim sSQL As String = ""

        Try
            sSQL = "SELECT BunruiName2 FROM BunruiIndex WHERE Lebel=3 "
            If MY_SUBJECT_CODE = "M" Then
                If rdoKamoku_1.IsChecked Then
                    ' The filter groups codes by thousands: code 1234 gives 734/1000 = 0.734,
                    ' which rounds to 1, and code 2234 rounds to 2.
                    sSQL &= "AND ROUND((BunruiCode - 500)/1000,0) = 1 "
                ElseIf rdoKamoku_2.IsChecked Then
                    sSQL &= "AND ROUND((BunruiCode - 500)/1000,0) = 2 "
                ElseIf rdoKamoku_3.IsChecked Then
                    sSQL &= "AND ROUND((BunruiCode - 500)/1000,0) = 3 "
                ElseIf rdoKamoku_4.IsChecked Then
                    sSQL &= "AND ROUND((BunruiCode - 500)/1000,0) = 4 "
                ElseIf rdoKamoku_5.IsChecked Then
                    sSQL &= "AND ROUND((BunruiCode - 500)/1000,0) = 5 "
                ElseIf rdoKamoku_6.IsChecked Then
                    sSQL &= "AND ROUND((BunruiCode - 500)/1000,0) = 6 "
                ElseIf rdoKamoku_7.IsChecked Then
                    sSQL &= "AND ROUND((BunruiCode - 500)/1000,0) = 7 "
                End If
            End If
            ' For V only three radios filter, and rdoKamoku_4 maps to group 3 rather than 4. If no
            ' listed radio is checked, no group filter is added.
            If MY_SUBJECT_CODE = "V" Then
                If rdoKamoku_1.IsChecked Then
                    sSQL &= "AND ROUND((BunruiCode - 500)/1000,0) = 1 "
                ElseIf rdoKamoku_2.IsChecked Then
                    sSQL &= "AND ROUND((BunruiCode - 500)/1000,0) = 2 "
                ElseIf rdoKamoku_4.IsChecked Then
                    sSQL &= "AND ROUND((BunruiCode - 500)/1000,0) = 3 "
                End If
            End If

            sSQL &= "ORDER BY BunruiCode"
            ' The lower lists are emptied and every list enabled before the top list is reloaded,
            ' so no middle or detail entries from an earlier top choice remain.
            lboxJKCyubunrui.Items.Clear()
            lboxJKSyoubunrui.Items.Clear()
            lboxJKDaibunrui.IsEnabled = True
            lboxJKCyubunrui.IsEnabled = True
            lboxJKSyoubunrui.IsEnabled = True
            Call SetJKListBox(sSQL, lboxJKDaibunrui)
        Catch ex As Exception
            MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the items of the given list with the first column of each result row, in query
    ''' order. Clear runs only after Fill succeeds, so a failed query leaves the old items in place.
    ''' </summary>
    Private Sub SetJKListBox(sSQL As String, lboxJK As ListBox)
        Dim nRec As Integer = 0

        Try
            Using conn As New OleDbConnection
                conn.ConnectionString = Lanrimex.mdlCommon2.CreateDBConnStr()

                Using adapter As New OleDbDataAdapter(sSQL, conn)
                    Dim set1 As New DataSet
                    adapter.Fill(set1)

                    nRec = set1.Tables(0).Rows.Count
                    lboxJK.Items.Clear()
                    If 0 < nRec Then
                        For i As Integer = 0 To nRec - 1
                            lboxJK.Items.Add(set1.Tables(0).Rows(i).Item(0).ToString)
                        Next
                    End If
                End Using
                conn.Close()
            End Using
        Catch ex As Exception
            ' An error whose description contains DB_SEC_E_AUTH_FAILED is swallowed without a
            ' message. Every other error is reported.
            If InStr(Err.Description, "DB_SEC_E_AUTH_FAILED") = 0 Then
                MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Each subject radio reloads the problem list through JKNewBunruiList with a subject key
    ''' string.
    ''' </summary>
    Private Sub rdoJKKamoku1_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles rdoJKKamoku1.Checked
        Call JKNewBunruiList("1")
    End Sub

    Private Sub rdoJKKamoku2_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles rdoJKKamoku2.Checked
        Call JKNewBunruiList("2")
    End Sub

    Private Sub rdoJKKamoku3_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles rdoJKKamoku3.Checked
        Call JKNewBunruiList("3")
    End Sub

    ''' <summary>
    ''' The fourth radio passes "4" only for subject M; any other subject passes "2".
    ''' </summary>
    Private Sub rdoJKKamoku4_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles rdoJKKamoku4.Checked
        If MY_SUBJECT_CODE = "M" Then
            Call JKNewBunruiList("4")
        Else
            Call JKNewBunruiList("2")
        End If
    End Sub

    Private Sub rdoJKKamoku5_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles rdoJKKamoku5.Checked
        Call JKNewBunruiList("5")
    End Sub

    Private Sub rdoJKKamoku6_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles rdoJKKamoku6.Checked
        Call JKNewBunruiList("6")
    End Sub

    ''' <summary>
    ''' The seventh radio passes "9", not "7".
    ''' </summary>
    Private Sub rdoJKKamoku7_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles rdoJKKamoku7.Checked
        Call JKNewBunruiList("9")
    End Sub

    ''' <summary>
    ''' Works like the detail-list hint, except that the name comes from the selected item's
    ''' Content. Items in this list must therefore expose Content rather than be plain strings.
    ''' </summary>
    Private Sub lboxJKNewMondai_MouseUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles lboxJKNewMondai.MouseUp
        Try
            If lboxJKNewMondai.SelectedItem Is Nothing Then
                RemoveToolTip(lboxJKNewMondai.ToolTip)
            ElseIf lboxJKNewMondai.SelectedItems.Count <> 1 Then
                RemoveToolTip(lboxJKNewMondai.ToolTip)
            Else
                Using conn As New OleDbConnection
                    conn.ConnectionString = Lanrimex.mdlCommon2.CreateDBConnStr()

                    Dim sSQL As String = "SELECT Hint FROM BunruiIndex WHERE BunruiName2 = '" & lboxJKNewMondai.SelectedItem.Content.ToString().Replace("'", "''") & "'"
                    Using adapter As New OleDbDataAdapter(sSQL, conn)
                        Dim set1 As New DataSet
                        adapter.Fill(set1)
                        Dim strHint As String = set1.Tables(0).Rows(0).Item(0).ToString

                        If strHint <> "" Then
                            With pv_tooltipItemHint
                                .Content = strHint
                                .Visibility = Visibility.Visible
                                .IsOpen = True
                                lboxJKNewMondai.ToolTip = pv_tooltipItemHint
                            End With
                        Else
                            RemoveToolTip(lboxJKNewMondai.ToolTip)
                        End If
                    End Using
                    conn.Close()
                End Using
            End If

        Catch ex As Exception
            MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Removes the hint when the pointer leaves the list, so the tooltip does not outlive the
    ''' hover.
    ''' </summary>
    Private Sub lboxJKNewMondai_MouseLeave(sender As Object, e As MouseEventArgs) Handles lboxJKNewMondai.MouseLeave
        RemoveToolTip(lboxJKNewMondai.ToolTip)
    End Sub
End Class
