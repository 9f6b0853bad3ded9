' ==============================================
'  Lanrimex の設定
'   LanrimexSettings       : 実行中だけの値（教科名、Windows の権限）。保存しない
'   LanrimexUserSettings   : ユーザーごとの設定。HKCU\SOFTWARE\LANRILOR\Lanrimex2019\<教科>
'   LanrimexCommonSettings : 全ユーザー共通の設定。HKLM\SOFTWARE\LANRILOR\Lanrimex2019\<教科>
'  読込は mdlCommon.ReadLanrimexSetting、保存は SaveLanrimexSetting / SaveLanrimexUserSetting /
'  SetRegValue / WriteRegistInfo が行う。
' ----------------------------------------------
Public Class LanrimexSettings
    Private Shared pv_Instance As New LanrimexSettings
    Public Shared ReadOnly Property Instance As LanrimexSettings
        Get
            Return pv_Instance
        End Get
    End Property

    Public Property subjectNameJP As String = ""         ' 教科名（日本語）
    Public Property subjectNameEN As String = ""         ' 教科名（英語）：レジストリのキー名
    Public Property userLevelWindows As String = ""      ' Windows の権限 "admin" / "normal"
End Class

Public Class LanrimexUserSettings
    Private Shared pv_Instance As New LanrimexUserSettings
    Public Shared ReadOnly Property Instance As LanrimexUserSettings
        Get
            Return pv_Instance
        End Get
    End Property

    Public Property userLevel As String = ""                                 ' インストール時の権限 "admin" / "normal"
    Public Property initDocApp As String = ""                                ' "Word" / "Ichitaro"（空は初回起動）
    Public Property defTemplate As String = ""                               ' 用紙（テンプレートファイル名）
    Public Property testMakeOption As String = "Auto"                        ' "Auto" / "Manual"
    Public Property testMakeOrder As Integer = 0                             ' 0:交互 1:別々 2:問題のみ 3:解答のみ
    Public Property testMakeHistory As String = "Yes"                        ' "Yes" / "No"
    Public Property testOutPutInfo As String = "1111111"                     ' 問題情報の出力（7桁の"1"/"0"）
    Public Property support As Boolean() = New Boolean(19) {}                ' 検索対象年度（年度-2000）
    Public Property zenbunKensakuPreview As String = "Normal"                ' "Normal" / "None"
    Public Property updateMode As Integer = 0                                ' 0:毎日 1:毎週 2:毎月 3:手動
    Public Property updateFile As String = "10000000"                        ' Webアップデート対象（8桁）
    Public Property updateYear As String = "000000000000000"                 ' 自動ダウンロード年度（2004～2018）
    Public Property showDialogDocOpened As Boolean = True
    Public Property showDialogTrayClear As Boolean = True
    Public Property enableRegDialog As Boolean = True
    Public Property enableNendoDialog As Boolean = True
    Public Property textSize As Integer = 0                                  ' 0:小 1:中 2:大
    Public Property areaPreviewWidth As Integer = 360
    Public Property columnsOrderResult As String = "0123456789ABCDEFGHIJKL"
    Public Property columnsOrderWel As String = "0123456789ABCDEFGHIJKL"
End Class

Public Class LanrimexCommonSettings
    Private Shared pv_Instance As New LanrimexCommonSettings
    Public Shared ReadOnly Property Instance As LanrimexCommonSettings
        Get
            Return pv_Instance
        End Get
    End Property

    Public Property dataDir As String() = Enumerable.Repeat("", 20).ToArray   ' 年度ごとの問題データフォルダ（年度-2000）
    Public Property databaseDir As String = ""
    Public Property initInstallDir As String = ""
    Public Property initTempDir As String = ""                               ' Word/Ichitaro のテンプレートフォルダ
    Public Property sourceDir As String = ""                                 ' インストール元（ディスク）
    Public Property installDate As Date                                      ' 記録がなければ最小の日付：キー登録の案内はすぐ出る
    Public Property serialKey As String = ""
    Public Property regKey As String = ""
End Class
