' Fills an options window from two shared settings instances and module-level variables when it
' loads, and refuses to close unless a flag permits it. The Loaded handler first copies the stored
' values into the controls. Folders come from LanrimexCommonSettings. Positional flag strings and
' choice values come from LanrimexUserSettings, and proxy values come from pb_ variables. After
' that, locks are applied by subject code and then by LanrimexSettings.userLevelWindows. The locks
' must run after the loading because they override the loaded checked states. The Closing handler
' cancels every close unless pv_bWindowClose is True, so any code that closes the window must set
' that flag first.
Imports System.Windows
Imports System.Reflection
Imports Microsoft.WindowsAPICodePack.Dialogs
Imports System.Data.OleDb
Imports System.ComponentModel
Imports C1.WPF
Imports C1.WPF.FlexGrid

Partial Public Class OptionWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' All steps share one Try, so an exception at any step skips everything after it, including
    ''' the subject and user-level locks. The window then stays open with only partly filled, fully
    ''' enabled controls.
    ''' </summary>
    Private Sub OptionWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try

            ' Xクリックしても閉じないようにする
            Dim _w = New WindowNotClose()
            ' Together with OptionWindow_Closing this blocks user closing, while a close is still
            ' allowed once pv_bWindowClose is True.
            _w.DisabledCloseButton(Me)

            ' 初期処理
            '   共通設定の設定を取り込む
            pb_bChangeConfigFlag = False
            pb_bChangeConfigFlag2 = False

            ' ▼↓データ参照設定（問題参照できる年度）
            txtOptionDataDirHelp.Text = "※過年度の問題を参照するには問題データをインストールしておく必要があります。" &
                                    vbCrLf & "※むやみに設定変更を行うとデータ参照ができなくなりますのでご注意ください。"

            ' 共通設定の設定を取り込む
            With LanrimexCommonSettings.Instance
                ' dataDir is read by year minus 2000, from index 19 down to index 0. For example,
                ' txtDir2019 gets dataDir(19) and txtDir2000 gets dataDir(0), so the array needs
                ' at least 20 entries.
                txtDir2019.Text = .dataDir(19)
                txtDir2018.Text = .dataDir(18)
                txtDir2017.Text = .dataDir(17)
                txtDir2016.Text = .dataDir(16)
                txtDir2015.Text = .dataDir(15)
                txtDir2014.Text = .dataDir(14)
                txtDir2013.Text = .dataDir(13)
                txtDir2012.Text = .dataDir(12)
                txtDir2011.Text = .dataDir(11)
                txtDir2010.Text = .dataDir(10)
                txtDir2009.Text = .dataDir(9)
                txtDir2008.Text = .dataDir(8)
                txtDir2007.Text = .dataDir(7)
                txtDir2006.Text = .dataDir(6)
                txtDir2005.Text = .dataDir(5)
                txtDir2004.Text = .dataDir(4)
                txtDir2003.Text = .dataDir(3)
                txtDir2002.Text = .dataDir(2)
                txtDir2001.Text = .dataDir(1)
                txtDir2000.Text = .dataDir(0)

            End With

            ' ユーザー設定の設定を取り込む
            With LanrimexUserSettings.Instance
                ' ▲↑データ参照設定（問題参照できる年度）

                ' ▼↓データダウンロード設定（自動的にダウンロードする）
                chkUpdate2018.IsChecked = (.updateYear.Substring(14, 1) = "1")
                chkUpdate2017.IsChecked = (.updateYear.Substring(13, 1) = "1")
                chkUpdate2016.IsChecked = (.updateYear.Substring(12, 1) = "1")
                chkUpdate2015.IsChecked = (.updateYear.Substring(11, 1) = "1")
                chkUpdate2014.IsChecked = (.updateYear.Substring(10, 1) = "1")
                chkUpdate2013.IsChecked = (.updateYear.Substring(9, 1) = "1")
                chkUpdate2012.IsChecked = (.updateYear.Substring(8, 1) = "1")
                chkUpdate2011.IsChecked = (.updateYear.Substring(7, 1) = "1")
                chkUpdate2010.IsChecked = (.updateYear.Substring(6, 1) = "1")
                chkUpdate2009.IsChecked = (.updateYear.Substring(5, 1) = "1")
                chkUpdate2008.IsChecked = (.updateYear.Substring(4, 1) = "1")
                chkUpdate2007.IsChecked = (.updateYear.Substring(3, 1) = "1")
                chkUpdate2006.IsChecked = (.updateYear.Substring(2, 1) = "1")
                chkUpdate2005.IsChecked = (.updateYear.Substring(1, 1) = "1")
                chkUpdate2004.IsChecked = (.updateYear.Substring(0, 1) = "1")

                ' ▲↑データダウンロード設定（自動的にダウンロードする）

                ' ▼↓文書の設定（使用される文書ファイルの）
                '   起動する文書ファイルの種類は何を優先するかを設定する
                '   起動する文書ファイルの種類は何を優先するかを設定する
                rdoWord.IsChecked = (.initDocApp.ToLower = "Word".ToLower)
                rdoIchitaro.IsChecked = (.initDocApp.ToLower = "Ichitaro".ToLower)

                ' If testMakeOption is neither "auto" nor "manual" in any case, neither button is
                ' checked.
                rdoAuto.IsChecked = (.testMakeOption.ToLower = "Auto".ToLower)
                rdoManual.IsChecked = (.testMakeOption.ToLower = "Manual".ToLower)

                ' 登録された用紙サイズの一覧を取込む
                SetPaperSizeList(lboxPaperFormat, .initDocApp)
                ' The first item is the default. The loop below moves the selection to the first
                ' item equal to defTemplate, and if none matches, item 0 stays selected.
                lboxPaperFormat.SelectedIndex = 0
                For i = 0 To lboxPaperFormat.Items.Count - 1
                    If .defTemplate = lboxPaperFormat.Items(i) Then
                        lboxPaperFormat.SelectedIndex = i
                        Exit For
                    End If
                Next

                ' 作成される文書ファイルの は何を優先するかを設定する
                Select Case .testMakeOrder
                    Case 1 : rdoBetubetu.IsChecked = True
                    Case 2 : rdoMondaiOnly.IsChecked = True
                    Case 3 : rdoKaitouOnly.IsChecked = True
                    Case Else : rdoKougo.IsChecked = True
                End Select

                ' 作成した文履歴を記録する/しない
                chkHistory.IsChecked = (.testMakeHistory.ToLower = "yes".ToLower)

                ' 文書に出力する問題情報」は何を優先するかを設定する
                If .testOutPutInfo <> "" Then
                    chkOPutFileNo.IsChecked = (.testOutPutInfo.Substring(0, 1) = "1") ' ファイル番号（英数字）
                    chkOPutNendo.IsChecked = (.testOutPutInfo.Substring(1, 1) = "1") ' 年度
                    chkOPutNittei.IsChecked = (.testOutPutInfo.Substring(2, 1) = "1") ' 日程
                    chkOPutMemo.IsChecked = (.testOutPutInfo.Substring(3, 1) = "1") ' メモ（作問時に記述）
                    chkOPutJoken.IsChecked = (.testOutPutInfo.Substring(4, 1) = "1") ' 条件1（問題の種類）
                    chkOPutBunrui.IsChecked = (.testOutPutInfo.Substring(5, 1) = "1") ' 条件2（問題の分野）
                    chkOPutBikou.IsChecked = (.testOutPutInfo.Substring(6, 1) = "1") ' 備考
                End If

                ' ▲↑文書の設定（使用される文書ファイルの）

                ' ▼↓サポート範囲（過年度問題のサポート状況）
                chk2019.IsChecked = .support(19)
                chk2018.IsChecked = .support(18)
                chk2017.IsChecked = .support(17)
                chk2016.IsChecked = .support(16)
                chk2015.IsChecked = .support(15)
                chk2014.IsChecked = .support(14)
                chk2013.IsChecked = .support(13)
                chk2012.IsChecked = .support(12)
                chk2011.IsChecked = .support(11)
                chk2010.IsChecked = .support(10)
                chk2009.IsChecked = .support(9)
                chk2008.IsChecked = .support(8)
                chk2007.IsChecked = .support(7)
                chk2006.IsChecked = .support(6)
                chk2005.IsChecked = .support(5)
                chk2004.IsChecked = .support(4)
                chk2003.IsChecked = .support(3)
                chk2002.IsChecked = .support(2)
                chk2001.IsChecked = .support(1)
                chk2000.IsChecked = .support(0)
                ' ▲↑サポート範囲（過年度問題のサポート状況）

                '# ▼↓全文検索設定（プレビューサイズを通常にする）
                ' ラジオボタンを設定する
                rdoPreDspON.IsChecked = (.zenbunKensakuPreview.ToLower = "Normal".ToLower)

                '# ▼↓問題データ更新設定（問題データを最新にする）
                ' 問題データ類の更新間隔を決めるラジオボタンを設定する
                rdoUpdateAuto.IsChecked = (.updateMode <= 2)
                rdoUpdateManual.IsChecked = (2 < .updateMode)
                Select Case .updateMode
                    Case 0 : rdoUpdateDay.IsChecked = True
                    Case 1 : rdoUpdateWeek.IsChecked = True
                    Case 2 : rdoUpdateMonth.IsChecked = True
                End Select

                ' すべてが　１　なら　すべて　となり、　３　なら　手動で更新されたい　を示す
                Dim bUpdateFileAll As Boolean = Not (.updateFile.Replace("2", "").Length < .updateFile.Length Or .updateFile.Replace("3", "").Length < .updateFile.Length)

                ' 問題データ類の更新するファイルの種類を決めるラジオボタンを設定する
                rdoUpdateFileAll.IsChecked = (.updateFile.Substring(0, 1) = IIf(bUpdateFileAll = True, "1", "3"))
                rdoUpdateFileParts.IsChecked = (.updateFile.Substring(1, 1) = IIf(bUpdateFileAll = True, "1", "3"))
                rdoUpdateFileManual.IsChecked = (.updateFile.Substring(2, 1) = IIf(bUpdateFileAll = True, "1", "3"))
                chkUpdateFileWord.IsChecked = (.updateFile.Substring(3, 1) = IIf(bUpdateFileAll = True, "1", "3"))
                chkUpdateFileIchitaro.IsChecked = (.updateFile.Substring(4, 1) = IIf(bUpdateFileAll = True, "1", "3"))
                chkUpdateFilePDF.IsChecked = (.updateFile.Substring(5, 1) = IIf(bUpdateFileAll = True, "1", "3"))
                chkUpdateFileTXT.IsChecked = (.updateFile.Substring(6, 1) = IIf(bUpdateFileAll = True, "1", "3"))
                chkUpdateFileTXT0.IsChecked = (.updateFile.Substring(7, 1) = IIf(bUpdateFileAll = True, "1", "3"))
                ' These two buttons follow the derived flag itself, independent of the
                ' per-position states above.
                rdoTargetAll.IsChecked = bUpdateFileAll
                rdoTargetNotAll.IsChecked = Not (bUpdateFileAll)


                ' その他
                If .userLevel.ToLower <> "admin".ToLower Then
                    .userLevel = "normal"
                End If
            End With

            ' プロクシの設定データを設定する
            chkUseProxy.IsChecked = pb_bUseProxy
            ' Proxy values come from the pb_ variables, not from LanrimexUserSettings.
            txtProxyURL.Text = pb_sProxyURL
            txtProxyPort.Text = pb_sProxyPort

            ' Subjects T and Z lose years 2000 to 2005. Their folder boxes and buttons are
            ' disabled, and the download and support boxes are cleared and disabled. Because this
            ' runs after loading, the cleared states replace the loaded ones.
            If MY_SUBJECT_CODE = "T" Or MY_SUBJECT_CODE = "Z" Then
                txtDir2005.IsEnabled = False
                btnDirEdit2005.IsEnabled = False

                txtDir2004.IsEnabled = False
                btnDirEdit2004.IsEnabled = False

                txtDir2003.IsEnabled = False
                btnDirEdit2003.IsEnabled = False

                txtDir2002.IsEnabled = False
                btnDirEdit2002.IsEnabled = False

                txtDir2001.IsEnabled = False
                btnDirEdit2001.IsEnabled = False

                txtDir2000.IsEnabled = False
                btnDirEdit2000.IsEnabled = False

                chkUpdate2005.IsChecked = False
                chkUpdate2005.IsEnabled = False

                chkUpdate2004.IsChecked = False
                chkUpdate2004.IsEnabled = False

                chk2005.IsChecked = False
                chk2005.IsEnabled = False

                chk2004.IsChecked = False
                chk2004.IsEnabled = False

                chk2003.IsChecked = False
                chk2003.IsEnabled = False

                chk2002.IsChecked = False
                chk2002.IsEnabled = False

                chk2001.IsChecked = False
                chk2001.IsEnabled = False

                chk2000.IsChecked = False
                chk2000.IsEnabled = False
            End If
            ' Subject V loses only year 2000, by the same method.
            If MY_SUBJECT_CODE = "V" Then
                txtDir2000.IsEnabled = False
                btnDirEdit2000.IsEnabled = False

                chk2000.IsChecked = False
                chk2000.IsEnabled = False
            End If

            ' ▲↓データ参照設定（問題参照できる年度）
            ' 物理・化学・生物・地学・音楽・書道は一太郎不使用
            If "BCMPTZ".IndexOf(MY_SUBJECT_CODE) >= 0 Then
                rdoIchitaro.IsEnabled = False
            Else
                rdoIchitaro.IsEnabled = True
            End If

            ' This lock reads LanrimexSettings.Instance.userLevelWindows, not the userLevel normalized
            ' above. It disables only the folders, the download checkboxes and the proxy group.
            ' Their values stay as loaded, and the support checkboxes stay editable.
            If LanrimexSettings.Instance.userLevelWindows.ToLower = "normal".ToLower Then
                txtDir2019.IsEnabled = False
                btnDirEdit2019.IsEnabled = False

                txtDir2018.IsEnabled = False
                btnDirEdit2018.IsEnabled = False
                ' There is no 2019 download checkbox, so the download lock starts at 2018.
                chkUpdate2018.IsEnabled = False
                txtDir2017.IsEnabled = False
                btnDirEdit2017.IsEnabled = False
                chkUpdate2017.IsEnabled = False
                txtDir2016.IsEnabled = False
                btnDirEdit2016.IsEnabled = False
                chkUpdate2016.IsEnabled = False
                txtDir2015.IsEnabled = False
                btnDirEdit2015.IsEnabled = False
                chkUpdate2015.IsEnabled = False
                txtDir2014.IsEnabled = False
                btnDirEdit2014.IsEnabled = False
                chkUpdate2014.IsEnabled = False
                txtDir2013.IsEnabled = False
                btnDirEdit2013.IsEnabled = False
                chkUpdate2013.IsEnabled = False
                txtDir2012.IsEnabled = False
                btnDirEdit2012.IsEnabled = False
                chkUpdate2012.IsEnabled = False
                txtDir2011.IsEnabled = False
                btnDirEdit2011.IsEnabled = False
                chkUpdate2011.IsEnabled = False
                txtDir2010.IsEnabled = False
                btnDirEdit2010.IsEnabled = False
                chkUpdate2010.IsEnabled = False
                txtDir2009.IsEnabled = False
                btnDirEdit2009.IsEnabled = False
                chkUpdate2009.IsEnabled = False
                txtDir2008.IsEnabled = False
                btnDirEdit2008.IsEnabled = False
                chkUpdate2008.IsEnabled = False
                txtDir2007.IsEnabled = False
                btnDirEdit2007.IsEnabled = False
                chkUpdate2007.IsEnabled = False
                txtDir2006.IsEnabled = False
                btnDirEdit2006.IsEnabled = False
                chkUpdate2006.IsEnabled = False
                ' For subjects T and Z these years were already disabled above, and disabling them
                ' again changes nothing.
                txtDir2005.IsEnabled = False
                btnDirEdit2005.IsEnabled = False
                chkUpdate2005.IsEnabled = False
                txtDir2004.IsEnabled = False
                btnDirEdit2004.IsEnabled = False
                chkUpdate2004.IsEnabled = False
                txtDir2003.IsEnabled = False
                btnDirEdit2003.IsEnabled = False

                txtDir2002.IsEnabled = False
                btnDirEdit2002.IsEnabled = False

                txtDir2001.IsEnabled = False
                btnDirEdit2001.IsEnabled = False

                txtDir2000.IsEnabled = False
                btnDirEdit2000.IsEnabled = False

                ' Disabling the group box also disables every control inside it, through inherited
                ' IsEnabled.
                gboxProxy.IsEnabled = False
            End If
            ' rdoWord is never disabled in this method, so this group lock only fires if rdoWord
            ' was already disabled when the window loaded.
            If Not rdoWord.IsEnabled And Not rdoIchitaro.IsEnabled Then
                gboxOptionWpApp.IsEnabled = False
            End If
        Catch ex As Exception
            ' Inside Catch, Err describes the caught exception, and GetCurrentMethod names this
            ' handler. The dialog is the only signal of failure, and the window stays open.
            MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub


    ''' <summary>
    ''' 画面クローズ時にイベントを発生
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e">自動的に設定されます</param>
    ''' <remarks>注意：コードウインドウ最上部も記述が必要ですm(..)m</remarks>
    Private Sub OptionWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' Cancel is set on both paths, so this handler decides every close. A close succeeds only
        ' when pv_bWindowClose was set True before Close was called.
        If pv_bWindowClose Then
            e.Cancel = False
        Else
            e.Cancel = True
        End If
    End Sub

End Class
