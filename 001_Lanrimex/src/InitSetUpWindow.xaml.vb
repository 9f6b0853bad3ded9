' Runs a first-launch setup wizard that steps the user through pages of settings, then saves them
' and closes. Loaded binds the window's controls into a SET_OPTION through SetObject and shows the
' window. It then offers to inherit per-year data folders from earlier editions in
' GetOldLanrimexDataDir. Only after that does it load stored values with SetOption, so years
' marked while inheriting end up checked. btnForward_Click and btnBack_Click move pv_nPanelNum and
' PanelControl shows the matching page, with page 5 skipped for non-administrators. The window
' closes only after the finish step sets pv_bWindowClose, and on close an administrator may be
' offered removal of the previous edition.
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Win32
Imports C1.WPF
Imports System.ComponentModel
Imports System.Reflection
Imports System.IO


Public Class InitSetUpWindow
    ''' <summary>
    ''' Set from the constructor argument. When True, the Closed handler may offer to remove the
    ''' previous edition, but only for an administrator.
    ''' </summary>
    Private pv_bIsAlertUninstall As Boolean

    ''' <summary>
    ''' The flag defaults to False, so a plain New() gives a wizard that does nothing extra when it
    ''' closes.
    ''' </summary>
    Public Sub New(Optional bIsAlertUninstall As Boolean = False)

        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        pv_bIsAlertUninstall = bIsAlertUninstall
    End Sub
    ''' <summary>
    ''' Order matters here. Defaults are set first. The window is shown and DoEvents pumps messages
    ''' so it is on screen before GetOldLanrimexDataDir can raise its question box. SetOption runs
    ''' last so stored settings override the defaults. SetOption reads support() after
    ''' GetOldLanrimexDataDir has marked inherited years in it, which is why those years end up
    ''' checked.
    ''' </summary>
    Private Sub InitSetUpWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The title-bar close button is disabled. Together with the Closing handler, this leaves
        ' the finish step as the way out.
        Dim cClass = New WindowNotClose
        cClass.DisabledCloseButton(Me)

        ' typCurObject is used only for this load sequence; the finish step builds its own
        ' instance.
        Dim typCurObject = New SET_OPTION
        lblSubjectName.Content = "Lanrimex2019 " & LanrimexSettings.Instance.subjectNameJP
        ' Subject codes "T" and "Z" have years 2000 to 2005 cleared and locked, and "V" has only
        ' 2000. SetOption repeats these rules after loading stored values, because the stored
        ' flags could check those years again.
        If MY_SUBJECT_CODE = "T" Or MY_SUBJECT_CODE = "Z" Then
            chk2005.IsChecked = False : chk2005.IsEnabled = False
            chk2004.IsChecked = False : chk2004.IsEnabled = False
            chk2003.IsChecked = False : chk2003.IsEnabled = False
            chk2002.IsChecked = False : chk2002.IsEnabled = False
            chk2001.IsChecked = False : chk2001.IsEnabled = False
            chk2000.IsChecked = False : chk2000.IsEnabled = False
        End If
        If MY_SUBJECT_CODE = "V" Then
            chk2000.IsChecked = False : chk2000.IsEnabled = False
        End If
        ' IndexOf on the literal string turns a membership test into one call. Any of the six
        ' single-letter codes gives an index of 0 or more and locks the rdoIchitaro choice.
        If "BCMPTZ".IndexOf(MY_SUBJECT_CODE) >= 0 Then
            rdoIchitaro.IsEnabled = False
        Else
            rdoIchitaro.IsEnabled = True
        End If

        ' Setting these IsChecked values raises their Checked handlers. That fills the paper
        ' format list and the layout sample for the defaults before stored settings are applied.
        rdoWord.IsChecked = True
        rdoKougo.IsChecked = True
        chk2019.IsChecked = True

        ' rdoUpdateAuto_Checked enables the interval radio panel, and rdoUpdateFileAll_Checked
        ' disables the per-file checkboxes.
        rdoUpdateAuto.IsChecked = True
        rdoUpdateFileAll.IsChecked = True

        ' The Windows user level comes from Administrators group membership and is written to the
        ' shared settings. Page navigation and the update-target handlers compare against it.
        LanrimexSettings.Instance.userLevelWindows = IIf(IsAdministratorsMember, "admin", "normal")
        ' SetObject binds control references into typCurObject, so GetOldLanrimexDataDir can tick
        ' year checkboxes through it.
        SetObject(typCurObject)

        Show()
        Activate()
        DoEvents()

        GetOldLanrimexDataDir(typCurObject)
        SetOption(typCurObject)

        ' pv_nPanelNum starts at 1, so this first call shows Panel_1.
        PanelControl()
    End Sub
    ''' <summary>
    ''' Every close request is cancelled until pv_bWindowClose is set, which keeps the user inside
    ''' the wizard. Alt+F4 and a Close call from code are refused in the same way.
    ''' </summary>
    Private Sub InitSetUpWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        If pv_bWindowClose = True Then
            e.Cancel = False
        Else
            e.Cancel = True
        End If
    End Sub

    Private Sub InitSetUpWindow_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        ' Nothing happens on close unless the constructor asked for it and the Windows user level
        ' is admin.
        If pv_bIsAlertUninstall = True Then
            ' The user level is recomputed if it is still empty. The comparison below lowercases
            ' both sides, so "Admin" matches too.
            If LanrimexSettings.Instance.userLevelWindows = "" Then
                LanrimexSettings.Instance.userLevelWindows = IIf(IsAdministratorsMember, "admin", "normal")
            End If
            If LanrimexSettings.Instance.userLevelWindows.ToLower = "admin".ToLower Then
                ' The outer Try has an empty Catch, so any failure in the lookup, the prompt or
                ' registry access ends the handler silently. For instance, a missing Uninstall key
                ' makes GetUninstallCommand throw and nothing is shown.
                Try
                    ' The previous edition's product name, e.g. "Lanrimex2018".
                    Dim sPrevProduct As String = "Lanrimex" & (CInt(CURRENT_PROGRAM_YEAR) - 1).ToString("D4")
                    ' Codes "T" and "Z" share one fixed subject label in the display name; other
                    ' codes use subjectNameJP. The name searched is therefore the previous product
                    ' name followed by that label.
                    Dim sProgramName As String = sPrevProduct & IIf(MY_SUBJECT_CODE = "T" Or MY_SUBJECT_CODE = "Z", "地学・総合", LanrimexSettings.Instance.subjectNameJP)
                    ' An empty result means no uninstall entry matched both the publisher and the
                    ' display name; the Else branch handles that case.
                    Dim sUninstallCommand As String = GetUninstallCommand(sProgramName)
                    If sUninstallCommand <> "" Then
                        Dim rc As System.Windows.MessageBoxResult
                        ' The user is asked first. Choosing No skips both the uninstaller and the
                        ' registry tool.
                        rc = MessageBox.Show("ここで " & sProgramName & " をアンインストールしますか？", "確認", MessageBoxButton.YesNo, MessageBoxImage.Question)
                        If rc = System.Windows.MessageBoxResult.Yes Then
                            Try
                                ' The stored command is split at the first slash. The file name is
                                ' the text up to two characters before the slash, dropping the
                                ' separating space, and the arguments are "/qn " plus the slash
                                ' onward. For "setup.exe /X{id}" the slash is at index 10, so
                                ' FileName is "setup.exe" and Arguments is "/qn /X{id}". A command
                                ' without a slash makes Substring throw, and the warning below is
                                ' shown.
                                Dim obProcess = New Process With {
                                       .StartInfo = New ProcessStartInfo With {
                                        .FileName = sUninstallCommand.Substring(0, sUninstallCommand.IndexOf("/") - 1),
                                        .Arguments = "/qn " & sUninstallCommand.Substring(sUninstallCommand.IndexOf("/"))
                                       }
                                      }
                                obProcess.Start()
                                ' Waiting for exit ensures the uninstaller has finished before the
                                ' registry tool touches the previous edition's key.
                                obProcess.WaitForExit()
                                ' The second Process is created outside the inner Try so its Catch
                                ' can still close it.
                                Dim obProcess2 = New Process
                                Try
                                    With obProcess2
                                        ' After the uninstaller exits, LanrimexRegTool runs from the
                                        ' install folder with "del Lanrimex2018\" plus subjectNameEN.
                                        ' Error number 5 is ignored; any other error is shown and
                                        ' ends the handler.
                                        .StartInfo.FileName = Path.Combine(LanrimexCommonSettings.Instance.initInstallDir, "LanrimexRegTool.exe")
                                        .StartInfo.Arguments = "del " & sPrevProduct & "\" & LanrimexSettings.Instance.subjectNameEN
                                        .Start()
                                        .WaitForExit()
                                        Dim rtn As Integer = .ExitCode
                                        .Close()
                                    End With
                                Catch ex As Exception
                                    If Err.Number = 5 Then
                                        obProcess2.Close()
                                    Else
                                        MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
                                        Return
                                    End If
                                End Try
                            Catch ex As Exception
                                ' Any exception from starting the uninstaller, including a bad
                                ' split of the command, lands here and shows a warning naming the
                                ' product. The registry tool is then not run.
                                MessageBox.Show(sProgramName & " をアンインストールできませんでした。", "確認", MessageBoxButton.OK, MessageBoxImage.Warning)
                            End Try
                        End If
                    Else
                        ' When there is no uninstall entry for these codes, the previous edition's
                        ' key under a fixed subkey name is removed with LanrimexRegTool, but only if
                        ' that key exists.
                        If sUninstallCommand = "" And MY_SUBJECT_CODE = "T" Then
                            ' Both branches open HKEY_LOCAL_MACHINE in the 32-bit view. On 64-bit
                            ' Windows this reads the redirected WOW6432Node tree, the same view
                            ' GetUninstallCommand and GetOldLanrimexDataDir use.
                            Using baseKey As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
                                ' OpenSubKey returns Nothing when the key is absent, which skips
                                ' the tool entirely.
                                Using regKey As RegistryKey = baseKey.OpenSubKey("SOFTWARE\LANRILOR\" & sPrevProduct & "\Earth", RegistryKeyPermissionCheck.Default)
                                    If regKey IsNot Nothing Then
                                        Try
                                            Using obProcess = New Process
                                                With obProcess
                                                    .StartInfo.FileName = Path.Combine(LanrimexCommonSettings.Instance.initInstallDir, "LanrimexRegTool.exe")
                                                    .StartInfo.Arguments = "del " & sPrevProduct & "\" & "Earth"
                                                    .Start()
                                                    .WaitForExit()
                                                    .Close()
                                                End With
                                            End Using
                                        Catch ex As Exception
                                            ' Error 5 falls through to regKey.Close. Any other
                                            ' error shows a message and returns, leaving the Using
                                            ' blocks to dispose the keys.
                                            If Err.Number = 5 Then
                                            Else
                                                MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
                                                Return
                                            End If
                                        End Try
                                        ' The key is closed explicitly after the tool runs; the
                                        ' Using block would dispose it anyway.
                                        regKey.Close()
                                    End If
                                End Using
                                baseKey.Close()
                            End Using
                        End If
                        ' Same sequence as the "T" branch, for code "Z" with the "General" subkey.
                        If sUninstallCommand = "" And MY_SUBJECT_CODE = "Z" Then
                            Using baseKey As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
                                Using regKey As RegistryKey = baseKey.OpenSubKey("SOFTWARE\LANRILOR\" & sPrevProduct & "\General", RegistryKeyPermissionCheck.Default)
                                    If regKey IsNot Nothing Then
                                        Try
                                            Using obProcess = New Process
                                                With obProcess
                                                    .StartInfo.FileName = Path.Combine(LanrimexCommonSettings.Instance.initInstallDir, "LanrimexRegTool.exe")
                                                    .StartInfo.Arguments = "del " & sPrevProduct & "\" & "General"
                                                    .Start()
                                                    .WaitForExit()
                                                    .Close()
                                                End With
                                            End Using
                                        Catch ex As Exception
                                            If Err.Number = 5 Then
                                            Else
                                                MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
                                                Return
                                            End If
                                        End Try
                                        regKey.Close()
                                    End If
                                End Using
                                baseKey.Close()
                            End Using
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Read only by the Closing handler, and set only just before Close at the finish step.
    ''' </summary>
    Private pv_bWindowClose As Boolean = False
    ''' <summary>
    ''' Scans every subkey of the 32-bit Uninstall key under HKEY_LOCAL_MACHINE. It returns the
    ''' UninstallString of the first entry whose Publisher and DisplayName both equal the expected
    ''' texts exactly, case included. It returns an empty string when none match.
    ''' </summary>
    Private Function GetUninstallCommand(sProgramName As String) As String
        Dim sUninstallString As String = ""
        Const subKey As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\"
        Using baseKey As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
            ' If the Uninstall key cannot be opened, regKey is Nothing and GetSubKeyNames throws.
            ' This method has no Catch for that, so the exception goes to the caller.
            Using regKey As RegistryKey = baseKey.OpenSubKey(subKey, RegistryKeyPermissionCheck.Default)
                For Each csProgramCode As String In regKey.GetSubKeyNames
                    ' Each entry is reopened from baseKey using the full path, not from regKey.
                    Using regSubKey As RegistryKey = baseKey.OpenSubKey(subKey & csProgramCode)
                        If regSubKey IsNot Nothing Then
                            Try
                                ' And evaluates both sides, so an entry lacking either Publisher
                                ' or DisplayName gets Nothing from GetValue and ToString throws.
                                ' The empty Catch then skips that entry and the loop goes on to
                                ' the next.
                                If regSubKey.GetValue("Publisher").ToString = "株式会社torvevo" And regSubKey.GetValue("DisplayName").ToString = sProgramName Then
                                    sUninstallString = regSubKey.GetValue("UninstallString").ToString
                                    ' Exit For leaves the loop from inside the Using, which still
                                    ' disposes regSubKey.
                                    Exit For
                                End If
                                regSubKey.Close()
                            Catch ex As Exception
                            End Try
                        End If
                    End Using
                Next
                regKey.Close()
            End Using
            baseKey.Close()
        End Using
        Return sUninstallString
    End Function
    ''' <summary>
    ''' Current wizard page, 0 to 6; only btnBack_Click and btnForward_Click change it.
    ''' </summary>
    Private pv_nPanelNum As Integer = 1
    ''' <summary>
    ''' Hides every page, then shows the one selected by pv_nPanelNum and sets the buttons. Back is
    ''' off on pages 0 and 1, Forward is off on page 0, and page 6 relabels Forward with the finish
    ''' caption. A value outside 0 to 6 leaves all pages hidden and the buttons unchanged.
    ''' </summary>
    Private Sub PanelControl()
        '全てのパネルを不可視にし
        Panel_0.Visibility = Visibility.Hidden
        Panel_1.Visibility = Visibility.Hidden
        Panel_2.Visibility = Visibility.Hidden
        Panel_3.Visibility = Visibility.Hidden
        Panel_4.Visibility = Visibility.Hidden
        Panel_5.Visibility = Visibility.Hidden
        Panel_6.Visibility = Visibility.Hidden
        'ボタンは継続

        Select Case pv_nPanelNum
            Case 0
                Panel_0.Visibility = Visibility.Visible
                btnForward.Content = "次へ"
                btnForward.IsEnabled = False
                btnBack.IsEnabled = False
            Case 1
                Panel_1.Visibility = Visibility.Visible
                btnForward.Content = "次へ"
                btnForward.IsEnabled = True
                btnBack.IsEnabled = False
            Case 2
                Panel_2.Visibility = Visibility.Visible
                btnForward.Content = "次へ"
                btnForward.IsEnabled = True
                btnBack.IsEnabled = True
            Case 3
                Panel_3.Visibility = Visibility.Visible
                btnForward.Content = "次へ"
                btnForward.IsEnabled = True
                btnBack.IsEnabled = True
            Case 4
                Panel_4.Visibility = Visibility.Visible
                btnForward.Content = "次へ"
                btnForward.IsEnabled = True
                btnBack.IsEnabled = True
            Case 5
                Panel_5.Visibility = Visibility.Visible
                btnForward.Content = "次へ"
                btnForward.IsEnabled = True
                btnBack.IsEnabled = True
            Case 6
                Panel_6.Visibility = Visibility.Visible
                btnForward.Content = "完了"
                btnForward.IsEnabled = True
                btnBack.IsEnabled = True
        End Select
    End Sub
    Private Sub btnBack_Click(sender As Object, e As RoutedEventArgs) Handles btnBack.Click
        ' PanelControl disables Back on page 1, so this button cannot push the page below 1.
        pv_nPanelNum -= 1
        ' Page 5 is skipped for non-administrators going back as well, so from page 6 they land on
        ' page 4.
        If LanrimexSettings.Instance.userLevelWindows.ToLower <> "admin".ToLower AndAlso pv_nPanelNum = 5 Then pv_nPanelNum -= 1
        PanelControl()
    End Sub

    ''' <summary>
    ''' Pages 4 and 5 are validated before moving on; on error a message is shown and the page
    ''' stays. On page 6 the settings are saved and the window closes instead of advancing.
    ''' </summary>
    Private Sub btnForward_Click(sender As Object, e As RoutedEventArgs) Handles btnForward.Click
        Dim bError As Boolean = False
        If pv_nPanelNum = 4 Then
            ' IsChecked is Nullable(Of Boolean), and Or over the boxes is True as soon as one is
            ' checked. Not of that raises the error when every year box is False.
            If Not ( _
                    chk2019.IsChecked _
                    Or chk2018.IsChecked _
                    Or chk2017.IsChecked _
                    Or chk2016.IsChecked _
                    Or chk2015.IsChecked _
                    Or chk2014.IsChecked _
                    Or chk2013.IsChecked _
                    Or chk2012.IsChecked _
                    Or chk2011.IsChecked _
                    Or chk2010.IsChecked _
                    Or chk2009.IsChecked _
                    Or chk2008.IsChecked _
                    Or chk2007.IsChecked _
                    Or chk2006.IsChecked _
                    Or chk2005.IsChecked _
                    Or chk2004.IsChecked _
                    Or chk2003.IsChecked _
                    Or chk2002.IsChecked _
                    Or chk2001.IsChecked _
                    Or chk2000.IsChecked _
                   ) Then
                bError = True

            End If
            If bError = True Then
                MessageBox.Show("検索対象とする年度が選択されていません。" & vbCrLf & "いずれかの年度にチェックを入れてください。", "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
                Exit Sub
            End If
        End If


        ' Both page 5 checks share bError, and the file-selection check runs before the proxy
        ' check.
        If pv_nPanelNum = 5 Then
            ' The file check applies only when rdoTargetAll and rdoUpdateFileParts are both
            ' selected. With rdoUpdateFileAll or rdoUpdateFileManual, no file box is required.
            If rdoTargetAll.IsChecked = True Then
                If Not (chkUpdateFileWord.IsChecked _
                    Or chkUpdateFileIchitaro.IsChecked _
                    Or chkUpdateFilePDF.IsChecked _
                    Or chkUpdateFileTXT.IsChecked _
                    Or chkUpdateFileTXT0.IsChecked) And rdoUpdateFileParts.IsChecked = True Then
                    bError = True
                End If
            End If

            If bError = True Then
                MessageBox.Show("Webアップデート対象とするファイルが選択されていません。" & vbCrLf & "いずれかのファイルにチェックを入れてください。", "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
                Exit Sub
            End If

            If chkUseProxy.IsChecked = True Then
                If Trim(txtProxyURL.Text) <> "" Then
                    Try
                        Dim proxyUri As System.Uri = New System.Uri(
                            "http://" & txtProxyURL.Text.Trim() &
                            IIf(txtProxyPort.Text.Trim() <> "", ":" & txtProxyPort.Text.Trim(), ""))
                        Dim myProxy As New System.Net.WebProxy(proxyUri)
                    Catch ex As Exception
                        MessageBox.Show("プロキシサーバーが正しく指定されていません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
                        Exit Sub
                    End Try
                Else
                    MessageBox.Show("プロキシサーバーが正しく指定されていません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
                    Exit Sub
                End If
            End If

        End If

        ' A new SET_OPTION is filled with the same control references SetObject uses. The txtDir,
        ' chkUpdate and rdoAuto/rdoManual fields are left unset here.
        If pv_nPanelNum = 6 Then
            Dim typCurObject = New SET_OPTION
            typCurObject.rdoWord = rdoWord
            typCurObject.rdoIchitaro = rdoIchitaro
            typCurObject.lboxPaperFormat = lboxPaperFormat

            typCurObject.rdoKougo = rdoKougo
            typCurObject.rdoBetubetu = rdoBetubetu
            typCurObject.rdoMondaiOnly = rdoMondaiOnly
            typCurObject.rdoKaitouOnly = rdoKaitouOnly

            typCurObject.chkHistory = chkHistory
            typCurObject.chkOPutFileNo = chkOPutFileNo
            typCurObject.chkOPutNendo = chkOPutNendo
            typCurObject.chkOPutNittei = chkOPutNittei
            typCurObject.chkOPutMemo = chkOPutMemo
            typCurObject.chkOPutJoken = chkOPutJoken
            typCurObject.chkOPutBunrui = chkOPutBunrui
            typCurObject.chkOPutBikou = chkOPutBikou
            typCurObject.chk2019 = chk2019
            typCurObject.chk2018 = chk2018
            typCurObject.chk2017 = chk2017
            typCurObject.chk2016 = chk2016
            typCurObject.chk2015 = chk2015
            typCurObject.chk2014 = chk2014
            typCurObject.chk2013 = chk2013
            typCurObject.chk2012 = chk2012
            typCurObject.chk2011 = chk2011
            typCurObject.chk2010 = chk2010
            typCurObject.chk2009 = chk2009
            typCurObject.chk2008 = chk2008
            typCurObject.chk2007 = chk2007
            typCurObject.chk2006 = chk2006
            typCurObject.chk2005 = chk2005
            typCurObject.chk2004 = chk2004
            typCurObject.chk2003 = chk2003
            typCurObject.chk2002 = chk2002
            typCurObject.chk2001 = chk2001
            typCurObject.chk2000 = chk2000

            typCurObject.rdoPreDspON = rdoPreDspON
            typCurObject.rdoPreDspOFF = rdoPreDspOFF

            typCurObject.rdoUpdateAuto = rdoUpdateAuto
            typCurObject.rdoUpdateDay = rdoUpdateDay
            typCurObject.rdoUpdateWeek = rdoUpdateWeek
            typCurObject.rdoUpdateMonth = rdoUpdateMonth
            typCurObject.rdoUpdateManual = rdoUpdateManual
            typCurObject.rdoTargetAll = rdoTargetAll
            typCurObject.rdoTargetNotAll = rdoTargetNotAll
            typCurObject.rdoUpdateFileAll = rdoUpdateFileAll
            typCurObject.rdoUpdateFileParts = rdoUpdateFileParts
            typCurObject.rdoUpdateFileManual = rdoUpdateFileManual
            typCurObject.chkUpdateFileWord = chkUpdateFileWord
            typCurObject.chkUpdateFileIchitaro = chkUpdateFileIchitaro
            typCurObject.chkUpdateFilePDF = chkUpdateFilePDF
            typCurObject.chkUpdateFileTXT = chkUpdateFileTXT
            typCurObject.chkUpdateFileTXT0 = chkUpdateFileTXT0
            typCurObject.chkUseProxy = chkUseProxy
            typCurObject.txtProxyURL = txtProxyURL
            typCurObject.txtProxyPort = txtProxyPort

            ' Buttons are disabled and the wait cursor is shown, and DoEvents lets that repaint
            ' before the save. This stops the user from clicking again while it runs.
            btnForward.IsEnabled = False
            btnBack.IsEnabled = False
            Cursor = Input.Cursors.Wait
            DoEvents()

            ' SaveLanrimexSetting runs before ReadLanrimexSetting. pv_bWindowClose is set only
            ' after both, so the Closing handler lets the following Close through.
            SaveLanrimexSetting(typCurObject)
            ReadLanrimexSetting()
            pv_bWindowClose = True
            Me.Close()
        Else
            pv_nPanelNum += 1
            ' Non-administrators jump from page 4 straight to page 6, so page 5 and its checks
            ' never run for them.
            If LanrimexSettings.Instance.userLevelWindows.ToLower <> "admin".ToLower AndAlso pv_nPanelNum = 5 Then pv_nPanelNum += 1
            PanelControl()
        End If
    End Sub

    ''' <summary>
    ''' Refills the paper format list for the chosen application; SetOption afterwards selects the
    ''' stored template in it.
    ''' </summary>
    Private Sub rdoWord_Checked(sender As Object, e As RoutedEventArgs) Handles rdoWord.Checked
        SetPaperSizeList(lboxPaperFormat, "Word")
    End Sub

    Private Sub rdoIchitaro_Checked(sender As Object, e As RoutedEventArgs) Handles rdoIchitaro.Checked
        SetPaperSizeList(lboxPaperFormat, "Ichitaro")
    End Sub

    ''' <summary>
    ''' Each layout radio passes its own code, 1 to 4, to ViewOutputLayout to redraw the sample in
    ''' rchJunjoSample. SetOption's stored testMakeOrder uses 1 to 3 for the last three choices, one
    ''' lower than these codes.
    ''' </summary>
    Private Sub rdoKougo_Checked(sender As Object, e As RoutedEventArgs) Handles rdoKougo.Checked
        ViewOutputLayout(1, rchJunjoSample)
    End Sub

    Private Sub rdoBetubetu_Checked(sender As Object, e As RoutedEventArgs) Handles rdoBetubetu.Checked
        ViewOutputLayout(2, rchJunjoSample)
    End Sub

    Private Sub rdoMondaiOnly_Checked(sender As Object, e As RoutedEventArgs) Handles rdoMondaiOnly.Checked
        ViewOutputLayout(3, rchJunjoSample)
    End Sub

    Private Sub rdoKaitouOnly_Checked(sender As Object, e As RoutedEventArgs) Handles rdoKaitouOnly.Checked
        ViewOutputLayout(4, rchJunjoSample)
    End Sub

    ''' <summary>
    ''' Clicking a layout image selects its radio, whose Checked handler then redraws the sample.
    ''' </summary>
    Private Sub imgKougo_MouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles imgKougo.MouseLeftButtonDown
        rdoKougo.IsChecked = True
    End Sub

    Private Sub imgBetubetu_MouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles imgBetubetu.MouseLeftButtonDown
        rdoBetubetu.IsChecked = True
    End Sub

    Private Sub imgMondaiOnly_MouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles imgMondaiOnly.MouseLeftButtonDown
        rdoMondaiOnly.IsChecked = True
    End Sub

    Private Sub imgKaitouOnly_MouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles imgKaitouOnly.MouseLeftButtonDown
        rdoKaitouOnly.IsChecked = True
    End Sub

    ''' <summary>
    ''' Click is raised by user interaction, not by setting IsChecked in code. So only the user's
    ''' own changes to a year box set the shared change flag.
    ''' </summary>
    Private Sub chk2019_Click(sender As Object, e As RoutedEventArgs) Handles chk2019.Click
        mdlCommon.pb_bChangeConfigFlag = True
    End Sub
    Private Sub chk2018_Click(sender As Object, e As RoutedEventArgs) Handles chk2018.Click
        mdlCommon.pb_bChangeConfigFlag = True
    End Sub
    Private Sub chk2017_Click(sender As Object, e As RoutedEventArgs) Handles chk2017.Click
        mdlCommon.pb_bChangeConfigFlag = True
    End Sub
    Private Sub chk2016_Click(sender As Object, e As RoutedEventArgs) Handles chk2016.Click
        mdlCommon.pb_bChangeConfigFlag = True
    End Sub
    Private Sub chk2015_Click(sender As Object, e As RoutedEventArgs) Handles chk2015.Click
        mdlCommon.pb_bChangeConfigFlag = True
    End Sub
    Private Sub chk2014_Click(sender As Object, e As RoutedEventArgs) Handles chk2014.Click
        mdlCommon.pb_bChangeConfigFlag = True
    End Sub
    Private Sub chk2013_Click(sender As Object, e As RoutedEventArgs) Handles chk2013.Click
        mdlCommon.pb_bChangeConfigFlag = True
    End Sub
    Private Sub chk2012_Click(sender As Object, e As RoutedEventArgs) Handles chk2012.Click
        mdlCommon.pb_bChangeConfigFlag = True
    End Sub
    Private Sub chk2011_Click(sender As Object, e As RoutedEventArgs) Handles chk2011.Click
        mdlCommon.pb_bChangeConfigFlag = True
    End Sub
    Private Sub chk2010_Click(sender As Object, e As RoutedEventArgs) Handles chk2010.Click
        mdlCommon.pb_bChangeConfigFlag = True
    End Sub
    Private Sub chk2009_Click(sender As Object, e As RoutedEventArgs) Handles chk2009.Click
        mdlCommon.pb_bChangeConfigFlag = True
    End Sub
    Private Sub chk2008_Click(sender As Object, e As RoutedEventArgs) Handles chk2008.Click
        mdlCommon.pb_bChangeConfigFlag = True
    End Sub
    Private Sub chk2007_Click(sender As Object, e As RoutedEventArgs) Handles chk2007.Click
        mdlCommon.pb_bChangeConfigFlag = True
    End Sub
    Private Sub chk2006_Click(sender As Object, e As RoutedEventArgs) Handles chk2006.Click
        mdlCommon.pb_bChangeConfigFlag = True
    End Sub
    Private Sub chk2005_Click(sender As Object, e As RoutedEventArgs) Handles chk2005.Click
        mdlCommon.pb_bChangeConfigFlag = True
    End Sub
    Private Sub chk2004_Click(sender As Object, e As RoutedEventArgs) Handles chk2004.Click
        mdlCommon.pb_bChangeConfigFlag = True
    End Sub
    Private Sub chk2003_Click(sender As Object, e As RoutedEventArgs) Handles chk2003.Click
        mdlCommon.pb_bChangeConfigFlag = True
    End Sub
    Private Sub chk2002_Click(sender As Object, e As RoutedEventArgs) Handles chk2002.Click
        mdlCommon.pb_bChangeConfigFlag = True
    End Sub
    Private Sub chk2001_Click(sender As Object, e As RoutedEventArgs) Handles chk2001.Click
        mdlCommon.pb_bChangeConfigFlag = True
    End Sub
    Private Sub chk2000_Click(sender As Object, e As RoutedEventArgs) Handles chk2000.Click
        mdlCommon.pb_bChangeConfigFlag = True
    End Sub
    ''' <summary>
    ''' gboxUpdateContents is toggled only for Windows users whose level is not "normal"; for a
    ''' normal user it keeps its state. Any exception from the assignment is discarded.
    ''' </summary>
    Private Sub rdoTargetAll_Checked(sender As Object, e As RoutedEventArgs) Handles rdoTargetAll.Checked
        If LanrimexSettings.Instance.userLevelWindows.ToLower <> "normal".ToLower Then
            Try
                gboxUpdateContents.IsEnabled = True
            Catch ex As Exception
            End Try
        End If
    End Sub
    Private Sub rdoTargetNotAll_Checked(sender As Object, e As RoutedEventArgs) Handles rdoTargetNotAll.Checked
        If LanrimexSettings.Instance.userLevelWindows.ToLower <> "normal".ToLower Then
            Try
                gboxUpdateContents.IsEnabled = False
            Catch ex As Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' The per-file grid is enabled only for rdoUpdateFileParts; rdoUpdateFileAll and
    ''' rdoUpdateFileManual both disable it.
    ''' </summary>
    Private Sub rdoUpdateFileAll_Checked(sender As Object, e As RoutedEventArgs) Handles rdoUpdateFileAll.Checked
        Try
            grdUpdateFileParts.IsEnabled = False
        Catch ex As Exception
        End Try
    End Sub
    Private Sub rdoUpdateFileParts_Checked(sender As Object, e As RoutedEventArgs) Handles rdoUpdateFileParts.Checked
        Try
            grdUpdateFileParts.IsEnabled = True
        Catch ex As Exception
        End Try
    End Sub
    Private Sub rdoUpdateFileManual_Checked(sender As Object, e As RoutedEventArgs) Handles rdoUpdateFileManual.Checked
        Try
            grdUpdateFileParts.IsEnabled = False
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The interval radios in spnlUpdateAutoParts are usable only while automatic update is
    ''' selected.
    ''' </summary>
    Private Sub rdoUpdateAuto_Checked(sender As Object, e As RoutedEventArgs) Handles rdoUpdateAuto.Checked
        Try
            spnlUpdateAutoParts.IsEnabled = True
        Catch ex As Exception
        End Try
    End Sub
    Private Sub rdoUpdateManual_Checked(sender As Object, e As RoutedEventArgs) Handles rdoUpdateManual.Checked
        Try
            spnlUpdateAutoParts.IsEnabled = False
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Receives the structure ByRef so the caller's variable gets the assignments. The folder text
    ''' boxes, per-year update boxes and rdoAuto/rdoManual are set to Nothing rather than bound. All
    ''' other fields point at this window's controls, so later code reads and writes the live UI
    ''' through them.
    ''' </summary>
    Private Sub SetObject(ByRef typObject As SET_OPTION)
        Try
            typObject.txtDir2019 = Nothing
            typObject.txtDir2018 = Nothing
            typObject.txtDir2017 = Nothing
            typObject.txtDir2016 = Nothing
            typObject.txtDir2015 = Nothing
            typObject.txtDir2014 = Nothing
            typObject.txtDir2013 = Nothing
            typObject.txtDir2012 = Nothing
            typObject.txtDir2011 = Nothing
            typObject.txtDir2010 = Nothing
            typObject.txtDir2009 = Nothing
            typObject.txtDir2008 = Nothing
            typObject.txtDir2007 = Nothing
            typObject.txtDir2006 = Nothing
            typObject.txtDir2005 = Nothing
            typObject.txtDir2004 = Nothing
            typObject.txtDir2003 = Nothing
            typObject.txtDir2002 = Nothing
            typObject.txtDir2001 = Nothing
            typObject.txtDir2000 = Nothing
            typObject.chkUpdate2018 = Nothing
            typObject.chkUpdate2017 = Nothing
            typObject.chkUpdate2016 = Nothing
            typObject.chkUpdate2015 = Nothing
            typObject.chkUpdate2014 = Nothing
            typObject.chkUpdate2013 = Nothing
            typObject.chkUpdate2012 = Nothing
            typObject.chkUpdate2011 = Nothing
            typObject.chkUpdate2010 = Nothing
            typObject.chkUpdate2009 = Nothing
            typObject.chkUpdate2008 = Nothing
            typObject.chkUpdate2007 = Nothing
            typObject.chkUpdate2006 = Nothing
            typObject.chkUpdate2005 = Nothing
            typObject.chkUpdate2004 = Nothing
            typObject.rdoWord = rdoWord
            typObject.rdoIchitaro = rdoIchitaro
            typObject.rdoAuto = Nothing
            typObject.rdoManual = Nothing
            typObject.lboxPaperFormat = lboxPaperFormat
            typObject.rdoKougo = rdoKougo
            typObject.rdoBetubetu = rdoBetubetu
            typObject.rdoMondaiOnly = rdoMondaiOnly
            typObject.rdoKaitouOnly = rdoKaitouOnly

            typObject.chkHistory = chkHistory
            typObject.chkOPutFileNo = chkOPutFileNo
            typObject.chkOPutNendo = chkOPutNendo
            typObject.chkOPutNittei = chkOPutNittei
            typObject.chkOPutMemo = chkOPutMemo
            typObject.chkOPutJoken = chkOPutJoken
            typObject.chkOPutBunrui = chkOPutBunrui
            typObject.chkOPutBikou = chkOPutBikou
            typObject.chk2019 = chk2019
            typObject.chk2018 = chk2018
            typObject.chk2017 = chk2017
            typObject.chk2016 = chk2016
            typObject.chk2015 = chk2015
            typObject.chk2014 = chk2014
            typObject.chk2013 = chk2013
            typObject.chk2012 = chk2012
            typObject.chk2011 = chk2011
            typObject.chk2010 = chk2010
            typObject.chk2009 = chk2009
            typObject.chk2008 = chk2008
            typObject.chk2007 = chk2007
            typObject.chk2006 = chk2006
            typObject.chk2005 = chk2005
            typObject.chk2004 = chk2004
            typObject.chk2003 = chk2003
            typObject.chk2002 = chk2002
            typObject.chk2001 = chk2001
            typObject.chk2000 = chk2000
            typObject.rdoPreDspON = rdoPreDspON
            typObject.rdoPreDspOFF = rdoPreDspOFF
            typObject.rdoPreDspON = rdoPreDspON
            typObject.rdoPreDspOFF = rdoPreDspOFF
            typObject.rdoUpdateAuto = rdoUpdateAuto
            typObject.rdoUpdateDay = rdoUpdateDay
            typObject.rdoUpdateWeek = rdoUpdateWeek
            typObject.rdoUpdateMonth = rdoUpdateMonth
            typObject.rdoUpdateManual = rdoUpdateManual
            typObject.rdoTargetAll = rdoTargetAll
            typObject.rdoTargetNotAll = rdoTargetNotAll
            typObject.rdoUpdateFileAll = rdoUpdateFileAll
            typObject.rdoUpdateFileParts = rdoUpdateFileParts
            typObject.rdoUpdateFileManual = rdoUpdateFileManual
            typObject.chkUpdateFileWord = chkUpdateFileWord
            typObject.chkUpdateFileIchitaro = chkUpdateFileIchitaro
            typObject.chkUpdateFilePDF = chkUpdateFilePDF
            typObject.chkUpdateFileTXT = chkUpdateFileTXT
            typObject.chkUpdateFileTXT0 = chkUpdateFileTXT0
            typObject.chkUseProxy = chkUseProxy
            typObject.txtProxyURL = txtProxyURL
            typObject.txtProxyPort = txtProxyPort
        Catch ex As Exception
            MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Copies LanrimexUserSettings and the shared proxy values into the controls. Any exception,
    ''' such as a stored string shorter than expected, shows the method name and error, and the
    ''' remaining steps are skipped.
    ''' </summary>
    Private Sub SetOption(ByRef typObject As SET_OPTION)
        Try
            With LanrimexUserSettings.Instance
                ' The application name is compared case-insensitively. An empty value becomes
                ' "Word" and is written back to the settings. A value matching neither name leaves
                ' both radios unchecked.
                If "" <> .initDocApp Then
                    rdoIchitaro.IsChecked = (.initDocApp.ToLower() = "Ichitaro".ToLower())
                    rdoWord.IsChecked = (.initDocApp.ToLower() = "Word".ToLower())
                Else
                    .initDocApp = "Word"
                    rdoWord.IsChecked = True
                End If
                ' The list is refilled here because setting IsChecked raises Checked only when the
                ' value actually changes. rdoWord was already checked in Loaded, so assigning True
                ' again fires no handler.
                SetPaperSizeList(lboxPaperFormat, .initDocApp)
                ' Index 0 is the fallback; the loop moves the selection to the first item equal to
                ' defTemplate.
                lboxPaperFormat.SelectedIndex = 0
                Dim bListNotFound = True
                For i = 0 To lboxPaperFormat.Items.Count - 1
                    If .defTemplate = lboxPaperFormat.Items(i) Then
                        lboxPaperFormat.SelectedIndex = i
                        bListNotFound = False
                        Exit For
                    End If
                Next
                ' Stored 1, 2 and 3 select rdoBetubetu, rdoMondaiOnly and rdoKaitouOnly. 0 or any
                ' other value selects rdoKougo.
                Select Case .testMakeOrder
                    Case 1 : rdoBetubetu.IsChecked = True
                    Case 2 : rdoMondaiOnly.IsChecked = True
                    Case 3 : rdoKaitouOnly.IsChecked = True
                    Case Else : rdoKougo.IsChecked = True
                End Select

                ' The history box is checked only for "yes", in any letter case.
                chkHistory.IsChecked = (.testMakeHistory.ToLower = "yes".ToLower)
                ' testOutPutInfo holds one flag character per checkbox at positions 0 to 6; "1"
                ' checks the box and anything else clears it. "1010000" checks chkOPutFileNo and
                ' chkOPutNittei. An empty string leaves the boxes untouched, while a string
                ' shorter than seven characters throws in Substring.
                If "" <> .testOutPutInfo Then
                    chkOPutFileNo.IsChecked = (.testOutPutInfo.Substring(0, 1) = "1")
                    chkOPutNendo.IsChecked = (.testOutPutInfo.Substring(1, 1) = "1")
                    chkOPutNittei.IsChecked = (.testOutPutInfo.Substring(2, 1) = "1")
                    chkOPutMemo.IsChecked = (.testOutPutInfo.Substring(3, 1) = "1")
                    chkOPutJoken.IsChecked = (.testOutPutInfo.Substring(4, 1) = "1")
                    chkOPutBunrui.IsChecked = (.testOutPutInfo.Substring(5, 1) = "1")
                    chkOPutBikou.IsChecked = (.testOutPutInfo.Substring(6, 1) = "1")
                End If

                ' support is indexed by year minus 2000, so support(19) drives chk2019 and
                ' support(0) drives chk2000.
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

                ' Only rdoPreDspON is set. When the stored value isn't "Normal" it is cleared, and
                ' rdoPreDspOFF keeps whatever state it had.
                rdoPreDspON.IsChecked = (.zenbunKensakuPreview.ToLower = "Normal".ToLower)

                ' updateMode 0, 1 and 2 mean automatic update daily, weekly and monthly. Any value
                ' above 2 selects manual and leaves the interval radios as they were. A negative
                ' value counts as automatic but matches no interval.
                rdoUpdateAuto.IsChecked = (.updateMode <= 2)
                rdoUpdateManual.IsChecked = (.updateMode > 2)

                Select Case .updateMode
                    Case 0 : rdoUpdateDay.IsChecked = True
                    Case 1 : rdoUpdateWeek.IsChecked = True
                    Case 2 : rdoUpdateMonth.IsChecked = True
                End Select

                ' updateFile is eight digit characters. With no "2" or "3" it is read in "all"
                ' form, where "1" marks a selected item; otherwise "3" is the marker. "10011111"
                ' has neither, so rdoUpdateFileAll and all five file boxes are checked and
                ' rdoTargetAll is set. "03033300" contains "3", so rdoUpdateFileParts,
                ' chkUpdateFileWord, chkUpdateFileIchitaro and chkUpdateFilePDF are checked and
                ' rdoTargetNotAll is set. A value with "2" but no "3" marks nothing.
                Dim bUpdateFileAll As Boolean = Not (.updateFile.Replace("2", "").Length < .updateFile.Length Or .updateFile.Replace("3", "").Length < .updateFile.Length)
                ' Positions 0 to 2 are the three file-scope radios, and positions 3 to 7 are the
                ' five file checkboxes in the order below.
                rdoUpdateFileAll.IsChecked = (.updateFile.Substring(0, 1) = IIf(bUpdateFileAll, "1", "3"))
                rdoUpdateFileParts.IsChecked = (.updateFile.Substring(1, 1) = IIf(bUpdateFileAll, "1", "3"))
                rdoUpdateFileManual.IsChecked = (.updateFile.Substring(2, 1) = IIf(bUpdateFileAll, "1", "3"))
                chkUpdateFileWord.IsChecked = (.updateFile.Substring(3, 1) = IIf(bUpdateFileAll, "1", "3"))
                chkUpdateFileIchitaro.IsChecked = (.updateFile.Substring(4, 1) = IIf(bUpdateFileAll, "1", "3"))
                chkUpdateFilePDF.IsChecked = (.updateFile.Substring(5, 1) = IIf(bUpdateFileAll, "1", "3"))
                chkUpdateFileTXT.IsChecked = (.updateFile.Substring(6, 1) = IIf(bUpdateFileAll, "1", "3"))
                chkUpdateFileTXT0.IsChecked = (.updateFile.Substring(7, 1) = IIf(bUpdateFileAll, "1", "3"))
                rdoTargetAll.IsChecked = bUpdateFileAll
                rdoTargetNotAll.IsChecked = Not bUpdateFileAll

                ' Any stored level other than admin, in any case, is normalized to "normal".
                ' GetOldLanrimexDataDir runs before this and has already branched on the raw
                ' value.
                If .userLevel.ToLower <> "admin".ToLower Then
                    .userLevel = "normal"
                End If
            End With

            ' The proxy values come from the shared module fields, not from LanrimexUserSettings.
            chkUseProxy.IsChecked = mdlCommon.pb_bUseProxy
            txtProxyURL.Text = mdlCommon.pb_sProxyURL
            txtProxyPort.Text = mdlCommon.pb_sProxyPort
            ' These rules are reapplied after loading because support() may have checked years
            ' that this subject cannot use.
            If MY_SUBJECT_CODE = "T" Or MY_SUBJECT_CODE = "Z" Then
                chk2005.IsChecked = False : chk2005.IsEnabled = False
                chk2004.IsChecked = False : chk2004.IsEnabled = False
                chk2003.IsChecked = False : chk2003.IsEnabled = False
                chk2002.IsChecked = False : chk2002.IsEnabled = False
                chk2001.IsChecked = False : chk2001.IsEnabled = False
                chk2000.IsChecked = False : chk2000.IsEnabled = False
            End If
            If MY_SUBJECT_CODE = "V" Then
                chk2000.IsChecked = False : chk2000.IsEnabled = False
            End If

            ' The group box is disabled only when both application radios are disabled.
            If (rdoWord.IsEnabled = False And rdoIchitaro.IsEnabled = False) Then
                gboxOptionWpApp.IsEnabled = False
            End If
        Catch ex As Exception
            MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Inherits per-year data folder paths and reflects them in support() and the year checkboxes.
    ''' What it does depends on the stored userLevel. Empty does nothing. "admin", in any case,
    ''' copies folders from earlier editions after asking. Any other value reads folders from the
    ''' fixed Lanrimex2019 key. Returns True when it finishes without an exception, and False on an
    ''' early return or an error.
    ''' </summary>
    Private Function GetOldLanrimexDataDir(ByRef typObject As SET_OPTION) As Boolean
        Dim bRet As Boolean = False
        Dim sDataDirTmp As String = ""
        ' userLevelWindows, the Windows group level, is refreshed here. The branch below uses the
        ' stored userLevel instead, which is a different setting.
        LanrimexSettings.Instance.userLevelWindows = IIf(IsAdministratorsMember, "admin", "normal")
        Try
            If "" = LanrimexUserSettings.Instance.userLevel Then
                Return bRet
            End If
            Using baseKey As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
                If LanrimexUserSettings.Instance.userLevel.ToLower = "admin".ToLower Then
                    Dim sInstallDir As String = ""
                    ' Previous editions are probed from 2002 to the year before
                    ' CURRENT_PROGRAM_YEAR, so "2019" gives 2002 to 2018. An edition counts only
                    ' if its key exists under the 32-bit HKEY_LOCAL_MACHINE view.
                    For nYear = 2002 To (CInt(CURRENT_PROGRAM_YEAR) - 1)
                        Using regKey As RegistryKey = baseKey.OpenSubKey("SOFTWARE\LANRILOR\Lanrimex" & nYear.ToString("D4") & "\" & LanrimexSettings.Instance.subjectNameEN, RegistryKeyPermissionCheck.Default)
                            If regKey IsNot Nothing Then
                                ' Only editions whose InstallDir value is non-empty are listed.
                                ' The first is written as "Lanrimex" plus the year and later ones as
                                ' "/" plus the year, so 2005 followed by 2008 gives "Lanrimex2005/2008"
                                ' in the prompt.
                                sInstallDir &= IIf("" = regKey.GetValue("InstallDir", ""), "", IIf("" = sInstallDir, "Lanrimex" & nYear.ToString("D4"), "/" & nYear.ToString("D4")))
                                regKey.Close()
                            End If
                        End Using
                    Next
                    ' If no edition has an InstallDir, there is nothing to inherit and no question
                    ' is asked.
                    If sInstallDir = "" Then
                        Return bRet
                    End If
                    ' Choosing No returns False with no settings changed.
                    If System.Windows.MessageBoxResult.No = MessageBox.Show(sInstallDir & "の問題データフォルダ設定を継承しますか？",
                                            "Lanrimex" & LanrimexSettings.Instance.subjectNameJP & "　メッセージ", MessageBoxButton.YesNo, MessageBoxImage.Question) Then
                        Return bRet
                    End If

                    SetRegValueUAC(True, True, "", "", "")
                    ' Editions are visited oldest first, and each is read only for years 2000 up
                    ' to its own year. When several editions hold the same DataDir name, the
                    ' newest value is passed to SetRegValueUAC last.
                    For nYear = 2002 To (CInt(CURRENT_PROGRAM_YEAR) - 1)
                        Using regKey As RegistryKey = baseKey.OpenSubKey("SOFTWARE\LANRILOR\Lanrimex" & nYear.ToString("D4") & "\" & LanrimexSettings.Instance.subjectNameEN, RegistryKeyPermissionCheck.Default)
                            If regKey IsNot Nothing Then
                                For i = 2000 To nYear
                                    ' Value names are "DataDir" plus the year offset in two
                                    ' digits, so 2013 reads "DataDir13" and 2000 reads
                                    ' "DataDir00". A missing value reads as an empty string and is
                                    ' skipped.
                                    sDataDirTmp = regKey.GetValue("DataDir" & (i - 2000).ToString("D2"), "")
                                    ' AndAlso keeps IsExistDataDir from being called for an empty
                                    ' path. A folder it rejects is neither copied nor marked.
                                    If sDataDirTmp <> "" AndAlso IsExistDataDir(i, sDataDirTmp) Then
                                        SetRegValueUAC(False, True, "", "DataDir" & (i - 2000).ToString("D2"), sDataDirTmp)
                                        ' Marking support() here is what keeps the year checked
                                        ' once SetOption, which runs after this, copies support()
                                        ' into the boxes.
                                        LanrimexUserSettings.Instance.support(i - 2000) = True
                                        Select Case i
                                            Case 2019 : typObject.chk2019.IsChecked = True
                                            Case 2018 : typObject.chk2018.IsChecked = True
                                            Case 2017 : typObject.chk2017.IsChecked = True
                                            Case 2016 : typObject.chk2016.IsChecked = True
                                            Case 2015 : typObject.chk2015.IsChecked = True
                                            Case 2014 : typObject.chk2014.IsChecked = True
                                            Case 2013 : typObject.chk2013.IsChecked = True
                                            Case 2012 : typObject.chk2012.IsChecked = True
                                            Case 2011 : typObject.chk2011.IsChecked = True
                                            Case 2010 : typObject.chk2010.IsChecked = True
                                            Case 2009 : typObject.chk2009.IsChecked = True
                                            Case 2008 : typObject.chk2008.IsChecked = True
                                            Case 2007 : typObject.chk2007.IsChecked = True
                                            Case 2006 : typObject.chk2006.IsChecked = True
                                            Case 2005 : typObject.chk2005.IsChecked = True
                                            Case 2004 : typObject.chk2004.IsChecked = True
                                            Case 2003 : typObject.chk2003.IsChecked = True
                                            Case 2002 : typObject.chk2002.IsChecked = True
                                            Case 2001 : typObject.chk2001.IsChecked = True
                                            Case 2000 : typObject.chk2000.IsChecked = True
                                        End Select
                                    End If
                                Next
                                regKey.Close()
                            End If
                        End Using
                    Next
                    ' If this call fails, a warning says the settings could not be saved. Folder
                    ' values already passed above are not undone by this code.
                    If Not SetRegValueUAC(False, True, "", "", "") Then
                        MessageBox.Show("設定内容を保存できませんでした", "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
                    End If
                    ' The same call with these arguments is made before the copy loop and again
                    ' here after the check.
                    SetRegValueUAC(True, True, "", "", "")
                Else
                    ' For non-admin levels nothing is written. The fixed Lanrimex2019 key is read
                    ' on every pass of the outer loop, and each pass checks years 2000 to nYear.
                    ' Together the passes cover 2000 to CURRENT_PROGRAM_YEAR, and a year found
                    ' once stays marked.
                    For nYear = 2000 To CInt(CURRENT_PROGRAM_YEAR)
                        Using regKey As RegistryKey = baseKey.OpenSubKey("SOFTWARE\LANRILOR\Lanrimex2019\" & LanrimexSettings.Instance.subjectNameEN, RegistryKeyPermissionCheck.Default)
                            If regKey IsNot Nothing Then
                                For i = 2000 To nYear
                                    sDataDirTmp = regKey.GetValue("DataDir" & (i - 2000).ToString("D2"), "")
                                    If sDataDirTmp <> "" AndAlso IsExistDataDir(i, sDataDirTmp) Then
                                        ' Only support() and the checkbox are set on this branch;
                                        ' no registry value is passed on.
                                        LanrimexUserSettings.Instance.support(i - 2000) = True
                                        Select Case i
                                            Case 2019 : typObject.chk2019.IsChecked = True
                                            Case 2018 : typObject.chk2018.IsChecked = True
                                            Case 2017 : typObject.chk2017.IsChecked = True
                                            Case 2016 : typObject.chk2016.IsChecked = True
                                            Case 2015 : typObject.chk2015.IsChecked = True
                                            Case 2014 : typObject.chk2014.IsChecked = True
                                            Case 2013 : typObject.chk2013.IsChecked = True
                                            Case 2012 : typObject.chk2012.IsChecked = True
                                            Case 2011 : typObject.chk2011.IsChecked = True
                                            Case 2010 : typObject.chk2010.IsChecked = True
                                            Case 2009 : typObject.chk2009.IsChecked = True
                                            Case 2008 : typObject.chk2008.IsChecked = True
                                            Case 2007 : typObject.chk2007.IsChecked = True
                                            Case 2006 : typObject.chk2006.IsChecked = True
                                            Case 2005 : typObject.chk2005.IsChecked = True
                                            Case 2004 : typObject.chk2004.IsChecked = True
                                            Case 2003 : typObject.chk2003.IsChecked = True
                                            Case 2002 : typObject.chk2002.IsChecked = True
                                            Case 2001 : typObject.chk2001.IsChecked = True
                                            Case 2000 : typObject.chk2000.IsChecked = True
                                        End Select
                                    End If
                                Next
                                regKey.Close()
                            End If
                        End Using
                    Next
                End If
                baseKey.Close()
            End Using
            ' bRet becomes True only when every step above ran without an exception.
            bRet = True
        Catch ex As Exception
            ' The message shows the method name with the Err number and description, and the
            ' function then returns False.
            MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
        Return bRet
    End Function
End Class
