' Drives the main window's preview pane. Toolbar buttons open a PDF or document for the active
' grid's row. Three lock buttons switch the rich text box and two text boxes between read-only and
' editable, and focus loss sends edits to the Update methods. ShowPreview calls ClearPreview,
' reads one row for a file ID and daimon ID, and fills the detail fields, loading the rich text
' only when a user setting and a per-letter data directory allow it. Context-menu handlers wrap
' the rich text box's undo and clipboard commands. The shared state read here is pv_nActiveGrid
' and pv_bClosingForm.
Option Explicit On

Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports C1.WPF.RichTextBox
Imports C1.WPF.RichTextBox.Documents

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Tooltip texts for the three lock buttons. Each tooltip describes what the next click will
    ''' do: TIPS_BTNLOCK is shown while a box is read-only and TIPS_BTNUNLOCK while it is editable.
    ''' </summary>
    Private Const TIPS_BTNLOCK = "書き込み可能にします"
    Private Const TIPS_BTNUNLOCK = "書き込み不可にします"

    ''' <summary>
    ''' Opens a PDF for the active grid. A pv_nActiveGrid of 0 picks fgResult and 1 picks fgWel. Any
    ''' other value, or an empty chosen grid, does nothing.
    ''' </summary>
    Private Sub btnDispPDF_Click(sender As Object, e As RoutedEventArgs) Handles btnDispPDF.Click

        Try
            Me.Focus()

            PlaySoundFile("Type.wav")

            ' The Rows.Count guards keep OpenFile from running on an empty grid.
            Select Case pv_nActiveGrid

                Case 0 ' Result Grid
                    If 0 < fgResult.Rows.Count Then
                        OpenFile("PDF", fgResult, False)
                    End If

                Case 1 ' Welcome Grid
                    If 0 < fgWel.Rows.Count Then
                        OpenFile("PDF", fgWel, False)
                    End If

            End Select

        Catch ex As Exception
            '   メッセージ表示
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)

        End Try

    End Sub

    ''' <summary>
    ''' Uses the same grid routing as btnDispPDF_Click but calls OpenDocFile, passing True as the
    ''' second argument.
    ''' </summary>
    Private Sub btnKaitou_Click(sender As Object, e As RoutedEventArgs) Handles btnKaitou.Click

        Try
            Me.Focus()

            PlaySoundFile("Type.wav")

            Select Case pv_nActiveGrid

                Case 0 ' Result Grid
                    If 0 < fgResult.Rows.Count Then
                        OpenDocFile(fgResult, True, False)
                    End If

                Case 1 ' Welcome Grid
                    If 0 < fgWel.Rows.Count Then
                        OpenDocFile(fgWel, True, False)
                    End If

            End Select

        Catch ex As Exception
            '   メッセージ表示
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)

        End Try

    End Sub

    ''' <summary>
    ''' Identical to btnKaitou_Click except that False is passed as OpenDocFile's second argument.
    ''' </summary>
    Private Sub btnMondai_Click(sender As Object, e As RoutedEventArgs) Handles btnMondai.Click

        Try
            Me.Focus()

            PlaySoundFile("Type.wav")

            Select Case pv_nActiveGrid

                Case 0 ' Result Grid
                    If 0 < fgResult.Rows.Count Then
                        OpenDocFile(fgResult, False, False)
                    End If

                Case 1 ' Welcome Grid
                    If 0 < fgWel.Rows.Count Then
                        OpenDocFile(fgWel, False, False)
                    End If

            End Select

        Catch ex As Exception
            '   メッセージ表示
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)

        End Try

    End Sub

    ''' <summary>
    ''' Both this button and a double-click on rtxtKaniHyouji call MenuEMaxMin_PerformClick, so the
    ''' resize behaviour is shared.
    ''' </summary>
    Private Sub btnSizeKaniHyouji_Click(sender As Object, e As RoutedEventArgs) Handles btnSizeKaniHyouji.Click

        Try
            Me.Focus()

            PlaySoundFile("Type.wav")

            MenuEMaxMin_PerformClick()

        Catch ex As Exception
            '   メッセージ表示
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)

        End Try

    End Sub

    ''' <summary>
    ''' Switches rtxtKaniHyouji between read-only and editable. The branch tests the state before
    ''' the flip at the end, so it sets up the state being entered. A read-only box becomes editable
    ''' with button content "1", the unlock tooltip and a light yellow background. An editable box
    ''' goes back to an empty button, the lock tooltip and white.
    ''' </summary>
    Private Sub btnLockKaniHyouji_Click(sender As Object, e As RoutedEventArgs) Handles btnLockKaniHyouji.Click

        Try
            Me.Focus()

            PlaySoundFile("Type.wav")

            With Me.btnLockKaniHyouji
                If rtxtKaniHyouji.IsReadOnly Then
                    .Content = "1"
                    .ToolTip = TIPS_BTNUNLOCK
                    ' The WPF brush needs a System.Windows.Media.Color, so the System.Drawing
                    ' color is rebuilt from its R, G and B bytes. FromRgb makes the result fully
                    ' opaque.
                    rtxtKaniHyouji.Background = _
                    New  _
                        System.Windows.Media.SolidColorBrush( _
                        System.Windows.Media.Color.FromRgb( _
                                    System.Drawing.Color.LightYellow.R, _
                                    System.Drawing.Color.LightYellow.G, _
                                    System.Drawing.Color.LightYellow.B))
                Else
                    .Content = ""
                    .ToolTip = TIPS_BTNLOCK
                    rtxtKaniHyouji.Background = _
                    New  _
                        System.Windows.Media.SolidColorBrush( _
                        System.Windows.Media.Color.FromRgb( _
                                    System.Drawing.Color.White.R, _
                                    System.Drawing.Color.White.G, _
                                    System.Drawing.Color.White.B))
                End If
            End With

            ' The flip must stay after the With block, because the block reads IsReadOnly to
            ' choose which visuals to apply.
            rtxtKaniHyouji.IsReadOnly = Not rtxtKaniHyouji.IsReadOnly

        Catch ex As Exception
            '   メッセージ表示
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)

        End Try

    End Sub

    ''' <summary>
    ''' Same pattern as btnLockKaniHyouji_Click, applied to txtBikou and its button.
    ''' </summary>
    Private Sub btnLockBikou_Click(sender As Object, e As RoutedEventArgs) Handles btnLockBikou.Click

        Try
            Me.Focus()

            PlaySoundFile("Type.wav")

            With Me.btnLockBikou
                If txtBikou.IsReadOnly Then
                    .Content = "1"
                    .ToolTip = TIPS_BTNUNLOCK
                    txtBikou.Background = _
                    New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb( _
                                    System.Drawing.Color.LightYellow.R, _
                                    System.Drawing.Color.LightYellow.G, _
                                    System.Drawing.Color.LightYellow.B))
                Else
                    .Content = ""
                    .ToolTip = TIPS_BTNLOCK
                    txtBikou.Background = _
                    New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb( _
                                    System.Drawing.Color.White.R, _
                                    System.Drawing.Color.White.G, _
                                    System.Drawing.Color.White.B))
                End If
            End With

            ' The flip comes last for the same reason as in the rich text handler.
            txtBikou.IsReadOnly = Not txtBikou.IsReadOnly

        Catch ex As Exception
            '   メッセージ表示
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)

        End Try

    End Sub

    ''' <summary>
    ''' Same pattern again, applied to txtMemo and btnLockMemo.
    ''' </summary>
    Private Sub btnLockMemo_Click(sender As Object, e As RoutedEventArgs) Handles btnLockMemo.Click
        Try
            Me.Focus()

            PlaySoundFile("Type.wav")

            With Me.btnLockMemo
                If txtMemo.IsReadOnly Then
                    .Content = "1"
                    .ToolTip = TIPS_BTNUNLOCK
                    txtMemo.Background =
                    New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(
                                    System.Drawing.Color.LightYellow.R,
                                    System.Drawing.Color.LightYellow.G,
                                    System.Drawing.Color.LightYellow.B))
                Else
                    .Content = ""
                    .ToolTip = TIPS_BTNLOCK
                    txtMemo.Background =
                    New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(
                                    System.Drawing.Color.White.R,
                                    System.Drawing.Color.White.G,
                                    System.Drawing.Color.White.B))
                End If
            End With

            ' The flip comes last so the branch above sees the state from before the click.
            txtMemo.IsReadOnly = Not txtMemo.IsReadOnly

        Catch ex As Exception
            '   メッセージ表示
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)

        End Try

    End Sub

    ''' <summary>
    ''' UpdateBikou runs on every focus loss, even when the box is read-only or unchanged.
    ''' </summary>
    Private Sub txtBikou_LostFocus(sender As Object, e As RoutedEventArgs) Handles txtBikou.LostFocus
        UpdateBikou()
    End Sub

    ''' <summary>
    ''' UpdateMemo is called on every focus loss in the same way, with no closing-form guard.
    ''' </summary>
    Private Sub txtMemo_LostFocus(sender As Object, e As RoutedEventArgs) Handles txtMemo.LostFocus
        UpdateMemo()
    End Sub

    ''' <summary>
    ''' Saving is skipped while pv_bClosingForm is set, because focus loss during closing comes from
    ''' the window shutting down, not from the user leaving the box.
    ''' </summary>
    Private Sub rtxtKaniHyouji_LostFocus(sender As Object, e As RoutedEventArgs) Handles rtxtKaniHyouji.LostFocus
        If pv_bClosingForm Then
            ' システムからのLostFocusなので、何もしない
        Else
            ' テキスト更新
            UpdateKaniHyouji()
        End If

    End Sub

    ''' <summary>
    ''' A double-click on the preview text runs the same size action as btnSizeKaniHyouji.
    ''' </summary>
    Private Sub rtxtKaniHyouji_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles rtxtKaniHyouji.MouseDoubleClick

        '   サイズ設定
        MenuEMaxMin_PerformClick()

    End Sub

    ''' <summary>
    ''' Enabled states are recomputed every time the menu opens, because read-only state, selection
    ''' and clipboard contents can all change between openings.
    ''' </summary>
    Private Sub rtxtKaniHyouji_ContextMenuOpening(sender As Object, e As ContextMenuEventArgs) Handles rtxtKaniHyouji.ContextMenuOpening
        With rtxtKaniHyouji
            ' Undo, Cut, Paste and Delete need a writable box. Copy needs only a selection.
            ContextMenuKaniHyouji_Undo.IsEnabled = ((Not .IsReadOnly) And .DocumentHistory.CanUndo)
            ContextMenuKaniHyouji_Cut.IsEnabled = ((Not .IsReadOnly) And (0 < .SelectionLength))
            ContextMenuKaniHyouji_Copy.IsEnabled = (0 < .SelectionLength)
            ' Paste is offered only when the clipboard holds data in the text format.
            ContextMenuKaniHyouji_Paste.IsEnabled = ((Not .IsReadOnly) And (Clipboard.ContainsData(DataFormats.Text)))
            ContextMenuKaniHyouji_Delete.IsEnabled = ((Not .IsReadOnly) And (0 < .SelectionLength))
            ' Select All is disabled when the whole text is already selected. It is also disabled
            ' when the text is empty, since 0 < 0 is false.
            ContextMenuKaniHyouji_SelectAll.IsEnabled = (.SelectionLength < .Text.Length)
        End With

    End Sub

    ''' <summary>
    ''' The IsReadOnly checks in Undo, Cut and Paste repeat the opening handler's test, so the
    ''' command stays blocked while the box is locked even if the item is reached.
    ''' </summary>
    Private Sub ContextMenuKaniHyouji_Undo_Click(sender As Object, e As RoutedEventArgs) Handles ContextMenuKaniHyouji_Undo.Click

        With rtxtKaniHyouji
            If Not .IsReadOnly Then
                .DocumentHistory.Undo()
            End If
        End With

    End Sub

    Private Sub ContextMenuKaniHyouji_Cut_Click(sender As Object, e As RoutedEventArgs) Handles ContextMenuKaniHyouji_Cut.Click

        With rtxtKaniHyouji
            If Not .IsReadOnly Then
                .ClipboardCut()
            End If
        End With

    End Sub

    ''' <summary>
    ''' Copying leaves the text unchanged, so no read-only check is needed.
    ''' </summary>
    Private Sub ContextMenuKaniHyouji_Copy_Click(sender As Object, e As RoutedEventArgs) Handles ContextMenuKaniHyouji_Copy.Click

        rtxtKaniHyouji.ClipboardCopy()

    End Sub

    Private Sub ContextMenuKaniHyouji_Paste_Click(sender As Object, e As RoutedEventArgs) Handles ContextMenuKaniHyouji_Paste.Click

        With rtxtKaniHyouji
            If Not .IsReadOnly Then
                .ClipboardPaste()
            End If
        End With

    End Sub

    ''' <summary>
    ''' Replacing the selection with an empty string deletes it. The opening handler enables this
    ''' item only for a writable box with a selection.
    ''' </summary>
    Private Sub ContextMenuKaniHyouji_Delete_Click(sender As Object, e As RoutedEventArgs) Handles ContextMenuKaniHyouji_Delete.Click

        rtxtKaniHyouji.SelectedText = String.Empty

    End Sub

    Private Sub ContextMenuKaniHyouji_SelectAll_Click(sender As Object, e As RoutedEventArgs) Handles ContextMenuKaniHyouji_SelectAll.Click

        rtxtKaniHyouji.SelectAll()

    End Sub

    ''' <summary>
    ''' Blanks every preview field, including the title, the source text and the highlight keyword.
    ''' </summary>
    Private Sub ClearPreview()

        '---------------------------------------------------------------------------------------
        ' Proc      : Previewをクリア
        ' Create    : 2013.07.23
        '---------------------------------------------------------------------------------------

        txtPreTitle.Text = ""

        Me.rtxtKaniHyouji.Text = ""
        ' The keyword is cleared as well as the text, so an old highlight term is not applied to
        ' text loaded later.
        Me.KaniHyouji_SetKeyword("")
        Me.txtNittei.Text = ""
        Me.txtGakubu.Text = ""
        Me.txtNanido.Text = ""
        Me.txtKaitoHousiki.Text = ""
        Me.txtBunrui1.Text = ""
        Me.txtBunrui2.Text = ""
        Me.txtBunrui3.Text = ""
        Me.txtBunrui4.Text = ""
        Me.txtBunrui5.Text = ""
        Me.txtBunrui6.Text = ""
        Me.txtBunrui7.Text = ""
        Me.txtBunrui8.Text = ""
        Me.txtBikou.Text = ""
        Me.txtMemo.Text = ""
        Me.txtSourceText.Text = ""

    End Sub
    '----
    Private Sub ShowPreview(ByVal nFileID As Integer, ByVal nDaimonID As Integer)

        '---------------------------------------------------------------------------------------
        ' Proc      : プレビュー表示
        ' Create    : 2013.07.23
        '---------------------------------------------------------------------------------------

        Dim sSql$
        ' oDs receives the query result. oRow points at its first row while the fields are filled.
        Dim oDs As DataSet
        Dim oRow As DataRow

        Try

            ' Clearing first means that if the query finds no row, or throws, the pane stays blank
            ' rather than showing the previously selected question.
            Me.ClearPreview()

            Using oConn As New OleDbConnection

                oConn.ConnectionString = CreateDBConnStr()

                ' The trailing numbers are column ordinals read below through oRow.Item. Inserting
                ' or reordering a selected column shifts every index after it.
                sSql = "SELECT MainIndex.DaimonNo"                               '0
                sSql = sSql & ",FileIndex.NitteiInfo"                            '1
                sSql = sSql & ",FileIndex.GakubuInfo"                            '2
                sSql = sSql & ",NanidoIndex.NanidoName"                          '3
                sSql = sSql & ",KaihouIndex.KaihouName"                          '4
                sSql = sSql & ",BunruiIndex.BunruiName"                          '5
                sSql = sSql & ",BunruiIndex_1.BunruiName"                        '6
                sSql = sSql & ",BunruiIndex_2.BunruiName"                        '7
                sSql = sSql & ",BunruiIndex_3.BunruiName"                        '8
                sSql = sSql & ",BunruiIndex_4.BunruiName"                        '9
                sSql = sSql & ",BunruiIndex_5.BunruiName"                        '10
                sSql = sSql & ",BunruiIndex_6.BunruiName"                        '11
                sSql = sSql & ",BunruiIndex_7.BunruiName"                        '12
                sSql = sSql & ",MainIndex.MainMemo"                              '13
                sSql = sSql & ",FileIndex.NyushiInfo"                            '14
                sSql = sSql & ",MainIndex.ExamText"                              '15
                sSql = sSql & ",MainIndex.ExtraMemo"                             '16
                sSql = sSql & ",UnivName"                                        '17
                sSql = sSql & ",MainIndex.SourceText"                            '18
                sSql = sSql & " FROM preView"
                ' Both IDs are Integer parameters, so only numbers are concatenated into the WHERE
                ' clause.
                sSql = sSql & " WHERE MainIndex.FileID = " & nFileID
                sSql = sSql & " AND MainIndex.DaimonID = " & nDaimonID

                ' Fill opens the closed connection for the query and closes it afterwards, so the
                ' code never calls Open.
                Using oSqlDAdp As New OleDbDataAdapter(sSql, oConn)
                    oDs = New DataSet
                    oSqlDAdp.Fill(oDs)

                    ' Only the first matching row is used. With no match, every field keeps the
                    ' empty value set by ClearPreview.
                    If 0 < oDs.Tables(0).Rows.Count Then
                        oRow = oDs.Tables(0).Rows(0)
                        ' Appending "" makes a DBNull column come out as an empty string before it
                        ' is assigned to Text.
                        Me.txtNittei.Text = oRow.Item(1) & ""
                        Me.txtGakubu.Text = oRow.Item(2) & ""
                        Me.txtNanido.Text = oRow.Item(3) & ""
                        Me.txtKaitoHousiki.Text = oRow.Item(4) & ""
                        Me.txtBunrui1.Text = oRow.Item(5) & ""
                        Me.txtBunrui2.Text = oRow.Item(6) & ""
                        Me.txtBunrui3.Text = oRow.Item(7) & ""
                        Me.txtBunrui4.Text = oRow.Item(8) & ""
                        Me.txtBunrui5.Text = oRow.Item(9) & ""
                        Me.txtBunrui6.Text = oRow.Item(10) & ""
                        Me.txtBunrui7.Text = oRow.Item(11) & ""
                        Me.txtBunrui8.Text = oRow.Item(12) & ""
                        ' Only the memo is trimmed. The other fields show their column values
                        ' unchanged.
                        Me.txtMemo.Text = Trim(oRow.Item(13) & "")
                        ' The title is column 0 (DaimonNo), a space and column 17 (UnivName). For
                        ' example, "A1" and "X" give "A1 X".
                        Me.txtPreTitle.Text = oRow.Item(0) & " " & oRow.Item(17)

                        ' Column 16 (ExtraMemo) fills txtBikou, and column 18 (SourceText) fills
                        ' txtSourceText on the next line.
                        Me.txtBikou.Text = oRow.Item(16) & ""

                        Me.txtSourceText.Text = oRow.Item(18) & ""

                        '   簡易表示
                        If LanrimexUserSettings.Instance.zenbunKensakuPreview.ToLower = "Normal".ToLower Then
                            ' This block runs only when zenbunKensakuPreview equals "Normal",
                            ' ignoring case. For any other setting, rtxtKaniHyouji stays as
                            ' ClearPreview left it.
                            Dim strTmp As String = ""

                            ' Column 15 (ExamText) is trimmed, so whitespace-only text counts as
                            ' no text and only clears the keyword.
                            strTmp = Trim(oRow.Item(15) & "")

                            '   新方式テキストなし
                            If strTmp = "" Then
                                '   簡易表示のキーワードをなしにする
                                Me.KaniHyouji_SetKeyword("")
                            Else
                                ' A space is appended before Substring so that an empty DaimonNo
                                ' does not throw. It then yields " ", which matches no letter and
                                ' leads to the clearing branch.
                                Dim sPrefix As String = (oRow.Item(0) & " ").Substring(0, 1)

                                If (sPrefix = "V" AndAlso LanrimexCommonSettings.Instance.dataDir(19) <> "") OrElse _
                                   (sPrefix = "U" AndAlso LanrimexCommonSettings.Instance.dataDir(18) <> "") OrElse _
                                   (sPrefix = "T" AndAlso LanrimexCommonSettings.Instance.dataDir(17) <> "") OrElse _
                                   (sPrefix = "S" AndAlso LanrimexCommonSettings.Instance.dataDir(16) <> "") OrElse _
                                   (sPrefix = "R" AndAlso LanrimexCommonSettings.Instance.dataDir(15) <> "") OrElse _
                                   (sPrefix = "Q" AndAlso LanrimexCommonSettings.Instance.dataDir(14) <> "") OrElse _
                                   (sPrefix = "P" AndAlso LanrimexCommonSettings.Instance.dataDir(13) <> "") OrElse _
                                   (sPrefix = "N" AndAlso LanrimexCommonSettings.Instance.dataDir(12) <> "") OrElse _
                                   (sPrefix = "M" AndAlso LanrimexCommonSettings.Instance.dataDir(11) <> "") OrElse _
                                   (sPrefix = "L" AndAlso LanrimexCommonSettings.Instance.dataDir(10) <> "") OrElse _
                                   (sPrefix = "K" AndAlso LanrimexCommonSettings.Instance.dataDir(9) <> "") OrElse _
                                   (sPrefix = "J" AndAlso LanrimexCommonSettings.Instance.dataDir(8) <> "") OrElse _
                                   (sPrefix = "H" AndAlso LanrimexCommonSettings.Instance.dataDir(7) <> "") OrElse _
                                   (sPrefix = "G" AndAlso LanrimexCommonSettings.Instance.dataDir(6) <> "") OrElse _
                                   (sPrefix = "F" AndAlso LanrimexCommonSettings.Instance.dataDir(5) <> "") OrElse _
                                   (sPrefix = "E" AndAlso LanrimexCommonSettings.Instance.dataDir(4) <> "") OrElse _
                                   (sPrefix = "D" AndAlso LanrimexCommonSettings.Instance.dataDir(3) <> "") OrElse _
                                   (sPrefix = "C" AndAlso LanrimexCommonSettings.Instance.dataDir(2) <> "") OrElse _
                                   (sPrefix = "B" AndAlso LanrimexCommonSettings.Instance.dataDir(1) <> "") OrElse _
                                   (sPrefix = "A" AndAlso LanrimexCommonSettings.Instance.dataDir(0) <> "") Then
                                    '   簡易表示
                                    With Me.rtxtKaniHyouji
                                        ' ScrollIntoView at ContentStart returns the view to the
                                        ' top, since the previous text may have been scrolled
                                        ' down.
                                        .Text = strTmp
                                        .ScrollIntoView(.Document.ContentStart)
                                    End With
                                    ' Highlighting runs after the new text is in place, so it
                                    ' applies to this question's text.
                                    Call KaniHyouji_HilightKeyword()
                                Else
                                    '   簡易表示をクリア
                                    With Me.rtxtKaniHyouji
                                        ' When the letter's data directory is empty, the text and
                                        ' the keyword are both cleared, leaving no highlight.
                                        .Text = ""
                                        .ScrollIntoView(.Document.ContentStart)
                                    End With
                                    Me.KaniHyouji_SetKeyword("")
                                End If

                            End If

                        End If

                        ' oRow is released once every field has been copied into the controls.
                        oRow = Nothing
                    End If
                End Using

                ' Closing here ends the connection before the Using block disposes it.
                oConn.Close()

            End Using

        Catch ex As Exception
            '   メッセージ表示
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)

        End Try

    End Sub

End Class
