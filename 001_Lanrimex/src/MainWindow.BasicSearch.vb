Option Explicit On
Option Strict On
Option Infer Off
Imports System.Data.OleDb
Imports C1.WPF.RichTextBox
Imports System.Management
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports LinqToXaml

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' 年度で絞り込み検索
    ''' </summary>
    Private Sub btnJKNendoExec_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnJKNendoExec.Click
        Dim nCount As Integer = 0
        
        Try
            Me.Focus()
            Dim isExistFlag As Boolean = False
            For Each checkbox As CheckBox In CType(modeKihon.Content, DependencyObject).DescendantsAndSelf().OfType(Of CheckBox)()
                If checkbox.Name.Substring(0, 10).Equals("chkJKNendo") Then
                    If checkbox.IsChecked = True Then
                        isExistFlag = True
                        Exit For
                    End If
                End If
            Next
            If isExistFlag = False Then
                Return
            End If
            Me.Cursor = Cursors.Wait
            DoEvents()
            
            Dim st As String = "" 'メッセージ用文字列
            Dim sWork As String = "" '単年、開始(Start)
            Dim eWork As String = "" '単年、終了(End)
            Dim lastEnd As Integer = 0 '最後の終了
            Dim beforeEnd As Integer = 0 'その前の終了
            
            Dim bFirst As Boolean = True
            Dim str As String = "MainIndex.NendoCode IN("
            For nendo As Integer = 2000 To CInt(NENDO_NOW)
                For Each checkbox As CheckBox In CType(modeKihon.Content, DependencyObject).DescendantsAndSelf().OfType(Of CheckBox)()
                    If checkbox.Name.Substring(0, 10).Equals("chkJKNendo") AndAlso checkbox.Name.Substring(10).Equals(CStr(nendo)) Then
                        If checkbox.IsChecked = True Then
                            'チェックONの場合
                            If bFirst = True Then
                                bFirst = False
                                str &= CStr(nendo)
                            Else
                                str &= "," & CStr(nendo)
                            End If
                            If sWork = "" Then
                                sWork = Right(CStr(nendo), 2) & "年"
                                beforeEnd = nendo
                            Else
                                eWork = Right(CStr(nendo), 2) & "年"
                                lastEnd = nendo
                            End If
                        Else
                            'チェックOFFの場合
                            If sWork <> "" Then
                                If st = "" Then
                                    st = sWork
                                Else
                                    st &= "・" & sWork
                                End If
                                If eWork <> "" Then
                                    If beforeEnd + 1 < lastEnd Then
                                        st &= "～" & eWork
                                    Else
                                        st &= "・" & eWork
                                    End If
                                End If
                                sWork = ""
                                eWork = ""
                            End If
                        End If
                    End If
                Next checkbox
            Next nendo
            If sWork <> "" Then
                If st = "" Then
                    st = sWork
                Else
                    st &= "・" & sWork
                End If
                If eWork <> "" Then
                    If beforeEnd + 1 < lastEnd Then
                        st &= "～" & eWork
                    Else
                        st &= "・" & eWork
                    End If
                End If
                sWork = ""
                eWork = ""
            End If
            str &= ")"
            
            
            If IsExistSearchTree(">" & st) = True Then
                Return
            End If
            
            'クリック音
            PlaySoundFile("Click4.wav")
            
            If pb_sSQLstringWhere <> "" Then
                pb_sSQLstringWhere &= " AND "
            End If
            pb_sSQLstringWhere &= str
            MakeBaseSQL()
            nCount = GetRecords(fgResult)
            ShowRecCount()
            If 0 < nCount Then
                pb_nSearchTreeIndex += 1
                AddSearchTree(">" & st)
            Else
                RollbackSQLHistory()
                Me.Cursor = Nothing
                MessageBox.Show("該当するデータが１件もありません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If

            SetColorSearchTree(pb_nSearchTreeIndex)
            
        Catch ex As Exception
            Me.Cursor = Nothing
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" & CStr(Err.Number) & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            Me.Cursor = Nothing
            
        End Try
    End Sub

    ''' <summary>
    ''' 公種のチェックを全て解除
    ''' </summary>
    Private Sub btnJKKousyuAllOff_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnJKKousyuAllOff.Click
        Me.Focus()
        PlaySoundFile("Type.wav")
        Me.Cursor = Cursors.Wait
        DoEvents()
        chkJKKousyuSiritu.IsChecked = False
        chkJKKousyuCenter.IsChecked = False
        chkJKKousyuKokuritu.IsChecked = False
        chkJKKousyuKouritu.IsChecked = False
        Me.Cursor = Nothing
    End Sub
    
    ''' <summary>
    ''' 公種で絞り込み検索
    ''' </summary>
    Private Sub btnJKKousyuExec_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnJKKousyuExec.Click
        Dim nCount As Integer = 0
        
        Try
            Me.Focus()
            If chkJKKousyuSiritu.IsChecked = False _
            AndAlso chkJKKousyuCenter.IsChecked = False _
            AndAlso chkJKKousyuKokuritu.IsChecked = False _
            AndAlso chkJKKousyuKouritu.IsChecked = False Then
                Return
            End If
            Me.Cursor = Cursors.Wait
            DoEvents()
            Dim st As String = ""
            Dim str As String = "UnivIndex.KousyuCode IN("
            If chkJKKousyuSiritu.IsChecked = True Then
                If st <> "" Then
                    str &= ","
                    st &= "・"
                End If
                str &= "1"
                st &= "私立"
            End If
            If chkJKKousyuCenter.IsChecked = True Then
                If st <> "" Then
                    str &= ","
                    st &= "・"
                End If
                str &= "0"
                st &= "センター"
            End If
            If chkJKKousyuKokuritu.IsChecked = True Then
                If st <> "" Then
                    str &= ","
                    st &= "・"
                End If
                str &= "2"
                st &= "国立"
            End If
            If chkJKKousyuKouritu.IsChecked = True Then
                If st <> "" Then
                    str &= ","
                    st &= "・"
                End If
                str &= "3"
                st &= "公立"
            End If
            str &= ")"
            
            
            If IsExistSearchTree(">" & st) = True Then
                Return
            End If
            
            'クリック音
            PlaySoundFile("Click4.wav")
            
            If pb_sSQLstringWhere <> "" Then
                pb_sSQLstringWhere &= " AND "
            End If
            pb_sSQLstringWhere &= str
            MakeBaseSQL()
            nCount = GetRecords(fgResult)
            ShowRecCount()
            If 0 < nCount Then
                pb_nSearchTreeIndex += 1
                AddSearchTree(">" & st)
            Else
                RollbackSQLHistory()
                Me.Cursor = Nothing
                MessageBox.Show("該当するデータが１件もありません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If

            SetColorSearchTree(pb_nSearchTreeIndex)
            
        Catch ex As Exception
            Me.Cursor = Nothing
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" & CStr(Err.Number) & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            Me.Cursor = Nothing
            
        End Try
    End Sub

    ''' <summary>
    ''' 編集ありで絞り込み
    ''' </summary>
    Private Sub btnJKHensyuAri_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnJKHensyuAri.Click
        Dim st As String = "編集あり"
        
        If IsExistSearchTree(">" & st) = True Then
            Return
        End If
        
        If JKHensyu(True) = 0 Then
            RollbackSQLHistory()
        Else
            AddSearchTree(">" & st)
        End If
    End Sub

    ''' <summary>
    ''' 編集なしで絞り込み
    ''' </summary>
    Private Sub btnJKHensyuNasi_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnJKHensyuNasi.Click
        Dim st As String = "編集なし"
        
        If IsExistSearchTree(">" & st) = True Then
            Return
        End If
        
        If JKHensyu(False) = 0 Then
            RollbackSQLHistory()
        Else
            AddSearchTree(">" & st)
        End If
    End Sub

    ''' <summary>
    ''' 解答ありで絞り込み
    ''' </summary>
    Private Sub btnJKKaitouAri_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnJKKaitouAri.Click
        Dim st As String = "解答あり"
        
        If IsExistSearchTree(">" & st) = True Then
            Return
        End If
        
        If JKKaitou(True) = 0 Then
            RollbackSQLHistory()
        Else
            AddSearchTree(">" & st)
        End If
    End Sub

    ''' <summary>
    ''' 解答なしで絞り込み
    ''' </summary>
    Private Sub btnJKKaitouNasi_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnJKKaitouNasi.Click
        Dim st As String = "解答なし"
        
        If IsExistSearchTree(">" & st) = True Then
            Return
        End If
        
        If JKKaitou(False) = 0 Then
            RollbackSQLHistory()
        Else
            AddSearchTree(">" & st)
        End If
    End Sub

    ''' <summary>
    ''' メモありで絞り込み
    ''' </summary>
    Private Sub btnJKMemoAri_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnJKMemoAri.Click
        Dim st As String = "メモあり"
        
        If IsExistSearchTree(">" & st) = True Then
            Return
        End If
        
        If JKMemo(True) = 0 Then
            RollbackSQLHistory()
        Else
            AddSearchTree(">" & st)
        End If
    End Sub

    ''' <summary>
    ''' メモなしで絞り込み
    ''' </summary>
    Private Sub btnJKMemoNasi_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnJKMemoNasi.Click
        Dim st As String = "メモなし"
        
        If IsExistSearchTree(">" & st) = True Then
            Return
        End If
        
        If JKMemo(False) = 0 Then
            RollbackSQLHistory()
        Else
            AddSearchTree(">" & st)
        End If
    End Sub

    ''' <summary>
    ''' 編集あり/なしの条件で検索
    ''' </summary>
    Private Function JKHensyu(ByVal bAriNashi As Boolean) As Integer
        JKHensyu = 0
        Dim nCount As Integer = 0
        
        Try
            Me.Focus()
            'クリック音
            PlaySoundFile("Click4.wav")
            
            Me.Cursor = Cursors.Wait
            DoEvents()
            MakeJokenHensyuAriNashi(bAriNashi)
            
            nCount = GetRecords(fgResult)
            ShowRecCount()
            If 0 < nCount Then
                pb_nSearchTreeIndex += 1
            Else
                Me.Cursor = Nothing
                MessageBox.Show("該当するデータが１件もありません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If

            SetColorSearchTree(pb_nSearchTreeIndex)
            
        Catch ex As Exception
            Me.Cursor = Nothing
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" & CStr(Err.Number) & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
            
        Finally
            JKHensyu = nCount
            Me.Cursor = Nothing
            
        End Try
    End Function
    
    ''' <summary>
    ''' 解答あり/なしの条件で検索
    ''' </summary>
    Private Function JKKaitou(ByVal bAriNashi As Boolean) As Integer
        JKKaitou = 0
        Dim nCount As Integer = 0
        
        Try
            Me.Focus()
            'クリック音
            PlaySoundFile("Click4.wav")
            
            Me.Cursor = Cursors.Wait
            DoEvents()
            MakeJokenKaitouAriNashi(bAriNashi)
            
            nCount = GetRecords(fgResult)
            ShowRecCount()
            If 0 < nCount Then
                pb_nSearchTreeIndex += 1
            Else
                Me.Cursor = Nothing
                MessageBox.Show("該当するデータが１件もありません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If

            SetColorSearchTree(pb_nSearchTreeIndex)
            
        Catch ex As Exception
            Me.Cursor = Nothing
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" & CStr(Err.Number) & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
            
        Finally
            JKKaitou = nCount
            Me.Cursor = Nothing
            
        End Try
    End Function
    
    ''' <summary>
    ''' メモあり/なしの条件で検索
    ''' </summary>
    Private Function JKMemo(ByVal bAriNashi As Boolean) As Integer
        JKMemo = 0
        Dim nCount As Integer = 0
        
        Try
            Me.Focus()
            'クリック音
            PlaySoundFile("Click4.wav")
            
            Me.Cursor = Cursors.Wait
            DoEvents()
            MakeJokenMemoAriNashi(bAriNashi)
            
            nCount = GetRecords(fgResult)
            ShowRecCount()
            If 0 < nCount Then
                pb_nSearchTreeIndex += 1
            Else
                Me.Cursor = Nothing
                MessageBox.Show("該当するデータが１件もありません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If

            SetColorSearchTree(pb_nSearchTreeIndex)
            
        Catch ex As Exception
            Me.Cursor = Nothing
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" & CStr(Err.Number) & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
            
        Finally
            JKMemo = nCount
            Me.Cursor = Nothing
            
        End Try
    End Function
    
    
    Private Sub rdoKamoku_1_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles rdoKamoku_1.Checked
        SetDaibunruiWord()
    End Sub

    Private Sub rdoKamoku_2_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles rdoKamoku_2.Checked
        SetDaibunruiWord()
    End Sub

    Private Sub rdoKamoku_3_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles rdoKamoku_3.Checked
        SetDaibunruiWord()
    End Sub

    Private Sub rdoKamoku_4_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles rdoKamoku_4.Checked
        SetDaibunruiWord()
    End Sub

    Private Sub rdoKamoku_5_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles rdoKamoku_5.Checked
        SetDaibunruiWord()
    End Sub

    Private Sub rdoKamoku_6_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles rdoKamoku_6.Checked
        SetDaibunruiWord()
    End Sub

    Private Sub rdoKamoku_7_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles rdoKamoku_7.Checked
        SetDaibunruiWord()
    End Sub


    Private Sub lboxJKDaibunrui_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles lboxJKDaibunrui.SelectionChanged
        Dim sSQL As String = ""
        
        Try
            lboxJKCyubunrui.Items.Clear()
            lboxJKSyoubunrui.Items.Clear()
            Dim nCount As Integer = lboxJKDaibunrui.SelectedItems.Count
            Select Case nCount
                Case 1
                    lboxJKCyubunrui.IsEnabled = True
                    lboxJKSyoubunrui.IsEnabled = True
                    
                Case Else
                    lboxJKCyubunrui.IsEnabled = False
                    lboxJKSyoubunrui.IsEnabled = False
                    Return
                    
            End Select
            
            sSQL = "SELECT DaiBunruiCode FROM BunruiIndex WHERE BunruiName2 = '" & Replace(lboxJKDaibunrui.SelectedItem.ToString(), "'", "''") & "'"

            sSQL = "SELECT BunruiName2" _
            & " FROM BunruiIndex WHERE Lebel=2" _
            & " AND DaiBunruiCode = " & GetItemFromSQL(sSQL) _
            & " ORDER BY BunruiCode"
            
            SetJKListBox(sSQL, lboxJKCyubunrui)
            
            
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" & CStr(Err.Number) & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
        
    End Sub

    Private Sub lboxJKDaibunrui_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles lboxJKDaibunrui.MouseUp
        Try
            Dim crnt_tooltip As Object
        
            If lboxJKDaibunrui.SelectedItem Is Nothing Then
                With lboxJKDaibunrui
                    crnt_tooltip = .ToolTip
                    RemoveToolTip(crnt_tooltip)
                    .ToolTip = crnt_tooltip
                End With
                Return
            End If
        
            Dim nCount As Integer = Me.lboxJKDaibunrui.SelectedItems.Count
            Select Case nCount
                Case 1
                    'OK

                Case Else
                    With lboxJKDaibunrui
                        crnt_tooltip = .ToolTip
                        RemoveToolTip(crnt_tooltip)
                        .ToolTip = crnt_tooltip
                    End With
                    Return

            End Select

        
            Using cn As OleDbConnection = New OleDbConnection
                cn.ConnectionString = CreateDBConnStr()
                Dim sSql As String = "SELECT Hint FROM BunruiIndex WHERE BunruiName2 = ?"
                Using da As OleDbDataAdapter = New OleDbDataAdapter(sSql, cn)
                    da.SelectCommand.Parameters.AddWithValue("@BunruiName2", lboxJKDaibunrui.SelectedItem.ToString())
                    Dim ds As DataSet = New DataSet()
                    da.Fill(ds)
                    Dim sHint As String = ds.Tables(0).Rows(0).Item(0).ToString()
                    If sHint <> "" Then
                        With pv_tooltipItemHint
                            .Content = sHint
                            .Visibility = Visibility.Visible
                            .IsOpen = True
                        End With
                        lboxJKDaibunrui.ToolTip = pv_tooltipItemHint
                    Else
                        With lboxJKDaibunrui
                            crnt_tooltip = .ToolTip
                            RemoveToolTip(crnt_tooltip)
                            .ToolTip = crnt_tooltip
                        End With
                    End If
                End Using
                cn.Close()
            End Using

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" & CStr(Err.Number) & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub lboxJKDaibunrui_MouseLeave(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles lboxJKDaibunrui.MouseLeave
        With lboxJKDaibunrui
            Dim crnt_tooltip As Object = .ToolTip
            RemoveToolTip(crnt_tooltip)
            .ToolTip = crnt_tooltip
        End With
    End Sub
    
    Private Sub lboxJKCyubunrui_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles lboxJKCyubunrui.SelectionChanged
        Dim sSQL As String = ""
        
        Try
            lboxJKSyoubunrui.Items.Clear()
            Dim nCount As Integer = lboxJKCyubunrui.SelectedItems.Count
            Select Case nCount
                Case 1
                    lboxJKSyoubunrui.IsEnabled = True
                    
                Case Else
                    lboxJKSyoubunrui.IsEnabled = False
                    Return
                    
            End Select
            
            sSQL = "SELECT ChuBunruiCode FROM BunruiIndex WHERE BunruiName2 = '" & Replace(lboxJKCyubunrui.SelectedItem.ToString(), "'", "''") & "'"

            sSQL = "SELECT BunruiName2" _
            & " FROM BunruiIndex WHERE Lebel=1" _
            & " AND ChuBunruiCode = " & GetItemFromSQL(sSQL) _
            & " ORDER BY BunruiCode"
            
            SetJKListBox(sSQL, lboxJKSyoubunrui)
            
            
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" & CStr(Err.Number) & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
        
    End Sub

    Private Sub lboxJKCyubunrui_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles lboxJKCyubunrui.MouseUp
        Try
            Dim crnt_tooltip As Object
        
            If lboxJKCyubunrui.SelectedItem Is Nothing Then
                With lboxJKCyubunrui
                    crnt_tooltip = .ToolTip
                    RemoveToolTip(crnt_tooltip)
                    .ToolTip = crnt_tooltip
                End With
                Return
            End If
        
            Dim nCount As Integer = Me.lboxJKCyubunrui.SelectedItems.Count
            Select Case nCount
                Case 1
                    'OK

                Case Else
                    With lboxJKCyubunrui
                        crnt_tooltip = .ToolTip
                        RemoveToolTip(crnt_tooltip)
                        .ToolTip = crnt_tooltip
                    End With
                    Return

            End Select

        
            Using cn As OleDbConnection = New OleDbConnection
                cn.ConnectionString = CreateDBConnStr()
                Dim sSql As String = "SELECT Hint FROM BunruiIndex WHERE BunruiName2 = ?"
                Using da As OleDbDataAdapter = New OleDbDataAdapter(sSql, cn)
                    da.SelectCommand.Parameters.AddWithValue("@BunruiName2", lboxJKCyubunrui.SelectedItem.ToString())
                    Dim ds As DataSet = New DataSet()
                    da.Fill(ds)
                    Dim sHint As String = ds.Tables(0).Rows(0).Item(0).ToString()
                    If sHint <> "" Then
                        With pv_tooltipItemHint
                            .Content = sHint
                            .Visibility = Visibility.Visible
                            .IsOpen = True
                        End With
                        lboxJKCyubunrui.ToolTip = pv_tooltipItemHint
                    Else
                        With lboxJKCyubunrui
                            crnt_tooltip = .ToolTip
                            RemoveToolTip(crnt_tooltip)
                            .ToolTip = crnt_tooltip
                        End With
                    End If
                End Using
                cn.Close()
            End Using

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" & CStr(Err.Number) & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub lboxJKCyubunrui_MouseLeave(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles lboxJKCyubunrui.MouseLeave
        With lboxJKCyubunrui
            Dim crnt_tooltip As Object = .ToolTip
            RemoveToolTip(crnt_tooltip)
            .ToolTip = crnt_tooltip
        End With
    End Sub
    
End Class
