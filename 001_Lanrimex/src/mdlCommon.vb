Module mdlCommon
    ' ================
    '  定数ヘッダー定義
    ' ----------------
    Public Const NENDO_NOW As String = "2019"                  ' 現行年度
    Public Const SUBJECT_LANG As String = "E"                  ' 語学（英語）の教科コード

    ' Word の定数
    Public Const wdGoToBookmark As Integer = -1
    Public Const wdGoToStartOfDocument As Integer = 1          ' wdGoToPage：1ページ目＝文書の先頭
    Public Const wdStory As Integer = 6
    Public Const wdCollapseStart As Integer = 1

    ' 問題・解答の見出し（2004年度より前の文書のブックマーク、作成するテストの見出し）。J は国語用
    Public ReadOnly BOOKMARK_DOC() As String = MakeBookmark("【問題", False)
    Public ReadOnly BOOKMARK_ANS() As String = MakeBookmark("【解答", False)
    Public ReadOnly BOOKMARK_JDOC() As String = MakeBookmark("【問題", True)
    Public ReadOnly BOOKMARK_JANS() As String = MakeBookmark("【解答", True)
    Public ReadOnly BOOKMARK_2004() As String = {"【問題】", "【解答】"}  ' 2004年度以降の文書のブックマーク

    ' ================
    '  グローバル変数
    ' ----------------
    Public pb_sArgOption As String = ""                        ' 起動引数
    ' 検索SQL（mdlCommon2 が組み立てる）と検索条件の履歴
    Public pb_sSQLstring As String = ""
    Public pb_sSQLstringField As String = ""
    Public pb_sSQLstringFrom As String = ""
    Public pb_sSQLstringWhere As String = ""
    Public pb_sSQLstringOrder As String = ""
    Public pb_sSQLHistory() As String
    Public pb_nSQLHistoryCount As Integer = -1
    Public pb_nSearchTreeIndex As Integer = 0
    ' データベース（現行・旧版・同時配布の新版）
    Public pb_sIndexFilePath As String = ""
    Public pb_sOldIndexFilePath As String = ""
    Public pb_sNewIndexFilePath As String = ""
    Public pb_sOldIndexFileVersion As String = ""
    Public pb_sOldProgramName As String = ""
    Public pb_bDataRefNone(19) As Boolean                      ' 問題データを参照できない年度（年度-2000）
    ' 設定
    Public pb_bChangeConfigFlag As Boolean                     ' 検索対象年度が変わった
    Public pb_bChangeConfigFlag2 As Boolean                    ' データフォルダが変わった
    Public pb_bConfigWriteSuccess As Boolean                   ' SaveLanrimexSetting が保存できた
    Public pb_bUseProxy As Boolean
    Public pb_sProxyURL As String = ""
    Public pb_sProxyPort As String = ""
    ' キー登録なしでWebアップデートできる残り日数。数えるのはWebアップデートのサービスで、
    ' コードにはないため 0 のまま（未登録ではアップデートしない）
    Public pb_nWebUpdateInfo As Integer
    Public IsAutoWebUpdateExecute As Boolean                   ' 自動Webアップデートを起動した
    ' グリッドの列名
    Public pb_sMappingNameResult() As String
    Public pb_sBindingNameResult() As String
    Public pb_sMappingNameWel() As String
    Public pb_sBindingNameWel() As String
    Public pb_sBindingNameTest() As String

    Private pv_lstRegValueUAC As New List(Of String())         ' SetRegValueUAC の書込み待ち

    ' テスト作成の履歴（TestLogIndex の１レコード）
    Public Structure HISTORY
        Public nTestKey, nTestID, nDaimonID, nMondaiNo As Integer
        Public dtDate As Date
        Public sFileID, sFileNo, sNendoCode, sDaigakumei, sNitteiHoushiki, sGakubuGakka, sFindItems, sMemo, sDaimonNo As String
        Public sKousyuName, sPrefName, sCommonNo, sSetName, sHenshu, sKaitou, sNannido, sHoshiki, sNyushiInfo As String
        Public sBunrui(), sBunruiNew() As String                       ' 分類１～８
    End Structure

    ' 設定画面のコントロール（SaveLanrimexSetting に渡す。渡さない項目は Nothing）
    Public Structure SET_OPTION
        Public chk2000, chk2001, chk2002, chk2003, chk2004, chk2005, chk2006, chk2007, chk2008, chk2009 As Controls.CheckBox
        Public chk2010, chk2011, chk2012, chk2013, chk2014, chk2015, chk2016, chk2017, chk2018, chk2019 As Controls.CheckBox
        Public txtDir2000, txtDir2001, txtDir2002, txtDir2003, txtDir2004, txtDir2005, txtDir2006, txtDir2007, txtDir2008, txtDir2009 As Controls.TextBox
        Public txtDir2010, txtDir2011, txtDir2012, txtDir2013, txtDir2014, txtDir2015, txtDir2016, txtDir2017, txtDir2018, txtDir2019 As Controls.TextBox
        Public chkUpdate2004, chkUpdate2005, chkUpdate2006, chkUpdate2007, chkUpdate2008, chkUpdate2009, chkUpdate2010, chkUpdate2011 As Controls.CheckBox
        Public chkUpdate2012, chkUpdate2013, chkUpdate2014, chkUpdate2015, chkUpdate2016, chkUpdate2017, chkUpdate2018 As Controls.CheckBox
        Public rdoWord, rdoIchitaro, rdoAuto, rdoManual, rdoKougo, rdoBetubetu, rdoMondaiOnly, rdoKaitouOnly As Controls.RadioButton
        Public lboxPaperFormat As Controls.ListBox
        Public chkHistory, chkOPutFileNo, chkOPutNendo, chkOPutNittei, chkOPutMemo, chkOPutJoken, chkOPutBunrui, chkOPutBikou As Controls.CheckBox
        Public rdoPreDspON, rdoPreDspOFF, rdoUpdateAuto, rdoUpdateDay, rdoUpdateWeek, rdoUpdateMonth, rdoUpdateManual As Controls.RadioButton
        Public rdoTargetAll, rdoTargetNotAll, rdoUpdateFileAll, rdoUpdateFileParts, rdoUpdateFileManual As Controls.RadioButton
        Public chkUpdateFileWord, chkUpdateFileIchitaro, chkUpdateFilePDF, chkUpdateFileTXT, chkUpdateFileTXT0, chkUseProxy As Controls.CheckBox
        Public txtProxyURL, txtProxyPort As Controls.TextBox
    End Structure

    ' 出力レイアウト（ViewOutputLayout の 1～4）
    Public Enum OutputLayout
        各問の最後に解答解説がつく = 1
        解答解説例は別途Wordにて作成 = 2
        問題のみの範囲 = 3
        解答解説の範囲 = 4
    End Enum

    ' 見出し「【問題１】」…（国語は「【問題一】」…）を99問分作る
    Private Function MakeBookmark(sHead As String, bKanji As Boolean) As String()
        Const KANJI As String = "〇一二三四五六七八九"
        Return Enumerable.Range(1, 99).Select(Function(n) sHead &
            If(bKanji, If(n >= 20, KANJI(n \ 10), "") & If(n >= 10, "十", "") & If(n Mod 10 > 0, KANJI(n Mod 10), ""),
               String.Concat(n.ToString.Select(Function(c) ChrW(AscW(c) - AscW("0") + &HFF10)))) & "】").ToArray
    End Function

    ' ==============================================
    '	$Function 	: DoEvents
    '	$Description: 待っている画面の処理（描画・入力）を済ませる
    ' ----------------------------------------------
    Public Sub DoEvents()
        System.Windows.Threading.Dispatcher.CurrentDispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Background, New Func(Of Object)(Function() Nothing))
    End Sub

    ' ==============================================
    '	$Function 	: setSubjectCode
    '	$Description: 教科（mdlSubject_E）を設定し、その教科の設定を読み込む
    ' ----------------------------------------------
    Public Sub setSubjectCode()
        LanrimexSettings.Instance.subjectNameJP = MY_SUBJECT_JPN
        LanrimexSettings.Instance.subjectNameEN = MY_SUBJECT_ENG
        ReadLanrimexSetting()
    End Sub

    ' 教科の設定キー SOFTWARE\LANRILOR\Lanrimex2019\<教科>[\sSubKey] を開く（32ビットのビュー）
    Private Function OpenSettingKey(bMachine As Boolean, Optional bWritable As Boolean = False, Optional sSubKey As String = "") As Microsoft.Win32.RegistryKey
        Using baseKey = Microsoft.Win32.RegistryKey.OpenBaseKey(If(bMachine, Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryHive.CurrentUser), Microsoft.Win32.RegistryView.Registry32)
            Dim sKey As String = "SOFTWARE\LANRILOR\Lanrimex" & mdlVar.CURRENT_PROGRAM_YEAR & "\" & LanrimexSettings.Instance.subjectNameEN & If(sSubKey <> "", "\" & sSubKey, "")
            Return If(bWritable, baseKey.CreateSubKey(sKey), baseKey.OpenSubKey(sKey))
        End Using
    End Function

    ' 値を読む（キーか値がなければ oDefault）
    Private Function GetRegValue(reg As Microsoft.Win32.RegistryKey, sName As String, oDefault As Object) As Object
        Return If(reg Is Nothing, oDefault, reg.GetValue(sName, oDefault))
    End Function

    ' ==============================================
    '	$Function 	: ReadLanrimexSetting
    '	$Description: 設定をレジストリから読み込む（ユーザー設定は HKCU、共通設定は HKLM）
    ' ----------------------------------------------
    Public Sub ReadLanrimexSetting()
        Using reg = OpenSettingKey(False)
            With LanrimexUserSettings.Instance
                .userLevel = GetRegValue(reg, "UserLevel", .userLevel)
                .initDocApp = GetRegValue(reg, "InitDocApp", .initDocApp)
                .defTemplate = GetRegValue(reg, "DefTemplate", .defTemplate)
                .testMakeOption = GetRegValue(reg, "TestMakeOption", .testMakeOption)
                .testMakeOrder = GetRegValue(reg, "TestMakeOrder", .testMakeOrder)
                .testMakeHistory = GetRegValue(reg, "TestMakeHistory", .testMakeHistory)
                .testOutPutInfo = GetRegValue(reg, "TestOutPutInfo", .testOutPutInfo)
                For i As Integer = 0 To UBound(.support)
                    .support(i) = GetRegValue(reg, "Select" & i.ToString("D2"), .support(i))
                Next
                .zenbunKensakuPreview = GetRegValue(reg, "ZenbunKensakuPreview", .zenbunKensakuPreview)
                .updateMode = GetRegValue(reg, "WebUpdateMode", .updateMode)
                .updateFile = GetRegValue(reg, "WebUpdateFile", .updateFile)
                .updateYear = GetRegValue(reg, "WebUpdateYear", .updateYear)
                .showDialogDocOpened = GetRegValue(reg, "ShowDialogDocOpened", .showDialogDocOpened)
                .showDialogTrayClear = GetRegValue(reg, "ShowDialogTrayClear", .showDialogTrayClear)
                .enableRegDialog = GetRegValue(reg, "EnableRegDialog", .enableRegDialog)
                .enableNendoDialog = GetRegValue(reg, "EnableNendoDialog", .enableNendoDialog)
                .textSize = GetRegValue(reg, "TextSize", .textSize)
                .areaPreviewWidth = GetRegValue(reg, "AreaPreviewWidth", .areaPreviewWidth)
                .columnsOrderResult = GetRegValue(reg, "ColumnsOrderResult", .columnsOrderResult)
                .columnsOrderWel = GetRegValue(reg, "ColumnsOrderWel", .columnsOrderWel)
            End With
            pb_bUseProxy = GetRegValue(reg, "UseProxy", pb_bUseProxy)
            pb_sProxyURL = GetRegValue(reg, "ProxyURL", pb_sProxyURL)
            pb_sProxyPort = GetRegValue(reg, "ProxyPort", pb_sProxyPort)
        End Using
        Using reg = OpenSettingKey(True)
            With LanrimexCommonSettings.Instance
                For i As Integer = 0 To UBound(.dataDir)
                    .dataDir(i) = LCase(GetRegValue(reg, "DataDir" & i.ToString("D2"), .dataDir(i)))   ' OptionWindow は小文字にした入力と比べる
                Next
                .databaseDir = GetRegValue(reg, "DatabaseDir", .databaseDir)
                .initInstallDir = GetRegValue(reg, "InstallDir", .initInstallDir)
                .initTempDir = GetRegValue(reg, "TempDir", .initTempDir)
                .sourceDir = LCase(GetRegValue(reg, "SourceDir", .sourceDir))                  ' dataDir とドライブ名を比べる
                .installDate = GetRegValue(reg, "InstallDate", .installDate)
                .serialKey = GetRegValue(reg, "SerialKey", .serialKey)
                .regKey = GetRegValue(reg, "RegKey", .regKey)
            End With
        End Using
        ' 検索対象なのにデータフォルダがない年度。インストール元のドライブ（ディスク）から読む今年度は除く：
        ' それは MainWindow_Loaded がこのあと DataRefWindow でディスクを求めて確かめる
        For i As Integer = 0 To UBound(pb_bDataRefNone)
            pb_bDataRefNone(i) = LanrimexUserSettings.Instance.support(i) AndAlso LanrimexCommonSettings.Instance.dataDir(i) <> "" _
                                 AndAlso Not (i = UBound(pb_bDataRefNone) AndAlso Left(LanrimexCommonSettings.Instance.dataDir(i), 1) = Left(LanrimexCommonSettings.Instance.sourceDir, 1)) _
                                 AndAlso Not IsExistDataDir(2000 + i, LanrimexCommonSettings.Instance.dataDir(i))
        Next
    End Sub

    ' ==============================================
    '	$Function 	: SaveLanrimexUserSetting
    '	$Description: ユーザー設定とプロキシを HKCU に保存する
    '	$Return 	: True:保存できた
    ' ----------------------------------------------
    Public Function SaveLanrimexUserSetting() As Boolean
        Try
            Using reg = OpenSettingKey(False, True)
                With LanrimexUserSettings.Instance
                    reg.SetValue("UserLevel", .userLevel)
                    reg.SetValue("InitDocApp", .initDocApp)
                    reg.SetValue("DefTemplate", .defTemplate)
                    reg.SetValue("TestMakeOption", .testMakeOption)
                    reg.SetValue("TestMakeOrder", .testMakeOrder.ToString)
                    reg.SetValue("TestMakeHistory", .testMakeHistory)
                    reg.SetValue("TestOutPutInfo", .testOutPutInfo)
                    For i As Integer = 0 To UBound(.support)
                        reg.SetValue("Select" & i.ToString("D2"), .support(i).ToString)
                    Next
                    reg.SetValue("ZenbunKensakuPreview", .zenbunKensakuPreview)
                    reg.SetValue("WebUpdateMode", .updateMode.ToString)
                    reg.SetValue("WebUpdateFile", .updateFile)
                    reg.SetValue("WebUpdateYear", .updateYear)
                    reg.SetValue("ShowDialogDocOpened", .showDialogDocOpened.ToString)
                    reg.SetValue("ShowDialogTrayClear", .showDialogTrayClear.ToString)
                    reg.SetValue("EnableRegDialog", .enableRegDialog.ToString)
                    reg.SetValue("EnableNendoDialog", .enableNendoDialog.ToString)
                    reg.SetValue("TextSize", .textSize.ToString)
                    reg.SetValue("AreaPreviewWidth", .areaPreviewWidth.ToString)
                    reg.SetValue("ColumnsOrderResult", .columnsOrderResult)
                    reg.SetValue("ColumnsOrderWel", .columnsOrderWel)
                End With
                reg.SetValue("UseProxy", pb_bUseProxy.ToString)
                reg.SetValue("ProxyURL", pb_sProxyURL)
                reg.SetValue("ProxyPort", pb_sProxyPort)
            End Using
            Return True
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
            Return False
        End Try
    End Function

    ' ==============================================
    '	$Function 	: SaveLanrimexSetting
    '	$Description: 設定画面（初期設定・オプション）のコントロールの値を設定に入れて保存する
    '				: 結果は pb_bConfigWriteSuccess
    ' ----------------------------------------------
    Public Sub SaveLanrimexSetting(ByVal typObject As SET_OPTION)
        pb_bConfigWriteSuccess = False
        Try
            With typObject
                Dim txtDir() As Controls.TextBox = {.txtDir2000, .txtDir2001, .txtDir2002, .txtDir2003, .txtDir2004, .txtDir2005, .txtDir2006, .txtDir2007, .txtDir2008, .txtDir2009,
                                                    .txtDir2010, .txtDir2011, .txtDir2012, .txtDir2013, .txtDir2014, .txtDir2015, .txtDir2016, .txtDir2017, .txtDir2018, .txtDir2019}
                Dim chkYear() As Controls.CheckBox = {.chk2000, .chk2001, .chk2002, .chk2003, .chk2004, .chk2005, .chk2006, .chk2007, .chk2008, .chk2009,
                                                      .chk2010, .chk2011, .chk2012, .chk2013, .chk2014, .chk2015, .chk2016, .chk2017, .chk2018, .chk2019}
                Dim chkUpdate() As Controls.CheckBox = {.chkUpdate2004, .chkUpdate2005, .chkUpdate2006, .chkUpdate2007, .chkUpdate2008, .chkUpdate2009, .chkUpdate2010,
                                                        .chkUpdate2011, .chkUpdate2012, .chkUpdate2013, .chkUpdate2014, .chkUpdate2015, .chkUpdate2016, .chkUpdate2017, .chkUpdate2018}
                ' 共通設定（データフォルダ）は HKLM に書く。変えたものだけ（一般ユーザーは変えられず、HKLM に書けない）
                SetRegValueUAC(True, True, "", "", "")
                For i As Integer = 0 To 19
                    If txtDir(i) IsNot Nothing AndAlso txtDir(i).Text.Trim.ToLower <> LanrimexCommonSettings.Instance.dataDir(i) Then
                        LanrimexCommonSettings.Instance.dataDir(i) = txtDir(i).Text.Trim.ToLower
                        SetRegValueUAC(False, True, "", "DataDir" & i.ToString("D2"), LanrimexCommonSettings.Instance.dataDir(i))
                    End If
                    LanrimexUserSettings.Instance.support(i) = chkYear(i).IsChecked
                Next
                With LanrimexUserSettings.Instance
                    If chkUpdate(0) IsNot Nothing Then .updateYear = GetCheckString("1", chkUpdate)
                    .initDocApp = If(typObject.rdoIchitaro.IsChecked, "Ichitaro", "Word")
                    If typObject.rdoAuto IsNot Nothing Then .testMakeOption = If(typObject.rdoManual.IsChecked, "Manual", "Auto")
                    If typObject.lboxPaperFormat.SelectedItem IsNot Nothing Then .defTemplate = typObject.lboxPaperFormat.SelectedItem.ToString
                    .testMakeOrder = If(typObject.rdoBetubetu.IsChecked, 1, If(typObject.rdoMondaiOnly.IsChecked, 2, If(typObject.rdoKaitouOnly.IsChecked, 3, 0)))
                    .testMakeHistory = If(typObject.chkHistory.IsChecked, "Yes", "No")
                    .testOutPutInfo = GetCheckString("1", typObject.chkOPutFileNo, typObject.chkOPutNendo, typObject.chkOPutNittei, typObject.chkOPutMemo,
                                                     typObject.chkOPutJoken, typObject.chkOPutBunrui, typObject.chkOPutBikou)
                    .zenbunKensakuPreview = If(typObject.rdoPreDspON.IsChecked, "Normal", "None")
                    .updateMode = If(typObject.rdoUpdateManual.IsChecked, 3, If(typObject.rdoUpdateWeek.IsChecked, 1, If(typObject.rdoUpdateMonth.IsChecked, 2, 0)))
                    ' 選んだものは対象が全員なら "1"、そうでなければ "3"（読むときはこれで rdoTargetAll / rdoTargetNotAll を決める）
                    .updateFile = GetCheckString(If(typObject.rdoTargetAll.IsChecked, "1", "3"), typObject.rdoUpdateFileAll, typObject.rdoUpdateFileParts, typObject.rdoUpdateFileManual,
                                                 typObject.chkUpdateFileWord, typObject.chkUpdateFileIchitaro, typObject.chkUpdateFilePDF, typObject.chkUpdateFileTXT, typObject.chkUpdateFileTXT0)
                End With
                pb_bUseProxy = .chkUseProxy.IsChecked
                pb_sProxyURL = .txtProxyURL.Text.Trim
                pb_sProxyPort = .txtProxyPort.Text.Trim
            End With
            pb_bConfigWriteSuccess = SaveLanrimexUserSetting()
            If pb_bConfigWriteSuccess AndAlso Not SetRegValueUAC(False, True, "", "", "") Then
                pb_bConfigWriteSuccess = False
                MessageBox.Show("設定内容を保存できませんでした", "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
            End If
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ' チェックされたものを sOn、されていないものを "0" にした文字列
    Private Function GetCheckString(ByVal sOn As String, ParamArray tgl() As Controls.Primitives.ToggleButton) As String
        GetCheckString = ""
        For Each c In tgl
            GetCheckString &= If(c.IsChecked, sOn, "0")
        Next
    End Function

    ' ==============================================
    '	$Function 	: SetRegValue
    '	$Description: ユーザー設定の値を１つ HKCU に保存する
    ' ----------------------------------------------
    Public Sub SetRegValue(ByVal sName As String, ByVal sValue As String)
        Using reg = OpenSettingKey(False, True)
            reg.SetValue(sName, sValue)
        End Using
    End Sub

    ' ==============================================
    '	$Function 	: SetRegValueUAC
    '	$Description: 管理者の権限がいる値をまとめて書く
    '	$Param 		: bReset  : True なら書込み待ちを消すだけ
    '				: bMachine: True なら HKLM、False なら HKCU
    '				: sName   : 値の名前。"" なら書込み待ちを書く
    '	$Return 	: True:成功（書けなかったときは False）
    ' ----------------------------------------------
    Public Function SetRegValueUAC(ByVal bReset As Boolean, ByVal bMachine As Boolean, ByVal sSubKey As String, ByVal sName As String, ByVal sValue As String) As Boolean
        If bReset Then
            pv_lstRegValueUAC.Clear()
        ElseIf sName <> "" Then
            pv_lstRegValueUAC.Add({sSubKey, sName, sValue})
        Else
            Try
                For Each v In pv_lstRegValueUAC
                    Using reg = OpenSettingKey(bMachine, True, v(0))
                        reg.SetValue(v(1), v(2))
                    End Using
                Next
                pv_lstRegValueUAC.Clear()
            Catch ex As Exception
                Return False
            End Try
        End If
        Return True
    End Function

    ' ==============================================
    '	$Function 	: WriteRegistInfo
    '	$Description: キー登録の情報（シリアルNo.とキー）を記録する。"" は登録の取消し
    ' ----------------------------------------------
    Public Sub WriteRegistInfo(ByVal sRegKey As String)
        LanrimexCommonSettings.Instance.regKey = sRegKey
        SetRegValueUAC(True, True, "", "", "")
        SetRegValueUAC(False, True, "", "SerialKey", LanrimexCommonSettings.Instance.serialKey)
        SetRegValueUAC(False, True, "", "RegKey", sRegKey)
        SetRegValueUAC(False, True, "", "", "")
    End Sub

    ' ==============================================
    '	$Function 	: IsUserRegistDone
    '	$Description: キー登録済みか。記録されたシリアルNo.とキーを UsrRegistWindow.CheckKey と同じく照合する
    ' ----------------------------------------------
    Public Function IsUserRegistDone() As Boolean
        With LanrimexCommonSettings.Instance
            If .serialKey = "" Or .regKey = "" Then Return False
            Return mdlKeygen.Generate(.serialKey.Replace("-", "")) = .regKey
        End With
    End Function

    ' ==============================================
    '	$Function 	: IsAdministratorsMember
    '	$Description: Windows の管理者（Administrators）として実行しているか
    ' ----------------------------------------------
    Public Function IsAdministratorsMember() As Boolean
        Return New System.Security.Principal.WindowsPrincipal(System.Security.Principal.WindowsIdentity.GetCurrent()).IsInRole(System.Security.Principal.WindowsBuiltInRole.Administrator)
    End Function

    ' ==============================================
    '	$Function 	: IsExistDataDir
    '	$Description: 年度の問題データフォルダがあるか
    ' ----------------------------------------------
    Public Function IsExistDataDir(ByVal nYear As Integer, ByVal sDir As String) As Boolean
        Return sDir <> "" AndAlso IO.Directory.Exists(sDir)
    End Function

    ' ==============================================
    '	$Function 	: GetYearFromFileName
    '	$Description: ファイル名・問題コードの先頭文字から年度を返す（A=2000 … V=2019。I と O は使わない）
    '	$Return 	: 年度（分からなければ 0）
    ' ----------------------------------------------
    Public Function GetYearFromFileName(ByVal sFileName As String) As Integer
        Dim sName As String = IO.Path.GetFileName(sFileName & "")
        Dim n As Integer = If(sName = "", -1, "ABCDEFGHJKLMNPQRSTUV".IndexOf(sName.Substring(0, 1)))
        Return If(n < 0, 0, 2000 + n)
    End Function

    ' ==============================================
    '	$Function 	: CreateLangDBConnStr
    '	$Description: 語学（SUBJECT_LANG）の検索に使う DBオープン文字列を作成する
    ' ----------------------------------------------
    Public Function CreateLangDBConnStr() As String
        Return "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & pb_sIndexFilePath & ";Jet OLEDB:Database Password=" & mdlVar.CONST_DBPASSWORD & ";"
    End Function

    ' ==============================================
    '	$Function 	: IsUpdateEnabled
    '	$Description: Webアップデートできるか（今年度の問題データがインストール元でないハードディスクにあるか）
    ' ----------------------------------------------
    Public Function IsUpdateEnabled() As Boolean
        With LanrimexCommonSettings.Instance
            Dim sDir As String = .dataDir(.dataDir.GetUpperBound(0))
            Return sDir <> "" AndAlso Left(sDir, 1) <> Left(.sourceDir, 1) AndAlso IO.Directory.Exists(sDir)
        End With
    End Function

    ' 検索結果・トレイの列の並びを保存する
    Public Sub RecordColumnsOrderResult()
        SetRegValue("ColumnsOrderResult", LanrimexUserSettings.Instance.columnsOrderResult)
    End Sub

    Public Sub RecordColumnsOrderWel()
        SetRegValue("ColumnsOrderWel", LanrimexUserSettings.Instance.columnsOrderWel)
    End Sub
End Module
