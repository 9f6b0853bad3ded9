' Handles the main window's help-menu commands and a few layout and data helpers. These open
' support and registration pages, write a system-information report to the desktop, show the
' user-key and version dialogs, and let the user pick a data file to open. The same code toggles
' the search and preview panes from their menu check states, decides whether to launch the silent
' web updater, and fills a FlexGrid from the shared SQL string pb_sSQLstring. State is shared
' through pb_ fields and the LanrimexUserSettings and LanrimexCommonSettings singletons. Most
' handlers catch every exception and show the method name and Err number in an error box.
Option Explicit On

Imports System.IO
Imports System.Text
Imports Microsoft.Win32
Imports C1.WPF.FlexGrid
Imports System.Windows
Imports System.Windows.Controls
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.Diagnostics

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Gives the window focus and pumps pending messages, then hands the support page URL to the
    ''' shell, which opens it in the default browser.
    ''' </summary>
    Private Sub MenuHSupport_Click(sender As Object, e As RoutedEventArgs) Handles MenuHSupport.Click
        Try
            Me.Focus()
            DoEvents()
            System.Diagnostics.Process.Start("http://product.jc-edu.co.jp/faq/index.php")
        Catch ex As Exception
            ' Inside a Catch, Err is filled from the caught exception, so the box shows the
            ' handler name, error number and description; the other handlers follow the same
            ' pattern.
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & CStr(Err.Number) & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub MenuHSystemInfo_Click(sender As Object, e As RoutedEventArgs) Handles MenuHSystemInfo.Click
        ' Cancel returns before anything is written; only OK goes on to build the report.
        If MessageBoxResult.Cancel = MessageBox.Show("システム情報を取得しますか？" & vbCrLf & vbCrLf & "プログラムの動作に問題がある場合、システム情報をサポートに送ることにより問題解決の役に立つ場合があります。", "確認", MessageBoxButton.OKCancel, MessageBoxImage.Question) Then Exit Sub
        ' The inner Try turns any failure during collection into a short notice, and sections
        ' already appended stay in the file.
        Try
            Try
                ' 出力ファイル名
                Dim fnam As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory),
                                                     "Lanrimex2019システム情報.txt")

                ' The wait cursor is set and DoEvents lets it draw before the slow queries; every
                ' exit path resets Cursor to Nothing.
                Me.Cursor = System.Windows.Input.Cursors.Wait
                DoEvents()

                ' 取得日時
                Using f1 As New System.IO.StreamWriter(fnam, False, System.Text.Encoding.GetEncoding("shift_jis"))
                    ' f1 is the only writer opened with append = False, so this step truncates any
                    ' older report and must run before the sections appended below.
                    f1.Write(Now.ToString & vbCrLf & vbCrLf)
                End Using

                ' OS
                Dim os = Environment.OSVersion
                Dim txt As String = "■■■■ OS ■■■■" & vbCrLf
                ' IIf picks "64" or "32" from Is64BitOperatingSystem; an empty service pack string
                ' prints as SP[].
                txt &= os.VersionString & " SP[" & os.ServicePack & "] ( " & IIf(Environment.Is64BitOperatingSystem, "64", "32") & "bit )" & vbCrLf & vbCrLf
                ' Each section opens its own shift_jis writer in append mode, so a later failure
                ' still leaves the earlier sections on disk.
                Using f2 As New System.IO.StreamWriter(fnam, True, System.Text.Encoding.GetEncoding("shift_jis"))
                    f2.Write(txt)
                End Using

                ' .Net Framework
                txt = "■■■■ .NET Framework ■■■■" & vbCrLf
                Dim psInfo As ProcessStartInfo = New ProcessStartInfo
                psInfo.FileName = "cmd.exe"
                ' cmd runs reg query on the NDP key, runs reg query again on each subkey line it
                ' returns, and keeps only lines containing "Version"; the output is captured and
                ' no window is shown.
                psInfo.Arguments = "/C for /f ""usebackq tokens=*"" %k in (`reg query ""HKLM\SOFTWARE\Microsoft\NET Framework Setup\NDP""`) do @(reg query ""%k"" | find ""Version"")"
                psInfo.CreateNoWindow = True
                psInfo.UseShellExecute = False
                psInfo.RedirectStandardOutput = True
                Using p1 As System.Diagnostics.Process = System.Diagnostics.Process.Start(psInfo)
                    ' ReadToEnd blocks until the child closes its output; the Replace collapses
                    ' each CR CR LF sequence into a single LF.
                    txt &= p1.StandardOutput.ReadToEnd().Replace(vbCr & vbCrLf, vbLf)
                End Using
                ' The same start info is reused with new arguments to read the Version value of
                ' v4\Full, a grandchild key that the non-recursive loop above does not reach.
                psInfo.Arguments = "/C reg query ""HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full"" | find "" Version"""
                Using p2 As System.Diagnostics.Process = System.Diagnostics.Process.Start(psInfo)
                    txt &= p2.StandardOutput.ReadToEnd().Replace(vbCr & vbCrLf, vbLf) & vbCrLf
                End Using
                Using f3 As New System.IO.StreamWriter(fnam, True, System.Text.Encoding.GetEncoding("shift_jis"))
                    f3.Write(txt)
                End Using

                ' IE
                txt = "■■■■ IE ■■■■" & vbCrLf
                ' WebBrowser.Version reports the installed Internet Explorer version; the control
                ' exists only to read it and is disposed at End Using.
                Using ie As New System.Windows.Forms.WebBrowser()
                    txt &= ie.Version.ToString & vbCrLf & vbCrLf
                    Using f4 As New System.IO.StreamWriter(fnam, True, System.Text.Encoding.GetEncoding("shift_jis"))
                        f4.Write(txt)
                    End Using
                End Using

                ' Word
                txt = "■■■■ Word ■■■■" & vbCrLf
                Dim Word As Object = Nothing
                Try
                    ' Late binding through CreateObject; if the COM class cannot be created or a
                    ' property read fails, the Catch writes 未インストール and the report continues.
                    Word = CreateObject("Word.Application")
                    txt &= "Version : " & Word.Version.ToString & vbCrLf
                    txt &= "Build   : " & Word.Build.ToString & vbCrLf
                    ' Quit closes the instance started here, and Finally drops the reference in
                    ' either case.
                    Word.Quit()
                Catch ex As Exception
                    txt &= "未インストール" & vbCrLf
                Finally
                    Word = Nothing
                End Try

                txt &= vbCrLf
                Using f5 As New System.IO.StreamWriter(fnam, True, System.Text.Encoding.GetEncoding("shift_jis"))
                    f5.Write(txt)
                End Using

                ' CPU
                txt = "■■■■ CPU ■■■■" & vbCrLf
                ' WMI query; one block of four properties is appended for each processor object
                ' returned, so two processors give two blocks.
                Dim Searcher As New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_Processor")
                For Each proc As System.Management.ManagementObject In Searcher.Get()
                    txt &= "CreationClassName : " & proc("CreationClassName") & vbCrLf
                    txt &= "MaxClockSpeed     : " & proc("MaxClockSpeed") & vbCrLf
                    txt &= "ExtClock          : " & proc("ExtClock") & "MHz" & vbCrLf
                    txt &= "Caption           : " & proc("Caption") & vbCrLf
                Next
                txt &= vbCrLf
                Using f6 As New System.IO.StreamWriter(fnam, True, System.Text.Encoding.GetEncoding("shift_jis"))
                    f6.Write(txt)
                End Using

                ' 物理メモリ
                Dim MemInfo As String = "■■■■ メモリ ■■■■" & vbCrLf
                ' {0:#,0} groups digits, so 8589934592 prints as 8,589,934,592 Bytes.
                MemInfo &= String.Format("合計物理メモリ　　 : {0:#,0} Bytes", My.Computer.Info.TotalPhysicalMemory) & vbCrLf
                MemInfo &= String.Format("利用可能物理メモリ : {0:#,0} Bytes", My.Computer.Info.AvailablePhysicalMemory) & vbCrLf
                MemInfo &= String.Format("合計仮想メモリ　　 : {0:#,0} Bytes", My.Computer.Info.TotalVirtualMemory) & vbCrLf
                MemInfo &= String.Format("利用可能仮想メモリ : {0:#,0} Bytes", My.Computer.Info.AvailableVirtualMemory) & vbCrLf
                MemInfo &= vbCrLf
                Using f7 As New System.IO.StreamWriter(fnam, True, System.Text.Encoding.GetEncoding("shift_jis"))
                    f7.Write(MemInfo)
                End Using

                ' ディスク
                Dim DiskInfo As String = "■■■■ ディスク ■■■■" & vbCrLf
                ' Every drive is listed by name. A drive that is not ready gets Not Ready, because
                ' reading its format or sizes would throw.
                For Each drive As DriveInfo In DriveInfo.GetDrives
                    DiskInfo &= drive.Name
                    If drive.IsReady = True Then
                        ' A second DriveInfo is built from the first letter only, so "C:\" becomes
                        ' "C", and it supplies the three size figures.
                        Dim driveSpace As New DriveInfo(drive.Name.Substring(0, 1))
                        DiskInfo &= vbTab & drive.DriveFormat & vbTab & drive.DriveType.ToString() & vbTab & drive.VolumeLabel & vbCrLf
                        DiskInfo &= String.Format("容量　　　　　　 : {0:#,0} Bytes", driveSpace.TotalSize) & vbCrLf
                        DiskInfo &= String.Format("空き容量　　　　 : {0:#,0} Bytes", driveSpace.TotalFreeSpace) & vbCrLf
                        ' No line break is added here; the one appended after the If ends this
                        ' line for both branches.
                        DiskInfo &= String.Format("ユーザの空き容量 : {0:#,0} Bytes", driveSpace.AvailableFreeSpace)
                    Else
                        DiskInfo &= vbTab & "Not Ready"
                    End If
                    DiskInfo &= vbCrLf
                Next
                DiskInfo &= vbCrLf
                Using f8 As New System.IO.StreamWriter(fnam, True, System.Text.Encoding.GetEncoding("shift_jis"))
                    f8.Write(DiskInfo)
                End Using

                ' レジストリエントリ
                Dim regInfo As String = "■■■■ レジストリ ■■■■" & vbCrLf
                ' HKLMのINFOキー配下の全キー
                Using regkeyHKLM As RegistryKey = _
                       RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine,
                                               Microsoft.Win32.RegistryView.Registry32)
                    ' The key is opened through the 32-bit registry view, so on a 64-bit OS the
                    ' values come from the 32-bit branch. A missing key gives Nothing and the HKLM
                    ' part stays empty.
                    Using regkeyLanrimex As RegistryKey = regkeyHKLM.OpenSubKey("SOFTWARE\LANRILOR\LANRIMEX2019\",
                                                                           RegistryKeyPermissionCheck.Default)
                        If regkeyLanrimex IsNot Nothing Then
                            For Each strDDKey As String In regkeyLanrimex.GetSubKeyNames
                                ' For each subkey, the values of its INFO child are written first
                                ' and then the subkey's own values, each under a bracketed path
                                ' heading.
                                regInfo &= "[HKLM\SOFTWARE\LANRILOR\LANRIMEX2019\" & strDDKey & "\INFO]" & vbCrLf
                                Using regkeyDD As RegistryKey = regkeyHKLM.OpenSubKey("SOFTWARE\LANRILOR\LANRIMEX2019\" & strDDKey & "\INFO", RegistryKeyPermissionCheck.Default)
                                    If regkeyDD IsNot Nothing Then
                                        For Each strVName As String In regkeyDD.GetValueNames
                                            regInfo &= strVName & "=" & regkeyDD.GetValue(strVName) & vbCrLf
                                        Next
                                        regkeyDD.Close()
                                    End If
                                End Using
                                regInfo &= "[HKLM\SOFTWARE\LANRILOR\LANRIMEX2019\" & strDDKey & "]" & vbCrLf
                                Using regkeyDD As RegistryKey = regkeyHKLM.OpenSubKey("SOFTWARE\LANRILOR\LANRIMEX2019\" & strDDKey, RegistryKeyPermissionCheck.Default)
                                    For Each strVName As String In regkeyDD.GetValueNames
                                        regInfo &= strVName & "=" & regkeyDD.GetValue(strVName) & vbCrLf
                                    Next
                                    regkeyDD.Close()
                                End Using
                            Next
                            regkeyLanrimex.Close()
                        End If
                    End Using
                    regkeyHKLM.Close()
                End Using
                ' HKCUのINFOキー配下の全キー
                Using regkeyHKCU As RegistryKey = _
                       RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.CurrentUser,
                                               Microsoft.Win32.RegistryView.Registry32)
                    Using regkeyLanrimex As RegistryKey = regkeyHKCU.OpenSubKey("SOFTWARE\LANRILOR\LANRIMEX2019\",
                                                                           RegistryKeyPermissionCheck.Default)
                        If regkeyLanrimex IsNot Nothing Then
                            For Each strDDKey As String In regkeyLanrimex.GetSubKeyNames
                                ' Under HKCU only each subkey's own values are written, with no
                                ' INFO section.
                                regInfo &= "[HKCU\SOFTWARE\LANRILOR\LANRIMEX2019\" & strDDKey & "]" & vbCrLf
                                Using regkeyDD As RegistryKey = regkeyHKCU.OpenSubKey("SOFTWARE\LANRILOR\LANRIMEX2019\" & strDDKey, RegistryKeyPermissionCheck.Default)
                                    For Each strVName As String In regkeyDD.GetValueNames
                                        regInfo &= strVName & "=" & regkeyDD.GetValue(strVName) & vbCrLf
                                    Next
                                    regkeyDD.Close()
                                End Using
                            Next
                            regkeyLanrimex.Close()
                        End If
                    End Using
                    regkeyHKCU.Close()
                End Using

                regInfo &= vbCrLf
                Using f9 As New System.IO.StreamWriter(fnam, True, System.Text.Encoding.GetEncoding("shift_jis"))
                    f9.Write(regInfo)
                End Using

                ' On success the cursor and focus are reset before the message tells the user
                ' where the file was saved.
                Me.Cursor = Nothing
                Me.Focus()
                MessageBox.Show("システム情報を取得しました。" & vbCrLf & vbCrLf & "デスクトップに作成された「Lanrimex2019システム情報」というファイルをメールに添付してお送りください。", "メッセージ", MessageBoxButton.OK, MessageBoxImage.Information)
            Catch ex As Exception
                Me.Cursor = Nothing
                MessageBox.Show("システム情報を取得できません", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        Catch ex As Exception
            Me.Cursor = Nothing
            ' This handler is reached only if the inner handler itself throws; Finally resets the
            ' cursor in every case.
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & CStr(Err.Number) & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub

    Private Sub MenuHUserRegist_Click(sender As Object, e As RoutedEventArgs) Handles MenuHUserRegist.Click
        Try
            Try
                ' Resolves regist.htm in HtmlFiles beside the executing assembly and lets the
                ' shell open it; any failure is reported as the file not being found.
                System.Diagnostics.Process.Start(IO.Path.Combine(IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location), "HtmlFiles", "regist.htm"))
            Catch ex As Exception
                MessageBox.Show("regist.htmが見つかりません", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & CStr(Err.Number) & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub MenuHSoftwareRegist_Click(sender As Object, e As RoutedEventArgs) Handles MenuHSoftwareRegist.Click
        Try
            Me.Focus()
            DoEvents()
            ' Uses the same focus-then-open sequence as the support item, with the registration
            ' page.
            System.Diagnostics.Process.Start("https://www.jc-edu.co.jp/support/reg/index.html")
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & CStr(Err.Number) & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub MenuHUserKey_Click(sender As Object, e As RoutedEventArgs) Handles MenuHUserKey.Click
        ' Delegates to a parameterless routine so that AutoWebUpdate can open the same dialog
        ' without a click event.
        MenuHUserKey_PerformClick()
    End Sub

    Private Sub MenuHUserKey_PerformClick()
        Try
            Dim frm As New UsrRegistWindow()
            frm.Owner = Me
            ' ShowDialog blocks until the dialog closes, and Owner keeps the dialog above the main
            ' window; Activate brings focus back here afterward.
            frm.ShowDialog()
            Activate()
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & CStr(Err.Number) & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub MenuHVersion_Click(sender As Object, e As RoutedEventArgs) Handles MenuHVersion.Click
        Try
            Dim frm As New VersionWindow()
            frm.Owner = Me
            ' Uses the same modal pattern as the user-key dialog.
            frm.ShowDialog()
            Activate()
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & CStr(Err.Number) & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ' ファイルを選択
    Private Sub OpenFolder(sFilter As String, sKind As String)
        Try
            Dim dlg As New Microsoft.Win32.OpenFileDialog
            dlg.Filter = sFilter
            ' Slots CInt(NENDO_NOW) - 2000 (19 for 2019) down to 0 are tried. The highest non-empty
            ' dataDir wins, and with all empty no dialog is shown.
            For i As Integer = CInt(NENDO_NOW) - 2000 To 0 Step -1
                If LanrimexCommonSettings.Instance.dataDir(i) = "" Then Continue For
                'ファイル名が入っていない それならお任せ
                dlg.RestoreDirectory = True
                ' The starting folder is the chosen data directory joined with sKind, so
                ' dataDir(19) = D:\Data and sKind = "xyz" give D:\Data\xyz.
                dlg.InitialDirectory = IO.Path.Combine(LanrimexCommonSettings.Instance.dataDir(i), sKind)

                Dim dtn = dlg.ShowDialog()
                ' GetValueOrDefault turns a Nothing result into False, so Cancel and closing the
                ' dialog both leave the loop. On OK the file opens in its associated program and
                ' the loop also ends, so at most one dialog appears.
                If Not dtn.GetValueOrDefault() Then Exit For
                ' OKボタンがクリックされたとき、選択されたファイルを開く
                System.Diagnostics.Process.Start(dlg.FileName)
                Exit For
            Next
            dlg = Nothing

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & CStr(Err.Number) & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ' 検索エリア
    Private Const TIPS_SRCHSHOW As String = "検索エリアを閉じます"
    Private Const TIPS_SRCHHIDE As String = "検索エリアを開きます"

    ''' <summary>
    ''' Sets the search row height from the menu check state; "= True" treats an indeterminate
    ''' Nothing as unchecked. Tag is "0" when open and "1" when closed, with matching tooltip text,
    ''' and the splitter stays collapsed in both states.
    ''' </summary>
    Private Sub ControlSearchArea()
        If MenuESearchArea.IsChecked = True Then
            AreaSearchHeight.Height = New GridLength(500)
            btnAreaHistorySplitter.Visibility = Visibility.Collapsed
            btnAreaHistorySplitter.Tag = "0"
            btnAreaHistorySplitter.ToolTip = TIPS_SRCHSHOW
        Else
            AreaSearchHeight.Height = New GridLength(34)
            btnAreaHistorySplitter.Visibility = Visibility.Collapsed
            btnAreaHistorySplitter.Tag = "1"
            btnAreaHistorySplitter.ToolTip = TIPS_SRCHHIDE
        End If
    End Sub

    ' プレビューエリア
    Private Const TIPS_PREVSHOW As String = "プレビューエリアを閉じます"
    Private Const TIPS_PREVHIDE As String = "プレビューエリアを開きます"

    ''' <summary>
    ''' The preview column is shown with the width stored in user settings and a floor of 360, or
    ''' hidden with width 0.
    ''' </summary>
    Private Sub ControlPreviewArea()
        If MenuEPreviewArea.IsChecked = True Then
            With AreaPrevWidth
                .MinWidth = 360
                .Width = New GridLength(LanrimexUserSettings.Instance.areaPreviewWidth)
            End With
            With btnAreaPrevSplitter
                .Visibility = Visibility.Collapsed
                .Tag = "0"
                .ToolTip = TIPS_PREVSHOW
            End With
            MenuEMaxMin.IsEnabled = True
        Else
            With AreaPrevWidth
                ' MinWidth is cleared as well, because a 360 floor would stop the column from
                ' collapsing to a width of 0.
                .MinWidth = 0
                .Width = New GridLength(0)
            End With
            With btnAreaPrevSplitter
                .Visibility = Visibility.Collapsed
                .Tag = "1"
                .ToolTip = TIPS_PREVHIDE
            End With
            ' MenuEMaxMin is enabled only while the preview is shown.
            MenuEMaxMin.IsEnabled = False
        End If
    End Sub



    ''' <summary>
    ''' Returns True only after the updater process starts and Close() is called. Every Exit
    ''' Function path passes through Finally with results still False.
    ''' </summary>
    Private Function AutoWebUpdate() As Boolean
        Dim results = False
        Try
            ' Nothing happens unless IsWebUpdateExecute accepts the stored update mode.
            If mdlCommon2.IsWebUpdateExecute(LanrimexUserSettings.Instance.updateMode) Then
                ' ユーザー登録を済ませていない
                If IsUserRegistDone() = False Then
                    ' The main window is hidden while the registration dialogs run.
                    My.Application.MainWindow.Visibility = Visibility.Collapsed
                    ' A positive pb_nWebUpdateInfo selects the first alert dialog; zero or a
                    ' negative value goes to the second alert.
                    If 0 < pb_nWebUpdateInfo Then   'ユーザー登録告知を表示していない
                        Dim frm As New AlertWebUpdateWindow()
                        frm.Owner = Me
                        frm.ShowDialog()

                        If True = frm.IsRegistInfo Then
                            Dim frmToDoRegist As New ToDoRegistWindow
                            frmToDoRegist.ShowDialog()

                            'ユーザー登録画面を表示する
                            If True = frmToDoRegist.IsRegistNow Then
                                MenuHUserKey_PerformClick()
                            End If
                            Exit Function
                        Else
                            ' アップデートファイルが見つかった(もしくは、ユーザー登録の「後で」)
                            If 0 < pb_nWebUpdateInfo Then
                                ' IsUpdateEnabled must confirm the update files before any update
                                ' is tried; otherwise a message explains why and the function
                                ' ends.
                                If IsUpdateEnabled() = False Then
                                    ' アップデートファイル、および、アップデートファイルがコピーされていない
                                    MessageBox.Show("問題データがハードディスクにコピーされていませんので、アップデートできません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                                    Exit Function
                                End If
                            Else
                                Exit Function
                            End If
                        End If
                    Else
                        ' 「ユーザー登録を促進する新規機能アップデートは、互換性の問題発生の危険性があるため」という画面を表示する
                        Dim frm As New AlertWebUpdate2Window
                        frm.Owner = Me
                        frm.ShowDialog()

                        'このダイアログで選択した場合、そのままにする
                        If frm.IsDontCare() Then
                            ' 「「アップデートファイル不整合」というメッセージ画面を表示」を"しない"設定
                            LanrimexUserSettings.Instance.updateMode = 3
                            ' The mode is stored both in the settings instance and through
                            ' SetRegValue as the string "3".
                            SetRegValue("WebUpdateMode", "3")
                        End If

                        ' ユーザー登録画面を表示する
                        If True = frm.IsRegistInfo Then
                            Dim frmToDoRegist As New ToDoRegistWindow
                            frmToDoRegist.ShowDialog()

                            'ユーザー登録画面を表示する
                            If True = frmToDoRegist.IsRegistNow Then
                                MenuHUserKey_PerformClick()
                            End If
                            Exit Function
                        End If
                        ' Without registration info, IsRegistNow opens the user-key dialog
                        ' directly. On every path through the second alert the function exits
                        ' before any update is launched.
                        If True = frm.IsRegistNow() Then
                            'ユーザー登録画面を表示する(「後で」不明）
                            MenuHUserKey_PerformClick()
                        End If
                        Exit Function
                    End If
                End If
                ' Registered users, and users who go on past the first alert, reach this check; if
                ' the update files are not enabled, nothing is launched.
                If IsUpdateEnabled() = False Then
                    ' アップデートファイル、および、アップデートファイルがコピーされていない
                    Exit Function
                End If
                ' アップデートファイル、および、アップデートファイルがコピーされている
                ' 自動アップデート実行
                Try
                    ' The ? in the name is replaced by MY_SUBJECT_CODE, so a code "X" gives
                    ' WebUpdateX.exe in the install folder, and the update file is passed as
                    ' silent[...].
                    Process.Start(IO.Path.Combine(LanrimexCommonSettings.Instance.initInstallDir, "WebUpdate?.exe".Replace("?", MY_SUBJECT_CODE)), "silent[" & LanrimexUserSettings.Instance.updateFile & "]")
                    results = True
                    ' The flag is set before Close(), so it is already True while the window
                    ' closes.
                    IsAutoWebUpdateExecute = True
                    Close()
                Catch ex As Exception
                    MessageBox.Show("Webアップデートプログラムが見つかりません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                End Try
            End If
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & CStr(Err.Number) & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            AutoWebUpdate = results
        End Try
    End Function


    ' データベースアクセス-----------------------------------------------------------------

    Public Function GetRecords(fgTarget As C1FlexGrid) As Integer
        Dim nResultCount As Integer = 0
        Try
            ' Rebuilds the select list and keeps everything from the first " FROM " onward. For
            ' example, "SELECT a,b FROM T WHERE c=1" becomes "SELECT " & RemakeSQL() & " FROM T
            ' WHERE c=1", and the shared string is overwritten. If " FROM " is absent, IndexOf
            ' returns -1, Substring throws, and the call returns 0.
            pb_sSQLstring = "SELECT " & RemakeSQL() & pb_sSQLstring.Substring(pb_sSQLstring.IndexOf(" FROM "))
            ' メイン検索のインスタンス生成
            Using adoConnectA As OleDbConnection = New OleDbConnection()
                adoConnectA.ConnectionString = mdlCommon2.CreateDBConnStr()
                ' Fill opens the closed connection and closes it again, and the Using blocks
                ' dispose the adapter and the connection.
                Using adoDataSetA As OleDbDataAdapter = New OleDbDataAdapter(pb_sSQLstring, adoConnectA)
                    Dim objDtSet As DataSet = New DataSet
                    adoDataSetA.Fill(objDtSet)
                    ' 検索結果登録件数
                    nResultCount = objDtSet.Tables(0).Rows.Count
                    ' With zero rows the grid keeps its previous ItemsSource and no column setup
                    ' runs.
                    If 0 < nResultCount Then
                        fgTarget.ItemsSource = objDtSet.Tables(0).AsDataView
                        ' Column order is reapplied from user settings whatever the target grid,
                        ' but only fgResult gets its first cell selected.
                        InitializeResultGrid(LanrimexUserSettings.Instance.columnsOrderResult)
                        If fgTarget Is fgResult Then
                            fgResult.Select(0, 0)
                        End If
                    End If
                End Using
                adoConnectA.Close()
            End Using
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & CStr(Err.Number) & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            ' The count is assigned in Finally, so after an exception and its message box the
            ' function returns 0.
            GetRecords = nResultCount
        End Try
    End Function

End Class
