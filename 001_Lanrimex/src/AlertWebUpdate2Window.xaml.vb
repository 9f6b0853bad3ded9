' A notice that key registration is needed for the web update service, with three ways out:
' register info, register now, or continue without updating. On load it adapts the window to the
' Windows user level read from LanrimexSettings and to whether it was opened manually, so
' SetManualOpen has to be called before the window is shown. Each button sets its own result flag
' and the close flag, then calls Close; the Closing handler cancels every other close. The caller
' then reads IsRegistInfo, IsRegistNow and IsDontCare.
Imports System.ComponentModel
Imports System.Windows

Partial Public Class AlertWebUpdate2Window
    Inherits System.Windows.Window

    ''' <summary>
    ''' インスタンス変数
    ''' </summary>
    Dim pv_bWindowClose As Boolean = False
    Dim pv_bRegistInfo As Boolean = False
    Dim pv_bRegistNow As Boolean = False
    Dim pv_bIsManualOpen As Boolean = False

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' WEB更新のお知らせウィンドウ ロードイベントハンドラ
    ''' </summary>
    Private Sub AlertWebUpdate2Window_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Dim w As New WindowNotClose
        w.DisabledCloseButton(Me)

        ' The user level is compared with admin without regard to case. For example, a level of
        ' "Admin" hides the label and enables the register-now button, while any other level shows
        ' the label and disables the button.
        lblToDoAdminMsg.Visibility = IIf(LanrimexSettings.Instance.userLevelWindows.ToLower() <> "admin".ToLower(), Visibility.Visible, Visibility.Hidden)
        btnRegistNow.IsEnabled = (LanrimexSettings.Instance.userLevelWindows.ToLower() = "admin".ToLower())

        chkDontCare.IsChecked = False
        ' In manual mode the checkbox is hidden and the OK button is relabelled; otherwise the
        ' longer multi-line message is used.
        If (pv_bIsManualOpen) Then
            chkDontCare.Visibility = Visibility.Hidden
            btnOK.Content = "後で登録する（今はWebアップデートしない）"
            tblkMessage.Text = "WEBアップデートサービスをご利用いただくにはキー登録が必要です。"
        Else
            tblkMessage.Text = "WEBアップデートサービスを継続してご利用いただくにはキー登録が必要です。" + vbCrLf + vbCrLf +
                            "キー登録およびWEBアップデートをせずにXamをご利用いただくには [ 保留にしてXamを起動する ] を選んでください。" + vbCrLf + vbCrLf +
                            "※キー登録をしなくても引き続きXamはご利用いただけます。"
        End If

    End Sub

    ''' <summary>
    ''' WEB更新のお知らせウィンドウ クローズイベントハンドラ
    ''' </summary>
    Private Sub AlertWebUpdate2Window_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
        If pv_bWindowClose Then
            e.Cancel = False
        Else
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' 登録情報登録処理イベントハンドラ
    ''' </summary>
    Private Sub btnRegistInfo_Click(sender As Object, e As RoutedEventArgs) Handles btnRegistInfo.Click

        pv_bRegistInfo = True
        pv_bWindowClose = True
        Me.Close()

    End Sub

    ''' <summary>
    ''' 登録情報登録(管理者のみ）処理イベントハンドラ
    ''' </summary>
    Private Sub btnRegistNow_Click(sender As Object, e As RoutedEventArgs) Handles btnRegistNow.Click

        ' This button can only be pressed by admin users, because the load handler disables it for
        ' everyone else.
        pv_bRegistNow = True
        pv_bWindowClose = True
        Me.Close()

    End Sub

    ''' <summary>
    ''' WEBアップデートしないイベントハンドラ
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click

        ' Both registration flags are left False, so the caller sees that neither registration
        ' choice was made.
        pv_bWindowClose = True
        Me.Close()

    End Sub


    ''' <summary>
    ''' パブリックメソッド
    ''' </summary>
    Public Function IsRegistInfo() As Boolean
        IsRegistInfo = pv_bRegistInfo
    End Function
    Public Function IsRegistNow() As Boolean
        IsRegistNow = pv_bRegistNow
    End Function
    Public Function IsDontCare() As Boolean
        IsDontCare = chkDontCare.IsChecked
    End Function

    ''' <summary>
    ''' Calling it with no argument turns manual mode on. It only changes the window if it is called
    ''' before the load handler runs.
    ''' </summary>
    Public Sub SetManualOpen(Optional bValue As Boolean = True)
        pv_bIsManualOpen = bValue
    End Sub

End Class
