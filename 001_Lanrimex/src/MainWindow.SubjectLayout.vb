' Configures the main window's search panel for the subject held in MY_SUBJECT_CODE, and also
' provides helpers for startup and searching. SetKamokuSentaku removes tabs that do not apply,
' shows or collapses the subject radio-button groups, and moves the Canvas-positioned labels and
' list boxes below them up by the height freed. It expects the layout as designed and should run
' only once, since a second run would remove further grid rows and shift controls twice. The two
' SetText_*Exist functions each copy one name from a lookup table into a form field and return an
' error message. SetToolTips sets hover text and the splitter starting state, and ClearJoken
' resets every search condition and then reloads the result grid. GetFileID and IsDataSetup read a
' grid row's identifiers and check whether a year's data directory is set.
Imports System.Data.OleDb
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports C1.WPF
Imports C1.WPF.FlexGrid
Imports LinqToXaml
Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' 科目選択の反映
    ''' </summary>
    Private Sub SetKamokuSentaku()
        ' Each If group below depends only on MY_SUBJECT_CODE; an exception anywhere stops the
        ' remaining adjustments and is reported in a message box, leaving the layout partly
        ' changed.
        Try
            ' 辞書検索は項目不要
            If MY_SUBJECT_CODE = "E" Or MY_SUBJECT_CODE = "J" Or
               MY_SUBJECT_CODE = "M" Or MY_SUBJECT_CODE = "Z" Then
                ' FindName looks up the tab item by its XAML name in the tab control's namescope,
                ' and Items.Remove takes it out of the tab strip, so these codes get no index tab.
                Me.TabCtrKensakuJoken.Items.Remove(Me.TabCtrKensakuJoken.FindName("modeSakuin")) ' 辞書索引
            End If
            ' 旧課程は教科教科書で入試問題と入試（新）は不要
            If MY_SUBJECT_CODE = "E" Or MY_SUBJECT_CODE = "G" Or
               MY_SUBJECT_CODE = "H" Or MY_SUBJECT_CODE = "J" Or
               MY_SUBJECT_CODE = "V" Or MY_SUBJECT_CODE = "W" Or
               MY_SUBJECT_CODE = "Z" Then
                ' Exactly one of modeNewKatei and modeOldKatei is removed for every code, so each
                ' subject keeps a single exam tab: the listed codes keep the old one and all
                ' others keep the new one.
                Me.TabCtrKensakuJoken.Items.Remove(Me.TabCtrKensakuJoken.FindName("modeNewKatei"))  ' 入試（新）
            Else
                Me.TabCtrKensakuJoken.Items.Remove(Me.TabCtrKensakuJoken.FindName("modeOldKatei"))  ' 入試（旧）
            End If
            ' 科目選択
            If MY_SUBJECT_CODE = "V" Then
                ' 公民
                Me.gboxSelectKamoku.Visibility = Windows.Visibility.Visible
                ' Row 4 is removed before row 3 so that index 3 still points at the original row
                ' 3; in the opposite order the second call would remove what was row 5.
                Me.grdSelectKamoku.RowDefinitions.RemoveAt(4)
                Me.grdSelectKamoku.RowDefinitions.RemoveAt(3)
                ' コントロールの位置調整と名称変更
                Me.rdoKamoku_1.Content = "政治経済"
                Me.rdoKamoku_2.Content = "倫理"
                Me.rdoKamoku_4.Content = "現代社会"
                ' Hidden rather than Collapsed keeps each button's space reserved in its grid
                ' cell.
                Me.rdoKamoku_3.Visibility = Windows.Visibility.Hidden
                Me.rdoKamoku_5.Visibility = Windows.Visibility.Hidden
                Me.rdoKamoku_6.Visibility = Windows.Visibility.Hidden
                Me.rdoKamoku_7.Visibility = Windows.Visibility.Hidden
                '' 科目選択グループボックスの高さ
                Me.gboxSelectKamoku.Height = Me.gboxSelectKamoku.Height * 2 / 3
                ' Half of the new gboxSelectKamoku height equals the third removed from it above;
                ' the controls below move up by that freed space.
                Dim dH As Double = Me.gboxSelectKamoku.Height / 2
                '' 新・旧課程の　ラベルの位置を調整
                Canvas.SetTop(Me.lblJKMondaiNaiyouTips, Canvas.GetTop(Me.lblJKMondaiNaiyouTips) - dH)
                '' 新・旧課程の　大分類　ラベルの位置を調整
                Canvas.SetTop(Me.lblJKDaibunrui, Canvas.GetTop(Me.lblJKDaibunrui) - dH)
                '' 新・旧課程の　大分類　リストボックス の位置を調整
                Canvas.SetTop(Me.lboxJKDaibunrui, Canvas.GetTop(Me.lboxJKDaibunrui) - dH)
                '' 新・旧課程の　中分類　ラベルの位置を調整
                Canvas.SetTop(Me.lblJKCyubunrui, Canvas.GetTop(Me.lblJKCyubunrui) - dH)
                '' 新・旧課程の　中分類　リストボックス の位置を調整
                Canvas.SetTop(Me.lboxJKCyubunrui, Canvas.GetTop(Me.lboxJKCyubunrui) - dH)
                '' 新・旧課程の　小分類　ラベルの位置を調整
                Canvas.SetTop(Me.lblJKSyoubunrui, Canvas.GetTop(Me.lblJKSyoubunrui) - dH)
                '' 新・旧課程の　小分類　リストボックス の位置を調整
                Canvas.SetTop(Me.lboxJKSyoubunrui, Canvas.GetTop(Me.lboxJKSyoubunrui) - dH)
                ' Worked example: a 90-high group box becomes 60 and dH is 30, so all seven
                ' controls move up 30 and the bottom list grows by 30, leaving its bottom edge
                ' where it was.
                Me.lboxJKSyoubunrui.Height += dH
            Else
                '' 科目選択グループボックスの高さ
                Dim dH As Double = Me.gboxSelectKamoku.Height
                ' dH was read as the full box height because the whole box goes away; setting
                ' rowSelectKamoku to 0 gives that space back to the grid.
                Me.gboxSelectKamoku.Visibility = Windows.Visibility.Hidden
                Me.rowSelectKamoku.Height = New System.Windows.GridLength(0)
                '' 新・旧課程の　ラベルの位置を調整
                Canvas.SetTop(Me.lblJKMondaiNaiyouTips, Canvas.GetTop(Me.lblJKMondaiNaiyouTips) - dH)
                '' 新・旧課程の　大分類　ラベルの位置を調整
                Canvas.SetTop(Me.lblJKDaibunrui, Canvas.GetTop(Me.lblJKDaibunrui) - dH * 3 / 3)
                '' 新・旧課程の　大分類　リストボックス の位置を調整
                Canvas.SetTop(Me.lboxJKDaibunrui, Canvas.GetTop(Me.lboxJKDaibunrui) - dH * 3 / 3)
                ' Worked example with a 90-high box: the large list moves up 90 and grows 30, the
                ' medium list moves up 60 and grows 30, and the small list moves up 30 and grows
                ' 30. Their bottom edges rise by 60, 30 and 0, so the freed 90 is split evenly as
                ' 30 extra height per list without overlap.
                Me.lboxJKDaibunrui.Height += dH / 3
                '' 新・旧課程の　中分類　ラベルの位置を調整
                Canvas.SetTop(Me.lblJKCyubunrui, Canvas.GetTop(Me.lblJKCyubunrui) - dH * 2 / 3)
                '' 新・旧課程の　中分類　リストボックス の位置を調整
                Canvas.SetTop(Me.lboxJKCyubunrui, Canvas.GetTop(Me.lboxJKCyubunrui) - dH * 2 / 3)
                Me.lboxJKCyubunrui.Height += dH / 3
                '' 新・旧課程の　小分類　ラベルの位置を調整
                Canvas.SetTop(Me.lblJKSyoubunrui, Canvas.GetTop(Me.lblJKSyoubunrui) - dH * 1 / 3)
                '' 新・旧課程の　小分類　リストボックス の位置を調整
                Canvas.SetTop(Me.lboxJKSyoubunrui, Canvas.GetTop(Me.lboxJKSyoubunrui) - dH * 1 / 3)
                Me.lboxJKSyoubunrui.Height += dH / 3
            End If
            ' Only codes M, B, C, P and T show gboxKamoku; every other code reaches the final
            ' Else, which collapses it.
            If MY_SUBJECT_CODE = "M" Then
                ' 数学
                Me.gboxKamoku.Visibility = Windows.Visibility.Visible
                ' コントロールの位置調整と名称変更
                Me.rdoJKKamoku1.Content = "数学Ⅰ"
                Me.rdoJKKamoku2.Content = "数学Ⅱ"
                Me.rdoJKKamoku3.Content = "数学Ⅲ"
                Me.rdoJKKamoku4.Content = "数学Ａ"
                Me.rdoJKKamoku5.Content = "数学Ｂ"
                Me.rdoJKKamoku6.Content = "その他"
                Me.widthNewKateiCol0.Width = New System.Windows.GridLength(20)                              ' Col0の幅を設定
                Me.widthNewKateiCol3.Width = New System.Windows.GridLength(0)                               ' Col3の幅を縮小
                ' For this code only the seventh button is hidden, so six choices stay visible and
                ' the group box keeps its full height.
                Me.rdoJKKamoku7.Visibility = Windows.Visibility.Hidden
            ElseIf MY_SUBJECT_CODE = "B" Then
                ' 生物
                Me.gboxKamoku.Visibility = Windows.Visibility.Visible
                ' コントロールの位置調整と名称変更
                Me.rdoJKKamoku1.Content = "生物基礎"
                ' Only buttons 1, 4 and 7 stay visible here; the C, P and T branches repeat these
                ' steps with only the labels changed.
                Me.rdoJKKamoku4.Content = "生物"
                Me.rdoJKKamoku7.Content = "その他"
                Me.widthNewKateiCol1.Width = New System.Windows.GridLength(80)                              ' Col1の幅を拡張
                Me.rdoJKKamoku2.Visibility = Windows.Visibility.Hidden                         ' 不要な項目を非表示（幅の制御は行わない）
                Me.rdoJKKamoku3.Visibility = Windows.Visibility.Hidden
                Me.rdoJKKamoku5.Visibility = Windows.Visibility.Hidden
                Me.rdoJKKamoku6.Visibility = Windows.Visibility.Hidden
                ' The higher index 3 is removed before index 2 so that both of the original rows
                ' are removed, not rows 2 and 4.
                Me.grdKamoku.RowDefinitions.RemoveAt(3)
                Me.grdKamoku.RowDefinitions.RemoveAt(2)
                '' 科目選択グループボックスの高さ
                Me.gboxKamoku.Height /= 2
                ' dH is read after the height is halved, so it equals the half that was removed;
                ' e.g. a 120-high box becomes 60, and the tips label and list move up 60 while the
                ' list grows 60, keeping its bottom edge fixed.
                Dim dH As Double = Me.gboxKamoku.Height
                '' 新・旧課程の　ラベルの位置を調整
                Canvas.SetTop(Me.lblNewMondaiNaiyouTips, Canvas.GetTop(Me.lblNewMondaiNaiyouTips) - dH)
                '' 新・旧課程の　リストボックス の位置を調整
                Canvas.SetTop(Me.lboxJKNewMondai, Canvas.GetTop(Me.lboxJKNewMondai) - dH)
                Me.lboxJKNewMondai.Height += dH
            ElseIf MY_SUBJECT_CODE = "C" Then
                ' 化学
                Me.gboxKamoku.Visibility = Windows.Visibility.Visible
                ' コントロールの位置調整と名称変更
                Me.rdoJKKamoku1.Content = "化学基礎"
                Me.rdoJKKamoku4.Content = "化学"
                Me.rdoJKKamoku7.Content = "その他"
                ' Column 1 is widened to 80 for the longer labels, while the hidden buttons keep
                ' their column widths.
                Me.widthNewKateiCol1.Width = New System.Windows.GridLength(80)                              ' Col1の幅を拡張
                Me.rdoJKKamoku2.Visibility = Windows.Visibility.Hidden                         ' 不要な項目を非表示（幅の制御は行わない）
                Me.rdoJKKamoku3.Visibility = Windows.Visibility.Hidden
                Me.rdoJKKamoku5.Visibility = Windows.Visibility.Hidden
                Me.rdoJKKamoku6.Visibility = Windows.Visibility.Hidden
                Me.grdKamoku.RowDefinitions.RemoveAt(3)
                Me.grdKamoku.RowDefinitions.RemoveAt(2)
                '' 科目選択グループボックスの高さ
                Me.gboxKamoku.Height /= 2
                ' Halving the box height pairs with the two rows removed above.
                Dim dH As Double = Me.gboxKamoku.Height
                '' 新・旧課程の　ラベルの位置を調整
                Canvas.SetTop(Me.lblNewMondaiNaiyouTips, Canvas.GetTop(Me.lblNewMondaiNaiyouTips) - dH)
                '' 新・旧課程の　リストボックス の位置を調整
                Canvas.SetTop(Me.lboxJKNewMondai, Canvas.GetTop(Me.lboxJKNewMondai) - dH)
                ' Moving the top up and growing the height by the same dH changes only the list's
                ' upper edge.
                Me.lboxJKNewMondai.Height += dH
            ElseIf MY_SUBJECT_CODE = "P" Then
                ' 物理
                Me.gboxKamoku.Visibility = Windows.Visibility.Visible
                ' コントロールの位置調整と名称変更
                Me.rdoJKKamoku1.Content = "物理基礎"
                Me.rdoJKKamoku4.Content = "物理"
                Me.rdoJKKamoku7.Content = "その他"
                Me.widthNewKateiCol1.Width = New System.Windows.GridLength(80)                              ' Col1の幅を拡張
                Me.rdoJKKamoku2.Visibility = Windows.Visibility.Hidden                         ' 不要な項目を非表示（幅の制御は行わない）
                Me.rdoJKKamoku3.Visibility = Windows.Visibility.Hidden
                Me.rdoJKKamoku5.Visibility = Windows.Visibility.Hidden
                Me.rdoJKKamoku6.Visibility = Windows.Visibility.Hidden
                ' Same removal order as in the B branch.
                Me.grdKamoku.RowDefinitions.RemoveAt(3)
                Me.grdKamoku.RowDefinitions.RemoveAt(2)
                '' 科目選択グループボックスの高さ
                Me.gboxKamoku.Height /= 2
                Dim dH As Double = Me.gboxKamoku.Height
                '' 新・旧課程の　ラベルの位置を調整
                Canvas.SetTop(Me.lblNewMondaiNaiyouTips, Canvas.GetTop(Me.lblNewMondaiNaiyouTips) - dH)
                '' 新・旧課程の　リストボックス の位置を調整
                Canvas.SetTop(Me.lboxJKNewMondai, Canvas.GetTop(Me.lboxJKNewMondai) - dH)
                ' Same upward shift and growth as in the B and C branches.
                Me.lboxJKNewMondai.Height += dH
            ElseIf MY_SUBJECT_CODE = "T" Then
                ' 地学
                Me.gboxKamoku.Visibility = Windows.Visibility.Visible
                ' コントロールの位置調整と名称変更
                Me.rdoJKKamoku1.Content = "地学基礎"
                Me.rdoJKKamoku4.Content = "地学"
                Me.rdoJKKamoku7.Content = "その他"
                Me.widthNewKateiCol1.Width = New System.Windows.GridLength(80)                              ' Col1の幅を拡張
                Me.rdoJKKamoku2.Visibility = Windows.Visibility.Hidden                         ' 不要な項目を非表示（幅の制御は行わない）
                Me.rdoJKKamoku3.Visibility = Windows.Visibility.Hidden
                Me.rdoJKKamoku5.Visibility = Windows.Visibility.Hidden
                Me.rdoJKKamoku6.Visibility = Windows.Visibility.Hidden
                Me.grdKamoku.RowDefinitions.RemoveAt(3)
                Me.grdKamoku.RowDefinitions.RemoveAt(2)
                '' 科目選択グループボックスの高さ
                Me.gboxKamoku.Height /= 2
                ' dH is again half the original box height, read after the division.
                Dim dH As Double = Me.gboxKamoku.Height
                '' 新・旧課程の　ラベルの位置を調整
                Canvas.SetTop(Me.lblNewMondaiNaiyouTips, Canvas.GetTop(Me.lblNewMondaiNaiyouTips) - dH)
                '' 新・旧課程の　リストボックス の位置を調整
                Canvas.SetTop(Me.lboxJKNewMondai, Canvas.GetTop(Me.lboxJKNewMondai) - dH)
                Me.lboxJKNewMondai.Height += dH
            Else
                ' dH holds the full height because the whole box disappears. The tips label and
                ' the single list both move up by all of it, and the list grows by the same
                ' amount, unlike the three-way split used for gboxSelectKamoku.
                Dim dH As Double = Me.gboxKamoku.Height
                Me.gboxKamoku.Visibility = Windows.Visibility.Hidden
                Me.rowKamoku.Height = New System.Windows.GridLength(0)
                '' 新・旧課程の　入試（新）　ラベルの位置を調整
                Canvas.SetTop(Me.lblNewMondaiNaiyouTips, Canvas.GetTop(Me.lblNewMondaiNaiyouTips) - dH)
                '' 新・旧課程の　入試（新）　リストボックス の位置を調整
                Canvas.SetTop(Me.lboxJKNewMondai, Canvas.GetTop(Me.lboxJKNewMondai) - dH)
                Me.lboxJKNewMondai.Height += dH
            End If
            ' 一太郎
            If InStr("MPCBTZ", MY_SUBJECT_CODE) > 0 Then
                ' InStr returns the 1-based position of the code within the string, so any result
                ' above 0 means the code is one of those listed.
                Me.MenuFOpenIchitaro.IsEnabled = False          ' 一太郎を開くは無効
            End If
            ' 科目選択
            If InStr("MPCBTZ", MY_SUBJECT_CODE) > 0 Then
                ' Selects rdoJKKamoku1 by default for the listed codes, including Z, whose
                ' gboxKamoku was hidden in the Else branch above.
                Me.rdoJKKamoku1.IsChecked = True                  ' 1つめの科目が選択されるようにする
            End If
            If InStr("EJMZ", MY_SUBJECT_CODE) > 0 Then
            End If
            ' 音声再生　英語のみ
            If Not MY_SUBJECT_CODE = "E" Then           ' 英語以外は音声再生メニュー無効
                Me.MenuEOpenSound.IsEnabled = False
            End If
            ' 同意語　英語のみ
            pv_bHilightAgreementWord = (MY_SUBJECT_CODE = "E") ' 英語
            ' 年度
            If InStr("TZ", MY_SUBJECT_CODE) > 0 Then
                ' For codes T and Z these year boxes are only disabled; their check state is left
                ' as it is, and ClearJoken still unchecks them.
                Me.chkJKNendo2005.IsEnabled = False             ' 2005年度
                Me.chkJKNendo2004.IsEnabled = False             ' 2004年度
                Me.chkJKNendo2003.IsEnabled = False             ' 2003年度
                Me.chkJKNendo2002.IsEnabled = False             ' 2002年度
                Me.chkJKNendo2001.IsEnabled = False             ' 2001年度
                Me.chkJKNendo2000.IsEnabled = False             ' 2000年度
            End If
        Catch ex As Exception
            ' In the Catch, Err.Number and Err.Description are filled from the caught exception,
            ' and GetCurrentMethod().Name puts this method's name in front; every handler in this
            ' file reports errors the same way.
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Loads the first ExistName from ExistIndex into pv_sHensyuExist; it returns an empty string
    ''' on success, or a message when no row matches.
    ''' </summary>
    Private Function SetText_HensyuExist() As String
        Dim nCount As Integer = 0
        Dim sErroMsg As String = ""
        Try
            Using mainConn As New OleDbConnection
                ' 接続文字列を設定する
                mainConn.ConnectionString = CreateDBConnStr()
                ' データアダプタを作成する
                Using mainDa As New OleDbDataAdapter("SELECT ExistName FROM ExistIndex WHERE ExistCode=" & True, mainConn)
                    ' The command text above is built by concatenating True, so the WHERE clause
                    ' compares ExistCode with the Boolean's string form.
                    Dim ds As DataSet = New DataSet
                    mainDa.Fill(ds)                                                     ' データセットに格納する
                    nCount = ds.Tables(0).Rows.Count
                    If 0 < nCount Then
                        ' Only the first returned row is used; any further matches are ignored.
                        pv_sHensyuExist = ds.Tables(0).Rows(0).Item(0).ToString()
                    Else
                        sErroMsg = "ExistIndexにレコードがありません。"
                    End If
                End Using
                ' The connection is closed explicitly here, and the enclosing Using disposes of it
                ' on exit, including when Fill throws.
                mainConn.Close()                                                        ' データベースを閉じる
            End Using
            ' Exit Try leaves the block and goes straight to Finally, which sets the return value.
            Exit Try
        Catch ex As Exception
            ' After an exception sErroMsg is still empty, so the caller receives "" and
            ' pv_sHensyuExist keeps its previous value.
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            ' Assigning to the function name in Finally makes every path return sErroMsg.
            SetText_HensyuExist = sErroMsg
        End Try
    End Function
    ''' <summary>
    ''' Follows the same steps as SetText_HensyuExist, but reads ExistIndex_1 into pv_sKaitouExist
    ''' and names that table in its message.
    ''' </summary>
    Private Function SetText_KaitouExist() As String
        Dim nCount As Integer = 0
        Dim sErroMsg As String = ""
        Try
            Using mainConn As New OleDbConnection
                ' 接続文字列を設定する
                mainConn.ConnectionString = CreateDBConnStr()
                ' データアダプタを作成する
                Using mainDa As New OleDbDataAdapter("SELECT ExistName FROM ExistIndex_1 WHERE ExistCode=" & True, mainConn)
                    Dim ds As DataSet = New DataSet
                    mainDa.Fill(ds)                                                     ' データセットに格納する
                    nCount = ds.Tables(0).Rows.Count
                    If 0 < nCount Then
                        ' As in SetText_HensyuExist, only the first row's first column is taken.
                        pv_sKaitouExist = ds.Tables(0).Rows(0).Item(0).ToString()
                    Else
                        sErroMsg = "ExistIndex_1にレコードがありません。"
                    End If
                End Using
                mainConn.Close()                                                        ' データベースを閉じる
            End Using
            Exit Try
        Catch ex As Exception
            ' On an exception the caller receives "" and pv_sKaitouExist is left unchanged.
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            SetText_KaitouExist = sErroMsg
        End Try
    End Function
    ''' <summary>
    ''' Every hover text set here is either a fixed string or a shared TIPS_ constant.
    ''' </summary>
    Private Sub SetToolTips()
        Try
            btnClearJoken2.ToolTip = "条件入力欄をクリアします"
            btnJKBack2.ToolTip = "検索条件を戻します"
            btnGo.ToolTip = "キーワード検索を行います"
            btnGoHelp.ToolTip = "キーワード検索の使い方を開きます"
            btnExpHistory.ToolTip = "ヒストリーをCSV形式にエクスポートします"
            btnInpHistory.ToolTip = "CSV形式のヒストリーをインポートします"
            btnJKBack.ToolTip = "検索条件を戻します"
            btnJKForward.ToolTip = "検索条件を進めます"
            btnClearJoken.ToolTip = "条件入力欄をクリアします"
            btnExpResult.ToolTip = "検索結果をCSV形式にエクスポートします"
            btnPutTray.ToolTip = "チェックのついた問題をテストトレイに追加します"
            btnAllChecked.ToolTip = "表示されている全問題にチェックをつけます"
            btnAllUnChecked.ToolTip = "表示されている全問題のチェックをはずします"
            btnRecFirst.ToolTip = "最初のデータ"
            btnRecPrev.ToolTip = "前のデータ"
            btnRecNext.ToolTip = "次のデータ"
            btnRecLast.ToolTip = "最後のデータ"
            btnUp.ToolTip = "選択行を上へ移動"
            btnDown.ToolTip = "選択行を下へ移動"
            btnPrintTest.ToolTip = "選択されたテスト問題でテストを自動作成します"
            btnClearAll.ToolTip = "検索項目をすべて削除します"
            btnMondai.ToolTip = "問題ファイルの編集"     ' 問題ファイルの編集
            btnKaitou.ToolTip = "解答ファイルの編集"     ' 解答ファイルの編集
            btnDispPDF.ToolTip = "テスト問題を Acrobat で開きます"       ' テスト表示 PDF
            btnDispText.ToolTip = "テスト問題をテキストエディタで開きます"      ' テスト表示 テキスト
            btnDispWpAppAll.ToolTip = "テスト問題をワープロソフトで開きます(全問)"      ' テスト表示 ワープロ（全問）
            btnDispWpApp.ToolTip = "テスト問題をワープロソフトで開きます(単問)"      ' テスト表示 ワープロ（単問）
            btnDispWpAppAns.ToolTip = "テスト解答をワープロソフトで開きます"      ' 解答表示 ワープロ
            btnDispInfo.ToolTip = "テスト問題の各種情報をブラウザで開きます"     ' 各種情報表示

            btnSizeKaniHyouji.ToolTip = TIPS_KANIMIN
            btnLockKaniHyouji.ToolTip = TIPS_BTNLOCK
            btnLockBikou.ToolTip = TIPS_BTNLOCK
            btnLockMemo.ToolTip = TIPS_BTNLOCK
            ' Both splitter buttons start with Tag "0", paired with TIPS_SRCHSHOW and
            ' TIPS_PREVSHOW, so each button's stored state and its hint agree from the start.
            Const strSizeCurrent As String = "0"
            Me.btnAreaHistorySplitter.Tag = strSizeCurrent
            Me.btnAreaHistorySplitter.ToolTip = TIPS_SRCHSHOW
            Me.btnAreaPrevSplitter.Tag = strSizeCurrent
            Me.btnAreaPrevSplitter.ToolTip = TIPS_PREVSHOW

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
    ''' <summary>
    ''' 入力した条件をクリア
    ''' </summary>
    Private Sub ClearJoken()
        Try
            ' Focus first moves to the window, away from any input control; the wait cursor is
            ' then set, and DoEvents lets it be drawn before the reset work starts.
            Me.Focus()
            Me.Cursor = Cursors.Wait
            DoEvents()
            ' The search tree and the SQL state are reset before the individual controls, and
            ' GetRecords runs last, so the grid is reloaded with no conditions.
            Call InitSearchTree()       ' 条件入力欄をクリア
            InitSQL()

            ' 年度
            Dim dg As DependencyObject = CType(modeKihon.Content, DependencyObject)
            ' Walks every element under modeKihon.Content with LinqToXaml's DescendantsAndSelf and
            ' unchecks each CheckBox whose name starts with "chkJKNendo", so a new year box is
            ' covered as long as it follows that naming.
            For Each chk As CheckBox In dg.DescendantsAndSelf.OfType(Of CheckBox)
                If chk.Name.Substring(0, 10).Equals("chkJKNendo") Then
                    chk.IsChecked = False
                End If
            Next
            chkJKKousyuSiritu.IsChecked = False             ' 公私立 私立
            chkJKKousyuCenter.IsChecked = False             ' 公私立 センター
            chkJKKousyuKokuritu.IsChecked = False             ' 公私立 国立
            chkJKKousyuKouritu.IsChecked = False            ' 公私立 公立
            chkJKMondaiNaiyouNot.IsChecked = False          ' 問題内容ではない
            ' A SelectedIndex of -1 leaves the list with no selected item.
            lboxJKNanido.SelectedIndex = -1
            chkJKNanidoNot.IsChecked = False                ' 難度ではない
            lboxJKKaitou.SelectedIndex = -1
            chkJKKaitouNot.IsChecked = False                ' 解答番号ではない

            cboFreeWord.Text = ""                           ' フリーワード
            cboJKKanaGyou.SelectedIndex = -1                ' 教科書検索条件カナ行
            ' The kana, field and prefecture boxes lose both their items and their text, while
            ' their partner boxes cboJKKanaGyou, cboJKKeitou and cboJKchiiki only lose their
            ' selection.
            cboJKKana.Items.Clear()                         ' 教科書検索条件カナ
            cboJKKana.Text = ""                         ' 教科書検索条件カナ
            cboJKKeitou.SelectedIndex = -1                  ' 入試（新）検索系統名
            cboJKBunya.Items.Clear()                        ' 入試（新）検索中分類
            cboJKBunya.Text = ""                        ' 入試（新）検索中分類
            cboJKchiiki.SelectedIndex = -1                  ' 入試（旧）検索地区名
            cboJKTodoufuken.Items.Clear()                   ' 入試（旧）検索都道府県名
            cboJKTodoufuken.Text = ""                       ' 入試（旧）検索都道府県名

            Call SetDaibunruiWord()                         ' 辞書検索　大分類リストボックスを初期化．（値はSetDaibunruiWordの中で設定する）
            Call JKInitDaigaku50List()                      ' 入試（新）大学名リストボックスを初期化
            Call JKInitTiikiList()                          ' 入試（旧）地区リストボックスを初期化
            ' ＦｌｅｘＧｒｉｄを更新
            Call GetRecords(fgResult)
            ' ShowRecCount runs after GetRecords, so the count shown matches the grid as reloaded.
            Call ShowRecCount()
        Catch ex As Exception
            ' The cursor is reset before the message box so the dialog does not appear under the
            ' wait cursor; Finally resets it again on both paths.
            Me.Cursor = Nothing
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' 項目コードより問題ファイル名と問題IDを取得
    ''' </summary>
    ''' <param name="fgGrid"></param>
    ''' <param name="nRow"></param>
    ''' <param name="nFileID"></param>
    ''' <param name="nDaimonID"></param>
    Public Sub GetFileID(fgGrid As C1FlexGrid, nRow As Integer, ByRef nFileID As Integer, ByRef nDaimonID As Integer)
        ' Both outputs start at -1. If the file ID conversion fails, both stay -1; if only the 大問
        ' conversion fails, nFileID keeps its value and nDaimonID stays -1.
        nFileID = -1
        nDaimonID = -1
        Try
            ' GetStringFromGrid reads row nRow's cell in the named column, and CInt throws on text
            ' that is not a number, which sends control to the Catch.
            nFileID = CInt(GetStringFromGrid(fgGrid, nRow, "非_FileID"))
            nDaimonID = CInt(GetStringFromGrid(fgGrid, nRow, "大問"))
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
    ''' <summary>
    ''' 指定年度のデータがセットアップされているか判断
    ''' </summary>
    ''' <returns></returns>
    Private Function IsDataSetup(ByRef nYear As Integer) As Boolean
        Try
            ' The index is nYear - 2000, so 2005 reads dataDir(5); a year counts as set up when
            ' that entry is not blank after Trim.
            IsDataSetup = Not Trim(LanrimexCommonSettings.Instance.dataDir(nYear - 2000)) = ""
        Catch ex As Exception
            ' Any exception, such as an index outside dataDir, makes the function return False
            ' after the message box.
            IsDataSetup = False
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Function
End Class
