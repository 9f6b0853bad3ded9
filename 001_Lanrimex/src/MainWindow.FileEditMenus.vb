' Startup, shutdown and the File and Edit menu handlers of the main window. The Loaded handler
' runs the whole startup in a fixed order: it fits the window to the screen, then runs first-run
' setup, an optional database rebuild, an automatic update for administrators, a data-folder
' check, grid loading and finally the reminder dialogs. Several of these steps can end the handler
' early. Each menu item has a Click handler that only forwards to a matching PerformClick method,
' so other code can run the same action without event arguments. The Edit actions act on whichever
' grid pv_nActiveGrid marks as active, and only when that grid has a selected row.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF.FlexGrid
Imports C1.WPF.RichTextBox
Partial Public Class MainWindow
    Inherits Window

    'ウィンドウを開く処理
    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' stMsg collects the unreadable data years, and bErr records that they exist so the
        ' options dialog is opened near the end of loading.
        Dim stMsg As String = ""
        Dim bErr As Boolean = False
        Dim rect As Drawing.Rectangle
        Dim nDpiX, nDpiY As Integer

        Try

            ' The screen's DPI values are read through reflection from non-public static
            ' properties of SystemParameters, so the pixel working area can be converted to
            ' device-independent units.
            nDpiX = CInt(GetType(SystemParameters).GetProperty("DpiX", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing, Nothing))
            nDpiY = CInt(GetType(SystemParameters).GetProperty("Dpi", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing, Nothing))

            Dim scr As Forms.Screen = Forms.Screen.FromHandle(New System.Windows.Interop.WindowInteropHelper(Me).Handle)
            rect = scr.WorkingArea
            ' Pixels are scaled to 96-DPI units; for example, a working area 1920 pixels wide at
            ' 144 DPI gives 1920 * 96 / 144 = 1280.
            Dim iWMax = CInt(rect.Width * 96 / nDpiX)
            rect = scr.WorkingArea
            Dim iHMax = CInt(rect.Height * 96 / nDpiY)
            ' A window as wide as the working area or wider is shrunk to 20 units under it and
            ' moved to the left edge; MinWidth is lowered first, because otherwise it would clamp
            ' the new Width back up.
            If Me.Width >= iWMax Then
                If Me.MinWidth > iWMax Then
                    Me.MinWidth = iWMax - 20
                End If
                Me.Width = iWMax - 20
                Me.Left = 0
            End If
            ' Height follows the same rule as width, with the window moved to the top edge.
            If Me.Height >= iHMax Then
                If Me.MinHeight > iHMax Then
                    Me.MinHeight = iHMax - 20
                End If
                Me.Height = iHMax - 20
                Me.Top = 0
            End If

            ' The sizes set above become the restore bounds, because the window opens maximized
            ' right after.
            Me.WindowState = WindowState.Maximized

            '********************************************************************************
            'アプリケーション定義済設定(初プログラム実行時過程)
            '********************************************************************************
            If LanrimexUserSettings.Instance.initDocApp = "" Then

                For Each win As Object In My.Application.Windows
                    win.Visibility = Visibility.Collapsed
                Next
                mdlCommon.DoEvents()

                Dim Dlg As InitSetUpWindow = New InitSetUpWindow(True)
                Dlg.ShowDialog()
                My.Application.MainWindow.Visibility = Windows.Visibility.Visible
                mdlCommon.DoEvents()

            End If

            '再構築イベント(各年度の「MASTER.MDB」を削除→所定の情報で「MASTER.MDB」を構築→「USER.MDB」の生成)
            If MY_SUBJECT_CODE <> "J" Then
                ' A marker file in the Update folder of the database directory requests a rebuild
                ' at startup; a True result from the rebuild ends loading here.
                Dim dbFileFlag As String = IO.Path.Combine(LanrimexCommonSettings.Instance.databaseDir, "Update", "___$$$BootRebuild$$$___.$$$")
                If My.Computer.FileSystem.FileExists(dbFileFlag) Then
                    My.Application.MainWindow.Visibility = Windows.Visibility.Collapsed
                    mdlCommon.DoEvents()
                    If MenuTRebuildDB_PerformClick() Then
                        Exit Sub
                    End If
                    My.Application.MainWindow.Visibility = Windows.Visibility.Visible
                    mdlCommon.DoEvents()
                End If
            End If

            ' SetKamokuSentaku (its subject's category list) and CopyMDB_MasterToUser open the
            ' index database, whose path GetDBFilePath sets.
            If "" = pb_sIndexFilePath Then
                GetDBFilePath()
            End If
            SetKamokuSentaku()
            SetToolTips()
            ' textSize 1 selects the medium font and 2 the large one, and any other value falls
            ' back to small; only the selected size button gets the content "1", and the other two
            ' are cleared.
            Select Case LanrimexUserSettings.Instance.textSize
                Case 1
                    btnTextSizeS.Content = ""
                    btnTextSizeM.Content = "1"
                    btnTextSizeL.Content = ""
                    rtxtKaniHyouji.FontSize = pv_dTextSizeM
                Case 2
                    btnTextSizeS.Content = ""
                    btnTextSizeM.Content = ""
                    btnTextSizeL.Content = "1"
                    rtxtKaniHyouji.FontSize = pv_dTextSizeL
                Case Else
                    btnTextSizeS.Content = "1"
                    btnTextSizeM.Content = ""
                    btnTextSizeL.Content = ""
                    rtxtKaniHyouji.FontSize = pv_dTextSizeS
            End Select
            mdlCommon.DoEvents()

            CopyMDB_UpdateLog(200, True)
            CopyMDB_MasterToUser(True)
            My.Application.MainWindow.Visibility = Windows.Visibility.Visible
            mdlCommon.DoEvents()

            ' The Windows user level is worked out once from membership in the Administrators
            ' group and then kept in the settings, so later runs reuse the stored value.
            If LanrimexSettings.Instance.userLevelWindows = "" Then
                LanrimexSettings.Instance.userLevelWindows = IIf(mdlCommon.IsAdministratorsMember, "admin", "normal")
            End If

            'WEBコンポーネントすべてを更新
            If LanrimexSettings.Instance.userLevelWindows.ToLower = "admin".ToLower Then
                ' When the argument options contain "noupdate" in any letter case, the automatic
                ' web update is skipped; a True result from the update ends loading.
                If 0 <= pb_sArgOption.IndexOf("noupdate", StringComparison.OrdinalIgnoreCase) Then
                Else
                    If AutoWebUpdate() Then
                        Exit Sub
                    End If
                End If
            End If

            'データフォルダでデータベースにアクセスできるかチェックする
            With LanrimexCommonSettings.Instance
                ' Only the last entry of dataDir is checked, and only when it is not blank and
                ' starts with the same drive letter as sourceDir.
                If "" <> Trim(.dataDir(.dataDir.GetUpperBound(0))) Then
                    If Strings.Left(.dataDir(.dataDir.GetUpperBound(0)), 1) = Strings.Left(.sourceDir, 1) Then
                        ' The loop repeats the data-reference dialog while the folder is missing:
                        ' result 2 continues startup without the folder, result 3 closes the
                        ' window and stops loading, and any other result goes on to the
                        ' volume-label check.
                        While IO.Directory.Exists(.dataDir(.dataDir.GetUpperBound(0))) = False
                            Dim nResult As Integer = 0
                            My.Application.MainWindow.Visibility = Visibility.Collapsed
                            Dim dlg As DataRefWindow = New DataRefWindow("Lanrimex2019" & LanrimexSettings.Instance.subjectNameJP) With {.Owner = Me}
                            dlg.ShowDialog()
                            nResult = dlg.pb_nResult
                            If nResult = 2 Then
                                Exit While
                            ElseIf nResult = 3 Then
                                MyBase.Close()
                                Exit Sub
                            End If
                            ' The volume label of the folder's drive is read. A label starting
                            ' with the expected 13 characters also ends the loop, even if the
                            ' folder is still missing.
                            Dim wkDirName As String = Dir(IO.Directory.GetDirectoryRoot(.dataDir(.dataDir.GetUpperBound(0))), FileAttribute.Volume)
                            If 8 <= wkDirName.Length Then
                                Select Case MY_SUBJECT_CODE
                                    Case "E"
                                        ' This builds "LANRIMEX" & "19" & code & "_S", for example
                                        ' "LANRIMEX19M_S" for code M. Subject E also accepts the _E and
                                        ' _W labels. A label shorter than 8 characters shows the
                                        ' dialog again.
                                        If Strings.Left(wkDirName, 13) = "Lanrimex".ToUpper & "2019".Substring(2) & "E_E" _
                                                Or Strings.Left(wkDirName, 13) = "Lanrimex".ToUpper & "2019".Substring(2) & "E_W" _
                                                Or Strings.Left(wkDirName, 13) = "Lanrimex".ToUpper & "2019".Substring(2) & "E_S" Then
                                            Exit While
                                        End If
                                    Case Else
                                        If Strings.Left(wkDirName, 13) = "Lanrimex".ToUpper & "2019".Substring(2) & MY_SUBJECT_CODE & "_S" Then
                                            Exit While
                                        End If
                                End Select
                            End If
                        End While
                    End If
                End If
            End With

            ' The loop runs from the highest index down, so the newest year is listed first; index
            ' n is shown as the year 2000 + n with a full-width space in front and 年度 after it.
            For intCnt As Integer = UBound(pb_bDataRefNone, 1) To LBound(pb_bDataRefNone, 1) Step -1
                If pb_bDataRefNone(intCnt) Then
                    stMsg += (2000 + intCnt).ToString("　#年度") & vbCrLf
                End If
            Next intCnt
            ' Loading continues after this warning; bErr makes the options dialog open later so
            ' the data folders can be corrected.
            If "" <> stMsg Then
                My.Application.MainWindow.Visibility = Windows.Visibility.Collapsed
                MessageBox.Show("次の年度の問題データを参照できません。" & vbCrLf & stMsg & vbCrLf _
                      & "「ツール」→「オプション」→「データフォルダ」から該当年度のデータの参照先を確認し再設定してください。" _
                      , "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                bErr = True
            End If

            MenuESearchArea.IsChecked = True
            MenuEPreviewArea.IsChecked = True
            ' The preview column width comes from the user settings, with a floor of 360.
            With AreaPrevWidth
                .MinWidth = 360
                .Width = New GridLength(CDbl(LanrimexUserSettings.Instance.areaPreviewWidth))
            End With

            ' The 22-character string is the default column order, with one character per column;
            ' each reset menu is enabled only while its stored order differs from it.
            MenuEResetColumnsResult.IsEnabled = (LanrimexUserSettings.Instance.columnsOrderResult <> "0123456789ABCDEFGHIJKL")
            MenuEResetColumnsWel.IsEnabled = (LanrimexUserSettings.Instance.columnsOrderWel <> "0123456789ABCDEFGHIJKL")

            ' Rebuilding the database needs administrator level and any subject other than J, and
            ' the other tool menus need administrator level only. MenuHUserKey instead checks the
            ' separate userLevel setting.
            MenuTRebuildDB.IsEnabled = (LanrimexSettings.Instance.userLevelWindows.ToLower = "admin".ToLower And MY_SUBJECT_CODE <> "J")
            MenuTChmod.IsEnabled = (LanrimexSettings.Instance.userLevelWindows.ToLower = "admin".ToLower)
            MenuHSystemInfo.IsEnabled = True
            MenuTInstData.IsEnabled = (LanrimexSettings.Instance.userLevelWindows.ToLower = "admin".ToLower)
            MenuTWebUpdate.IsEnabled = (LanrimexSettings.Instance.userLevelWindows.ToLower = "admin".ToLower)
            MenuHUserKey.IsEnabled = (LanrimexUserSettings.Instance.userLevel.ToLower = "admin")

            InitSearchTree()

            rdoHidukeJun.IsChecked = True

            Dim stResultMsg As String = ""
            ' Each check returns an empty string when it has nothing to report, and any other text
            ' is shown as is.
            stResultMsg = SetText_HensyuExist()
            If "" <> stResultMsg Then
                MessageBox.Show(stResultMsg)
            End If
            stResultMsg = SetText_KaitouExist()
            If "" <> stResultMsg Then
                MessageBox.Show(stResultMsg)
            End If

            ' The SQL has to be set up before GetRecords fills the result grid, and the second
            ' grid is reset before it is rebuilt in the stored column order.
            InitSQL()

            GetRecords(fgResult)

            ResetWelGrid()
            InitializeWelGrid(LanrimexUserSettings.Instance.columnsOrderWel)

            ShowRecCount()

            ' This message only warns; startup still goes on with an empty result grid.
            If 0 >= fgResult.Rows.Count Then
                My.Application.MainWindow.Visibility = Windows.Visibility.Collapsed
                MessageBox.Show("該当するデータが１件もありません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If

            ' The search tree index is -1 while the first query is added to the history, and 0
            ' when the history is displayed.
            pb_nSearchTreeIndex = -1
            AddSQLhistory()
            pb_nSearchTreeIndex = 0
            ViewHistory()

            SetKeitouWord()
            JKInitDaigaku50List()
            JKInitTiikiList()

            SetDaibunruiWord()

            SetPreviewEnable()

            Me.Visibility = Visibility.Visible
            ' Calling the toggle twice leaves the preview tabs as they were, and on the way it
            ' applies the panel height, button content and tooltip that match that state.
            MenuEMaxMin_PerformClick()
            MenuEMaxMin_PerformClick()

            If bErr Then
                My.Application.MainWindow.Visibility = Windows.Visibility.Collapsed
                MenuTOption_PerformClick()
            End If

            ' When there are results, the first row is selected so that the result-grid controls
            ' become active.
            With fgResult
                If 0 < .Rows.Count Then
                    .SelectedIndex = 0
                    EnableResultGrid()
                    mdlCommon.DoEvents()
                End If
            End With

            My.Application.MainWindow.Visibility = Visibility.Collapsed

            ' Both grids are enabled only at this point, after loading has finished.
            fgResult.IsEnabled = True
            fgWel.IsEnabled = True

            ' The registration reminder appears only when it is enabled, at least one month has
            ' passed since the install date, and registration is not done; choosing to register
            ' opens the user key dialog.
            If LanrimexUserSettings.Instance.enableRegDialog() Then
                If Now >= DateAdd(DateInterval.Month, 1, LanrimexCommonSettings.Instance.installDate) Then
                    If Not mdlCommon.IsUserRegistDone() Then
                        Dim dlg As ToDoRegistWindow = New ToDoRegistWindow With {.Owner = Me}
                        dlg.ShowDialog()
                        If dlg.IsRegistNow() Then
                            MenuHUserKey_PerformClick()
                        End If
                    End If
                End If
            End If
            ' Choosing configuration in the year-selection dialog opens the options dialog.
            If LanrimexUserSettings.Instance.enableNendoDialog Then
                'IVスタート画面で対象年度を選択
                Dim dlg As SearchNendoWindow = New SearchNendoWindow With {.Owner = Me}
                dlg.ShowDialog()
                If dlg.IsConfigNow() Then
                    MenuTOption_PerformClick()
                End If
            End If


        Catch ex As Exception
            ' Any exception stops the rest of startup and shows the method name with the error
            ' number and description.
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    'ウィンドウが閉じる時の処理
    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing

        ' The closing flag is set before the preview text is updated, so it is already true while
        ' UpdateKaniHyouji runs.
        pv_bClosingForm = True

        UpdateKaniHyouji()

    End Sub

    'ウィンドウを閉じる処理
    Private Sub MainWindow_Closed(sender As Object, e As EventArgs) Handles Me.Closed

        My.Application.MainWindow.Close()
        ' Shutdown ends the application even if other windows are still open.
        My.Application.Shutdown()

    End Sub

    'フォルダブラウザを開いてPDFファイルを選択する
    Private Sub MenuFOpenPDF_Click(sender As Object, e As RoutedEventArgs) Handles MenuFOpenPDF.Click
        MenuFOpenPDF_PerformClick()
    End Sub
    Private Sub MenuFOpenPDF_PerformClick()
        ' OpenFolder receives a dialog filter and a type key, and the other Open menus differ only
        ' in these two arguments.
        OpenFolder("PDFファイル(*.PDF)|*.pdf", "PDF")
    End Sub

    'フォルダブラウザを開いてWordファイルを選択する
    Private Sub MenuFOpenWord_Click(sender As Object, e As RoutedEventArgs) Handles MenuFOpenWord.Click
        MenuFOpenWord_PerformClick()
    End Sub
    Private Sub MenuFOpenWord_PerformClick()
        OpenFolder("Wordファイル(*.DOC)|*.doc", "Word")
    End Sub

    'フォルダブラウザを開いて一太郎ファイルを選択する
    Private Sub MenuFOpenIchitaro_Click(sender As Object, e As RoutedEventArgs) Handles MenuFOpenIchitaro.Click
        MenuFOpenIchitaro_PerformClick()
    End Sub
    Private Sub MenuFOpenIchitaro_PerformClick()
        OpenFolder("一太郎ファイル(*.JTD)|*.jtd", "Ichitaro")
    End Sub

    'フォルダブラウザを開いてテキストファイルを選択する
    Private Sub MenuFOpenText_Click(sender As Object, e As RoutedEventArgs) Handles MenuFOpenText.Click
        MenuFOpenText_PerformClick()
    End Sub
    Private Sub MenuFOpenText_PerformClick()
        OpenFolder("テキストファイル(*.TXT)|*.TXT", "TXT")
    End Sub

    'Libフォルダにある選択されたファイルの処理を呼び出す
    Private Sub MenuFOpenLib_Click(sender As Object, e As RoutedEventArgs) Handles MenuFOpenLib.Click
        MenuFOpenLib_PerformClick()
    End Sub
    Private Sub MenuFOpenLib_PerformClick()
        Try
            Dim dlg As Microsoft.Win32.OpenFileDialog = New Microsoft.Win32.OpenFileDialog
            dlg.Filter = "すべてのファイル(*.*)|*.*"
            dlg.RestoreDirectory = True
            ' The dialog starts in the Utilities subfolder of the install directory and accepts
            ' any file type.
            dlg.InitialDirectory = IO.Path.Combine(LanrimexCommonSettings.Instance.initInstallDir, "Utilities")
            If dlg.ShowDialog() = True Then
                ' The chosen file is started through the shell, so it opens in the program
                ' associated with its type.
                Process.Start(dlg.FileName)
            End If
            dlg = Nothing
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    'アプリケーションの終了
    Private Sub MenuExit_Click(sender As Object, e As RoutedEventArgs) Handles MenuExit.Click
        MenuExit_PerformClick()
    End Sub
    Private Sub MenuExit_PerformClick()
        ' Close raises the Closing and Closed handlers above, and Closed shuts down the whole
        ' application.
        Me.Close()
    End Sub

    '音声のカレントプレーヤーで開く
    Private Sub MenuEOpenSound_Click(sender As Object, e As RoutedEventArgs) Handles MenuEOpenSound.Click
        MenuEOpenSound_PerformClick()
    End Sub
    Private Sub MenuEOpenSound_PerformClick()
        ' pv_nActiveGrid 0 means the result grid and 1 means the test-tray grid; for any other
        ' value, or a SelectedIndex of -1 (no row), nothing happens.
        Select Case pv_nActiveGrid
            Case 0
                If 0 <= fgResult.SelectedIndex Then
                    OpenFileSound(fgResult, True)
                End If
            Case 1
                If 0 <= fgWel.SelectedIndex Then
                    OpenFileSound(fgWel, True)
                End If
        End Select
    End Sub

    'PDF
    Private Sub MenuEEditPDF_Click(sender As Object, e As RoutedEventArgs) Handles MenuEEditPDF.Click
        MenuEEditPDF_PerformClick()
    End Sub
    Private Sub MenuEEditPDF_PerformClick()
        ' The dispatch by active grid and selection is the same as in the sound handler, here
        ' opening the PDF.
        Select Case pv_nActiveGrid
            Case 0
                If 0 <= fgResult.SelectedIndex Then
                    OpenFile("PDF", fgResult, False)
                End If
            Case 1
                If 0 <= fgWel.SelectedIndex Then
                    OpenFile("PDF", fgWel, False)
                End If
        End Select
    End Sub

    'テキスト
    Private Sub MenuEEditText_Click(sender As Object, e As RoutedEventArgs) Handles MenuEEditText.Click
        MenuEEditText_PerformClick()
    End Sub
    Private Sub MenuEEditText_PerformClick()
        ' The text handler uses the same dispatch as the other Edit handlers.
        Select Case pv_nActiveGrid
            Case 0
                If 0 <= fgResult.SelectedIndex Then
                    OpenTxtFile(fgResult, False)
                End If
            Case 1
                If 0 <= fgWel.SelectedIndex Then
                    OpenTxtFile(fgWel, False)
                End If
        End Select
    End Sub

    '一太郎・WORD
    Private Sub MenuEEditDoc_Click(sender As Object, e As RoutedEventArgs) Handles MenuEEditDoc.Click
        MenuEEditDoc_PerformClick()
    End Sub
    Private Sub MenuEEditDoc_PerformClick()
        ' The word-processor document opens with the same dispatch as the other Edit handlers.
        Select Case pv_nActiveGrid
            Case 0
                If 0 <= fgResult.SelectedIndex Then
                    OpenWpFile(True, fgResult, False, False)
                End If
            Case 1
                If 0 <= fgWel.SelectedIndex Then
                    OpenWpFile(True, fgWel, False, False)
                End If
        End Select
    End Sub

    '検索条件エリアの表示・非表示処理
    Private Sub MenuESearchArea_Click(sender As Object, e As RoutedEventArgs) Handles MenuESearchArea.Click
        MenuESearchArea_PerformClick()
    End Sub
    Private Sub MenuESearchArea_PerformClick()
        ' ControlSearchArea and ControlPreviewArea do the showing and hiding; these wrappers only
        ' give them a menu entry point.
        ControlSearchArea()
    End Sub

    'プレビューエリアの表示・非表示処理
    Private Sub MenuEPreviewArea_Click(sender As Object, e As RoutedEventArgs) Handles MenuEPreviewArea.Click
        MenuEPreviewArea_PerformClick()
    End Sub
    Private Sub MenuEPreviewArea_PerformClick()
        ControlPreviewArea()
    End Sub

    '簡易表示エリアの表示・非表示処理
    Private Sub MenuEMaxMin_Click(sender As Object, e As RoutedEventArgs) Handles MenuEMaxMin.Click
        MenuEMaxMin_PerformClick()
    End Sub
    Private Sub MenuEMaxMin_PerformClick()
        Try
            ' Hidden still reserves layout space, so the hidden branch also sets the panel row's
            ' height to 0 to give that space back.
            TabCtrPreview.Visibility = IIf(TabCtrPreview.IsVisible, Visibility.Hidden, Visibility.Visible)
            With btnSizeKaniHyouji
                ' While visible, the panel has a minimum of 400 and an automatic height, and the
                ' button is cleared and gets the minimize tooltip; while hidden, the button shows
                ' "1" with the maximize tooltip.
                If TabCtrPreview.IsVisible Then
                    pnlTabCtrPreview.MinHeight = 400
                    pnlTabCtrPreview.Height = GridLength.Auto
                    .Content = ""
                    .ToolTip = TIPS_KANIMIN
                Else
                    pnlTabCtrPreview.MinHeight = 0
                    pnlTabCtrPreview.Height = New GridLength(0)
                    .Content = "1"
                    .ToolTip = TIPS_KANIMAX
                End If
            End With
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    '学習テストトレイの項目表示を標準に戻す
    Private Sub MenuEResetColumnsWel_Click(sender As Object, e As RoutedEventArgs) Handles MenuEResetColumnsWel.Click
        Try
            If MessageBoxResult.OK = MessageBox.Show("テストトレイ項目の並び順を規定値に戻しますか？", "確認", MessageBoxButton.OKCancel, MessageBoxImage.Question) Then
                ' Each character of the default order string becomes the key of one column header:
                ' Strings.Left takes the first character, and Mid uses 1-based positions, so
                ' Mid(…, 11, 1) gives "A", which maps to 分類１.
                Dim col As Dictionary(Of String, String) = New Dictionary(Of String, String)
                col.Add(Strings.Left("0123456789ABCDEFGHIJKL", 1), "新着")
                col.Add(Mid("0123456789ABCDEFGHIJKL", 2, 1), "編集")
                col.Add(Mid("0123456789ABCDEFGHIJKL", 3, 1), "解答")
                col.Add(Mid("0123456789ABCDEFGHIJKL", 4, 1), "年度")
                col.Add(Mid("0123456789ABCDEFGHIJKL", 5, 1), "校種")
                col.Add(Mid("0123456789ABCDEFGHIJKL", 6, 1), "県名")
                col.Add(Mid("0123456789ABCDEFGHIJKL", 7, 1), "大学")
                col.Add(Mid("0123456789ABCDEFGHIJKL", 8, 1), "学部学科")
                col.Add(Mid("0123456789ABCDEFGHIJKL", 9, 1), "日程")
                col.Add(Mid("0123456789ABCDEFGHIJKL", 10, 1), "大問")
                col.Add(Mid("0123456789ABCDEFGHIJKL", 11, 1), "分類１")
                col.Add(Mid("0123456789ABCDEFGHIJKL", 12, 1), "分類２")
                col.Add(Mid("0123456789ABCDEFGHIJKL", 13, 1), "分類３")
                col.Add(Mid("0123456789ABCDEFGHIJKL", 14, 1), "分類４")
                col.Add(Mid("0123456789ABCDEFGHIJKL", 15, 1), "分類５")
                col.Add(Mid("0123456789ABCDEFGHIJKL", 16, 1), "分類６")
                col.Add(Mid("0123456789ABCDEFGHIJKL", 17, 1), "分類７")
                col.Add(Mid("0123456789ABCDEFGHIJKL", 18, 1), "分類８")
                col.Add(Mid("0123456789ABCDEFGHIJKL", 19, 1), "難易度")
                col.Add(Mid("0123456789ABCDEFGHIJKL", 20, 1), "解答方式")
                col.Add(Mid("0123456789ABCDEFGHIJKL", 21, 1), "メモ")
                col.Add(Mid("0123456789ABCDEFGHIJKL", 22, 1), "問題コード")
                ' The final layout has the check column first, then the 22 headers in default
                ' order, then four 非_ columns at the end; every name must exist in the table, or
                ' the lookup fails and the error box appears.
                Dim arrCol As String() = New String() {"チェック", col(Strings.Left("0123456789ABCDEFGHIJKL", 1)), col(Mid("0123456789ABCDEFGHIJKL", 2, 1)), col(Mid("0123456789ABCDEFGHIJKL", 3, 1)), col(Mid("0123456789ABCDEFGHIJKL", 4, 1)), col(Mid("0123456789ABCDEFGHIJKL", 5, 1)), col(Mid("0123456789ABCDEFGHIJKL", 6, 1)), col(Mid("0123456789ABCDEFGHIJKL", 7, 1)), col(Mid("0123456789ABCDEFGHIJKL", 8, 1)), col(Mid("0123456789ABCDEFGHIJKL", 9, 1)), col(Mid("0123456789ABCDEFGHIJKL", 10, 1)), col(Mid("0123456789ABCDEFGHIJKL", 11, 1)), col(Mid("0123456789ABCDEFGHIJKL", 12, 1)), col(Mid("0123456789ABCDEFGHIJKL", 13, 1)), col(Mid("0123456789ABCDEFGHIJKL", 14, 1)), col(Mid("0123456789ABCDEFGHIJKL", 15, 1)), col(Mid("0123456789ABCDEFGHIJKL", 16, 1)), col(Mid("0123456789ABCDEFGHIJKL", 17, 1)), col(Mid("0123456789ABCDEFGHIJKL", 18, 1)), col(Mid("0123456789ABCDEFGHIJKL", 19, 1)), col(Mid("0123456789ABCDEFGHIJKL", 20, 1)), col(Mid("0123456789ABCDEFGHIJKL", 21, 1)), col(Mid("0123456789ABCDEFGHIJKL", 22, 1)), "非_CommonNo", "非_NyushiInfo", "非_FileID", "非_検索条件"}
                ' The reordering happens on a copy of the grid's table, and the grid is then
                ' pointed at the copy's view.
                Dim datWel As DataTable = CType(fgWel.ItemsSource, DataView).Table.Copy
                ' Ordinals are set from index 0 upwards, so each column that is already placed
                ' stays put while later columns move in after it; for example, 年度 (key "3") ends
                ' up at ordinal 4.
                For intCnt As Integer = arrCol.GetLowerBound(0) To arrCol.GetUpperBound(0)
                    datWel.Columns(arrCol(intCnt)).SetOrdinal(intCnt)
                Next
                fgWel.ItemsSource = datWel.AsDataView
                InitializeWelGrid("0123456789ABCDEFGHIJKL")
                col = Nothing
                ' The default order is stored in the settings and recorded, and the menu test that
                ' follows is then always False, so the menu is greyed out until the order changes
                ' again.
                LanrimexUserSettings.Instance.columnsOrderWel = "0123456789ABCDEFGHIJKL"
                mdlCommon.RecordColumnsOrderWel()
                MenuEResetColumnsWel.IsEnabled = (LanrimexUserSettings.Instance.columnsOrderWel <> "0123456789ABCDEFGHIJKL")
            End If
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

End Class
