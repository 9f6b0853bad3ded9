' Validates and saves the option window's settings when OK is pressed, then closes the window if
' the save reports success. btnOK_Click runs its checks in a fixed order: folder and proxy checks
' only for an admin user level, then at least one search year, then the Web update file choice,
' then an optional sync of year boxes with changed data folders. Two flags record whether the year
' selection or the data folders differ from the stored settings. The year flag is computed before
' the sync can change any box. All the controls are then handed to SaveLanrimexSetting, and the
' window closes only when pb_bConfigWriteSuccess is set afterwards.
Imports System.Windows
Imports System.Windows.Input

Partial Public Class OptionWindow
    Inherits Window

#Region "btnOK_Click OKボタン押下"
    ''' <summary>
    ''' sender is declared as Object, so Cursor and IsEnabled on it are late-bound calls on the
    ''' control that raised Click. Every exit path passes through the Finally block, including each
    ''' Exit Sub inside the Try. That block restores both cursors and re-enables the button. The
    ''' resets written before each message box make the normal cursor show while the modal dialog is
    ''' open.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Try
            ' The button stays disabled while the checks and the save run, so further clicks on it
            ' raise no Click until Finally re-enables it.
            sender.Cursor = Cursors.Wait
            sender.IsEnabled = False
            Me.Cursor = Cursors.Wait

            DoEvents()

            'フォルダ存在チェック
            'admin権限の場合のみチェック対象（user権限だと変更できないため）
            Dim proxyURI As Uri
            Dim proxy As System.Net.WebProxy
            ' Both sides are lowercased, so any casing of admin in userLevelWindows turns on the
            ' folder and proxy checks. For any other level, both are skipped entirely.
            If LanrimexSettings.Instance.userLevelWindows.ToLower = "admin".ToLower Then
                ' Folders are checked from 2019 down to 2000, and the first failing year ends the
                ' handler, so later years are not checked. The third argument is that year's
                ' update checkbox for 2018 to 2004, and Nothing for 2019 and for 2003 to 2000.
                If Not (IsFolderExist(2019, txtDir2019, Nothing)) Then
                    Exit Sub
                End If
                If Not (IsFolderExist(2018, txtDir2018, chkUpdate2018)) Then
                    Exit Sub
                End If
                If Not (IsFolderExist(2017, txtDir2017, chkUpdate2017)) Then
                    Exit Sub
                End If
                If Not (IsFolderExist(2016, txtDir2016, chkUpdate2016)) Then
                    Exit Sub
                End If
                If Not (IsFolderExist(2015, txtDir2015, chkUpdate2015)) Then
                    Exit Sub
                End If
                If Not (IsFolderExist(2014, txtDir2014, chkUpdate2014)) Then
                    Exit Sub
                End If
                If Not (IsFolderExist(2013, txtDir2013, chkUpdate2013)) Then
                    Exit Sub
                End If
                If Not (IsFolderExist(2012, txtDir2012, chkUpdate2012)) Then
                    Exit Sub
                End If
                If Not (IsFolderExist(2011, txtDir2011, chkUpdate2011)) Then
                    Exit Sub
                End If
                If Not (IsFolderExist(2010, txtDir2010, chkUpdate2010)) Then
                    Exit Sub
                End If
                If Not (IsFolderExist(2009, txtDir2009, chkUpdate2009)) Then
                    Exit Sub
                End If
                If Not (IsFolderExist(2008, txtDir2008, chkUpdate2008)) Then
                    Exit Sub
                End If
                If Not (IsFolderExist(2007, txtDir2007, chkUpdate2007)) Then
                    Exit Sub
                End If
                If Not (IsFolderExist(2006, txtDir2006, chkUpdate2006)) Then
                    Exit Sub
                End If
                If Not (IsFolderExist(2005, txtDir2005, chkUpdate2005)) Then
                    Exit Sub
                End If
                If Not (IsFolderExist(2004, txtDir2004, chkUpdate2004)) Then
                    Exit Sub
                End If
                If Not (IsFolderExist(2003, txtDir2003, Nothing)) Then
                    Exit Sub
                End If
                If Not (IsFolderExist(2002, txtDir2002, Nothing)) Then
                    Exit Sub
                End If
                If Not (IsFolderExist(2001, txtDir2001, Nothing)) Then
                    Exit Sub
                End If
                If Not (IsFolderExist(2000, txtDir2000, Nothing)) Then
                    Exit Sub
                End If

                'プロキシサーバー指定チェック
                If chkUseProxy.IsChecked = True Then
                    ' A ticked proxy box with an empty or blank host gets the same message as a
                    ' host that cannot be parsed.
                    If Trim(txtProxyURL.Text) <> "" Then
                        Try
                            ' The trimmed host text follows an http scheme. A colon and the
                            ' trimmed port are added only when the port text is not blank, so a
                            ' blank port leaves the Uri without an explicit port. Building the Uri
                            ' and the WebProxy is the test itself: an exception from either lands
                            ' in the Catch below.
                            proxyURI = New Uri("http://" & txtProxyURL.Text.Trim & IIf(txtProxyPort.Text.Trim <> "", ":" & txtProxyPort.Text.Trim, ""))
                            proxy = New System.Net.WebProxy(proxyURI)
                        Catch ex As Exception
                            sender.Cursor = Nothing
                            sender.IsEnabled = True
                            Me.Cursor = Nothing
                            MessageBox.Show("プロキシサーバーが正しく指定されていません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                            ' Focus moves to the host box so the entry can be corrected straight
                            ' away.
                            txtProxyURL.Focus()
                            Exit Sub
                        End Try
                    Else
                        sender.Cursor = Nothing
                        sender.IsEnabled = True
                        Me.Cursor = Nothing
                        MessageBox.Show("プロキシサーバーが正しく指定されていません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                        txtProxyURL.Focus()
                        Exit Sub
                    End If
                End If
            End If

            '検索対象年度の設定チェック
            If NoYearChecked() Then
                ' Tab index 0 is selected before the message, the same tab this handler selects
                ' for the data folder prompt.
                TabCtrOption.SelectedIndex = 0
                sender.Cursor = Nothing
                sender.IsEnabled = True
                Me.Cursor = Nothing
                MessageBox.Show("検索対象とする年度が選択されていません。" & vbCrLf & _
                                "いずれかの年度にチェックを入れてください。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            End If

            '検索対象年度の設定変更チェック
            With LanrimexUserSettings.Instance
                ' support is indexed by year minus 2000, so chk2019 pairs with support(19) and
                ' chk2000 with support(0). IsChecked is Nullable, so a box in the Nothing state
                ' gives a Nothing comparison that does not by itself make the If true. This runs
                ' before the folder sync below, so boxes the sync changes never set this flag.
                If (chk2019.IsChecked <> .support(19)) OrElse
                    (chk2018.IsChecked <> .support(18)) OrElse
                    (chk2017.IsChecked <> .support(17)) OrElse
                    (chk2016.IsChecked <> .support(16)) OrElse
                    (chk2015.IsChecked <> .support(15)) OrElse
                    (chk2014.IsChecked <> .support(14)) OrElse
                    (chk2013.IsChecked <> .support(13)) OrElse
                    (chk2012.IsChecked <> .support(12)) OrElse
                    (chk2011.IsChecked <> .support(11)) OrElse
                    (chk2010.IsChecked <> .support(10)) OrElse
                    (chk2009.IsChecked <> .support(9)) OrElse
                    (chk2008.IsChecked <> .support(8)) OrElse
                    (chk2007.IsChecked <> .support(7)) OrElse
                    (chk2006.IsChecked <> .support(6)) OrElse
                    (chk2005.IsChecked <> .support(5)) OrElse
                    (chk2004.IsChecked <> .support(4)) OrElse
                    (chk2003.IsChecked <> .support(3)) OrElse
                    (chk2002.IsChecked <> .support(2)) OrElse
                    (chk2001.IsChecked <> .support(1)) OrElse
                    (chk2000.IsChecked <> .support(0)) Then
                    ' This handler only ever sets the flag to True and never clears it.
                    pb_bChangeConfigFlag = True
                End If
            End With

            'Webアップデート設定チェック
            If (rdoTargetAll.IsChecked = True) And (rdoUpdateFileParts.IsChecked = True) Then
                ' Reached only when the all-targets option and the partial file choice are both
                ' selected; with no file type ticked the save is refused. The And chain evaluates
                ' every operand. A box left as Nothing makes the whole result Nothing rather than
                ' True, and then the save continues.
                If (Not chkUpdateFileWord.IsChecked) And
                    (Not chkUpdateFileIchitaro.IsChecked) And
                    (Not chkUpdateFilePDF.IsChecked) And
                    (Not chkUpdateFileTXT.IsChecked) And
                    (Not chkUpdateFileTXT0.IsChecked) Then
                    ' Index 1 is selected only for this Web update error.
                    TabCtrOption.SelectedIndex = 1
                    sender.Cursor = Nothing
                    sender.IsEnabled = True
                    Me.Cursor = Nothing
                    MessageBox.Show("Webアップデート対象とするファイルが選択されていません。" & vbCrLf & _
                                    "いずれかのファイルにチェックを入れてください。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)

                    Exit Sub
                End If
            End If

            With LanrimexCommonSettings.Instance
                ' A year triggers the sync prompt only when its box is unchecked and its folder
                ' text, trimmed and lowercased, differs from dataDir at index year minus 2000.
                ' Only the text side is lowercased, so an unchanged folder matches only when
                ' dataDir holds the same lowercased form. For example, an unchecked 2010 whose
                ' text equals dataDir(10) does not trigger it, while a new folder typed for an
                ' unchecked 2010 does.
                If ((Not chk2019.IsChecked) And (txtDir2019.Text.Trim.ToLower <> .dataDir(19))) Or
                    ((Not chk2018.IsChecked) And (txtDir2018.Text.Trim.ToLower <> .dataDir(18))) Or
                    ((Not chk2017.IsChecked) And (txtDir2017.Text.Trim.ToLower <> .dataDir(17))) Or
                    ((Not chk2016.IsChecked) And (txtDir2016.Text.Trim.ToLower <> .dataDir(16))) Or
                    ((Not chk2015.IsChecked) And (txtDir2015.Text.Trim.ToLower <> .dataDir(15))) Or
                    ((Not chk2014.IsChecked) And (txtDir2014.Text.Trim.ToLower <> .dataDir(14))) Or
                    ((Not chk2013.IsChecked) And (txtDir2013.Text.Trim.ToLower <> .dataDir(13))) Or
                    ((Not chk2012.IsChecked) And (txtDir2012.Text.Trim.ToLower <> .dataDir(12))) Or
                    ((Not chk2011.IsChecked) And (txtDir2011.Text.Trim.ToLower <> .dataDir(11))) Or
                    ((Not chk2010.IsChecked) And (txtDir2010.Text.Trim.ToLower <> .dataDir(10))) Or
                    ((Not chk2009.IsChecked) And (txtDir2009.Text.Trim.ToLower <> .dataDir(9))) Or
                    ((Not chk2008.IsChecked) And (txtDir2008.Text.Trim.ToLower <> .dataDir(8))) Or
                    ((Not chk2007.IsChecked) And (txtDir2007.Text.Trim.ToLower <> .dataDir(7))) Or
                    ((Not chk2006.IsChecked) And (txtDir2006.Text.Trim.ToLower <> .dataDir(6))) Or
                    ((Not chk2005.IsChecked) And (txtDir2005.Text.Trim.ToLower <> .dataDir(5))) Or
                    ((Not chk2004.IsChecked) And (txtDir2004.Text.Trim.ToLower <> .dataDir(4))) Or
                    ((Not chk2003.IsChecked) And (txtDir2003.Text.Trim.ToLower <> .dataDir(3))) Or
                    ((Not chk2002.IsChecked) And (txtDir2002.Text.Trim.ToLower <> .dataDir(2))) Or
                    ((Not chk2001.IsChecked) And (txtDir2001.Text.Trim.ToLower <> .dataDir(1))) Or
                    ((Not chk2000.IsChecked) And (txtDir2000.Text.Trim.ToLower <> .dataDir(0))) Then
                    TabCtrOption.SelectedIndex = 0
                    sender.Cursor = Nothing
                    sender.IsEnabled = True
                    Me.Cursor = Nothing
                    ' Answering No skips the sync and leaves every year box as it is, but
                    ' pb_bChangeConfigFlag2 below is still set.
                    If MessageBoxResult.Yes = MessageBox.Show("データフォルダと検索対象年度の設定の同期をとりますか？", "確認", MessageBoxButton.YesNo, MessageBoxImage.Question) Then

                        ' The busy state is put back because the lines just before the dialog
                        ' cleared it.
                        sender.Cursor = Cursors.Wait
                        sender.IsEnabled = False
                        Me.Cursor = Cursors.Wait

                        DoEvents()

                        ' Only years whose folder text differs from dataDir(n) are touched. A
                        ' non-empty folder checks the year and an empty one unchecks it. For
                        ' example, a 2005 folder cleared to "" sets chk2005 to False. This runs
                        ' after the "no year selected" check, so its result is checked again below.
                        If txtDir2019.Text.Trim.ToLower <> .dataDir(19) Then
                            chk2019.IsChecked = txtDir2019.Text.Trim <> ""
                        End If
                        If txtDir2018.Text.Trim.ToLower <> .dataDir(18) Then
                            chk2018.IsChecked = txtDir2018.Text.Trim <> ""
                        End If
                        If txtDir2017.Text.Trim.ToLower <> .dataDir(17) Then
                            chk2017.IsChecked = txtDir2017.Text.Trim <> ""
                        End If
                        If txtDir2016.Text.Trim.ToLower <> .dataDir(16) Then
                            chk2016.IsChecked = txtDir2016.Text.Trim <> ""
                        End If
                        If txtDir2015.Text.Trim.ToLower <> .dataDir(15) Then
                            chk2015.IsChecked = txtDir2015.Text.Trim <> ""
                        End If
                        If txtDir2014.Text.Trim.ToLower <> .dataDir(14) Then
                            chk2014.IsChecked = txtDir2014.Text.Trim <> ""
                        End If
                        If txtDir2013.Text.Trim.ToLower <> .dataDir(13) Then
                            chk2013.IsChecked = txtDir2013.Text.Trim <> ""
                        End If
                        If txtDir2012.Text.Trim.ToLower <> .dataDir(12) Then
                            chk2012.IsChecked = txtDir2012.Text.Trim <> ""
                        End If
                        If txtDir2011.Text.Trim.ToLower <> .dataDir(11) Then
                            chk2011.IsChecked = txtDir2011.Text.Trim <> ""
                        End If
                        If txtDir2010.Text.Trim.ToLower <> .dataDir(10) Then
                            chk2010.IsChecked = txtDir2010.Text.Trim <> ""
                        End If
                        If txtDir2009.Text.Trim.ToLower <> .dataDir(9) Then
                            chk2009.IsChecked = txtDir2009.Text.Trim <> ""
                        End If
                        If txtDir2008.Text.Trim.ToLower <> .dataDir(8) Then
                            chk2008.IsChecked = txtDir2008.Text.Trim <> ""
                        End If
                        If txtDir2007.Text.Trim.ToLower <> .dataDir(7) Then
                            chk2007.IsChecked = txtDir2007.Text.Trim <> ""
                        End If
                        If txtDir2006.Text.Trim.ToLower <> .dataDir(6) Then
                            chk2006.IsChecked = txtDir2006.Text.Trim <> ""
                        End If
                        If txtDir2005.Text.Trim.ToLower <> .dataDir(5) Then
                            chk2005.IsChecked = txtDir2005.Text.Trim <> ""
                        End If
                        If txtDir2004.Text.Trim.ToLower <> .dataDir(4) Then
                            chk2004.IsChecked = txtDir2004.Text.Trim <> ""
                        End If
                        If txtDir2003.Text.Trim.ToLower <> .dataDir(3) Then
                            chk2003.IsChecked = txtDir2003.Text.Trim <> ""
                        End If
                        If txtDir2002.Text.Trim.ToLower <> .dataDir(2) Then
                            chk2002.IsChecked = txtDir2002.Text.Trim <> ""
                        End If
                        If txtDir2001.Text.Trim.ToLower <> .dataDir(1) Then
                            chk2001.IsChecked = txtDir2001.Text.Trim <> ""
                        End If
                        If txtDir2000.Text.Trim.ToLower <> .dataDir(0) Then
                            chk2000.IsChecked = txtDir2000.Text.Trim <> ""
                        End If

                        If NoYearChecked() Then
                            TabCtrOption.SelectedIndex = 0
                            sender.Cursor = Nothing
                            sender.IsEnabled = True
                            Me.Cursor = Nothing
                            MessageBox.Show("検索対象とする年度が選択されていません。" & vbCrLf & _
                                            "いずれかの年度にチェックを入れてください。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                            Exit Sub
                        End If
                    End If

                    ' Reached after either answer unless the second year check exited. The busy
                    ' state is restored before the save runs.
                    sender.Cursor = Cursors.Wait
                    sender.IsEnabled = False
                    Me.Cursor = Cursors.Wait

                    DoEvents()

                    ' Set whenever an unchecked year's folder differs from dataDir, whatever the
                    ' answer to the prompt.
                    pb_bChangeConfigFlag2 = True
                End If
            End With

            ' SET_OPTION carries the controls themselves, not copies of their values, so anything
            ' read from them shows the boxes as the sync left them. Update checkboxes are passed
            ' only for 2018 to 2004, the same years given one in the folder checks.
            Call SaveLanrimexSetting(New SET_OPTION With {
                .txtDir2019 = txtDir2019, .txtDir2018 = txtDir2018, .txtDir2017 = txtDir2017, .txtDir2016 = txtDir2016, .txtDir2015 = txtDir2015,
                .txtDir2014 = txtDir2014, .txtDir2013 = txtDir2013, .txtDir2012 = txtDir2012, .txtDir2011 = txtDir2011, .txtDir2010 = txtDir2010,
                .txtDir2009 = txtDir2009, .txtDir2008 = txtDir2008, .txtDir2007 = txtDir2007, .txtDir2006 = txtDir2006, .txtDir2005 = txtDir2005,
                .txtDir2004 = txtDir2004, .txtDir2003 = txtDir2003, .txtDir2002 = txtDir2002, .txtDir2001 = txtDir2001, .txtDir2000 = txtDir2000,
                .chkUpdate2018 = chkUpdate2018, .chkUpdate2017 = chkUpdate2017, .chkUpdate2016 = chkUpdate2016, .chkUpdate2015 = chkUpdate2015, .chkUpdate2014 = chkUpdate2014,
                .chkUpdate2013 = chkUpdate2013, .chkUpdate2012 = chkUpdate2012, .chkUpdate2011 = chkUpdate2011, .chkUpdate2010 = chkUpdate2010, .chkUpdate2009 = chkUpdate2009,
                .chkUpdate2008 = chkUpdate2008, .chkUpdate2007 = chkUpdate2007, .chkUpdate2006 = chkUpdate2006, .chkUpdate2005 = chkUpdate2005, .chkUpdate2004 = chkUpdate2004,
                .rdoWord = rdoWord,
                .rdoIchitaro = rdoIchitaro,
                .rdoAuto = rdoAuto,
                .rdoManual = rdoManual,
                .lboxPaperFormat = lboxPaperFormat,
                .rdoKougo = rdoKougo,
                .rdoBetubetu = rdoBetubetu,
                .rdoMondaiOnly = rdoMondaiOnly,
                .rdoKaitouOnly = rdoKaitouOnly,
                .chkHistory = chkHistory,
                .chkOPutFileNo = chkOPutFileNo,
                .chkOPutNendo = chkOPutNendo,
                .chkOPutNittei = chkOPutNittei,
                .chkOPutMemo = chkOPutMemo,
                .chkOPutJoken = chkOPutJoken,
                .chkOPutBunrui = chkOPutBunrui,
                .chkOPutBikou = chkOPutBikou,
                .chk2019 = chk2019, .chk2018 = chk2018, .chk2017 = chk2017, .chk2016 = chk2016, .chk2015 = chk2015,
                .chk2014 = chk2014, .chk2013 = chk2013, .chk2012 = chk2012, .chk2011 = chk2011, .chk2010 = chk2010,
                .chk2009 = chk2009, .chk2008 = chk2008, .chk2007 = chk2007, .chk2006 = chk2006, .chk2005 = chk2005,
                .chk2004 = chk2004, .chk2003 = chk2003, .chk2002 = chk2002, .chk2001 = chk2001, .chk2000 = chk2000,
                .rdoPreDspON = rdoPreDspON,
                .rdoPreDspOFF = rdoPreDspOFF,
                .rdoUpdateAuto = rdoUpdateAuto,
                .rdoUpdateDay = rdoUpdateDay,
                .rdoUpdateWeek = rdoUpdateWeek,
                .rdoUpdateMonth = rdoUpdateMonth,
                .rdoUpdateManual = rdoUpdateManual,
                .rdoTargetAll = rdoTargetAll, .rdoTargetNotAll = rdoTargetNotAll, .rdoUpdateFileAll = rdoUpdateFileAll, .rdoUpdateFileParts = rdoUpdateFileParts, .rdoUpdateFileManual = rdoUpdateFileManual,
                .chkUpdateFileWord = chkUpdateFileWord, .chkUpdateFileIchitaro = chkUpdateFileIchitaro, .chkUpdateFilePDF = chkUpdateFilePDF, .chkUpdateFileTXT = chkUpdateFileTXT, .chkUpdateFileTXT0 = chkUpdateFileTXT0,
                .chkUseProxy = chkUseProxy, .txtProxyURL = txtProxyURL, .txtProxyPort = txtProxyPort
                })

            ' The save result comes through pb_bConfigWriteSuccess, not a return value. When it is
            ' False, the window stays open and Finally re-enables the button so OK can be pressed
            ' again.
            If pb_bConfigWriteSuccess Then
                ' pv_bWindowClose is set before Close, so it is already True when Close runs.
                pv_bWindowClose = True
                Me.Close()
            End If

            Exit Sub
        Catch ex As Exception
            ' Any unexpected exception, including one from SaveLanrimexSetting, ends here and
            ' leaves the window open.
            sender.Cursor = Nothing
            sender.IsEnabled = True
            Me.Cursor = Nothing
            ' The text starts with the running method's name, btnOK_Click, then a hash, the Err
            ' number and, on the next line, its description.
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
            Exit Sub
        Finally
            ' Runs after every path, including a successful Close, so the button is re-enabled
            ' whenever the handler returns.
            sender.Cursor = Nothing
            sender.IsEnabled = True
            Me.Cursor = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' IsChecked is Nullable(Of Boolean). A box left as Nothing makes this whole And chain
    ''' Nothing or False, so the result is True only when every year box is definitely unchecked.
    ''' </summary>
    Private Function NoYearChecked() As Boolean?
        ' Called twice by btnOK_Click: once before the Web update check, and once after the folder
        ' sync may have unchecked years.
        Return (Not chk2019.IsChecked) And
            (Not chk2018.IsChecked) And
            (Not chk2017.IsChecked) And
            (Not chk2016.IsChecked) And
            (Not chk2015.IsChecked) And
            (Not chk2014.IsChecked) And
            (Not chk2013.IsChecked) And
            (Not chk2012.IsChecked) And
            (Not chk2011.IsChecked) And
            (Not chk2010.IsChecked) And
            (Not chk2009.IsChecked) And
            (Not chk2008.IsChecked) And
            (Not chk2007.IsChecked) And
            (Not chk2006.IsChecked) And
            (Not chk2005.IsChecked) And
            (Not chk2004.IsChecked) And
            (Not chk2003.IsChecked) And
            (Not chk2002.IsChecked) And
            (Not chk2001.IsChecked) And
            (Not chk2000.IsChecked)
    End Function
#End Region

End Class
