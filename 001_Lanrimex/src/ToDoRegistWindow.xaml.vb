' Shows a registration prompt window that the user can leave only through its two buttons. Loaded
' disables the title-bar close button and enables the registration button only for the admin user
' level. Closing cancels every close request until a button handler sets pv_bWindowClose just
' before calling Close. Either button, if the checkbox is ticked, turns off enableRegDialog in the
' shared settings and passes it to SetRegValue. After the window closes, the caller reads
' IsRegistNow to learn which button was used.
Imports System.Reflection
Imports System.Windows

Public Class ToDoRegistWindow

    ''' <summary>
    ''' Closing cancels every close request while this is False, and only the two button handlers
    ''' set it to True.
    ''' </summary>
    Private pv_bWindowClose As Boolean = False
    ''' <summary>
    ''' Set to True only by btnRegistNow_Click, so it stays False when the user leaves with OK;
    ''' IsRegistNow returns it.
    ''' </summary>
    Private pv_bRegistNow As Boolean = False

    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Windowロード時に実行する処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' ----------------------------------------------------------------------------------------------------
    Private Sub ToDoRegistWindow_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' The title-bar button is disabled here, but the Closing handler still turns away any
        ' other close request that does not come from a button.
        Dim _oCls As New WindowNotClose      ' ウィンドウの[ｘ]ボタンを無効にする機能を保持するクラス
        _oCls.DisabledCloseButton(Me)

        ' 管理者メッセージの表示[非表示]
        lblToDoAdminMsg.Visibility = IIf(LanrimexUserSettings.Instance.userLevel.ToLower = "admin".ToLower, Visibility.Visible, Visibility.Hidden)

        ' 登録ボタンの有効無効設定
        btnRegistNow.IsEnabled = LanrimexUserSettings.Instance.userLevel.ToLower = "admin".ToLower

        ' Hint
        lblHint.Content = "・WEBアップデート機能が利用でき、アップデートCD配布前にいち早く情報を入手できます" & vbCrLf & _
                          "・製品の利用方法などテクニカルサポートを受けられます" & vbCrLf & _
                          "・万が一、シリアルNoや購入履歴情報を紛失された場合でもお答えできます"

    End Sub

    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Window閉じるときに実行する処理
    ''' </summary>
    ''' <param name="Sender">イベント発生元</param>
    ''' <param name="E">イベントデータ</param>
    ''' <remarks></remarks>
    ''' ----------------------------------------------------------------------------------------------------
    Private Sub ToDoRegistWindow_Closing(Sender As Object, E As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        ' True only after a button handler ran, so this close is let through.
        If pv_bWindowClose = True Then
            E.Cancel = False
            Exit Sub
        End If

        'ボタン以外からの閉じる操作を取り消す
        E.Cancel = True

    End Sub

    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' 「登録ページへ」ボタンクリック
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' ----------------------------------------------------------------------------------------------------
    Private Sub btnRegistNow_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnRegistNow.Click

        ' Set before the settings save, so the caller still sees this choice even if saving fails.
        pv_bRegistNow = True

        '次回起動時に、この会話モードの確認ダイアログを表示しない
        If chkDontCare.IsChecked = True Then

            ' Saving errors only show a dialog; the flag and Close after this block still run, so
            ' the window closes either way.
            Try
                LanrimexUserSettings.Instance.enableRegDialog = False
                ' The Boolean is stored as its ToString text, here "False".
                SetRegValue("EnableRegDialog", LanrimexUserSettings.Instance.enableRegDialog.ToString)

            Catch ex As Exception
                ' Err.Number and Err.Description come from the VB Err object, which holds the
                ' caught exception.
                MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try

        End If

        ' Must be set before Close, or the Closing handler cancels the close.
        pv_bWindowClose = True
        Me.Close()

    End Sub

    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' OKボタンクリック
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' ----------------------------------------------------------------------------------------------------
    Private Sub btnOK_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnOK.Click

        '次回起動時に、この会話モードの確認ダイアログを表示しない
        If chkDontCare.IsChecked = True Then

            ' Same save as the registration button, but pv_bRegistNow is left False.
            Try
                LanrimexUserSettings.Instance.enableRegDialog = False
                SetRegValue("EnableRegDialog", LanrimexUserSettings.Instance.enableRegDialog.ToString)

            Catch ex As Exception
                MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try

        End If

        pv_bWindowClose = True
        Me.Close()

    End Sub

    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' ハイパーリンクのクリック
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' ----------------------------------------------------------------------------------------------------
    Private Sub lnkRegist_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles lnkRegist.Click
        Try
            ' The link's NavigateUri is handed to Process.Start as a string; any failure here,
            ' including a sender that is not a Hyperlink, ends in the error dialog.
            Process.Start(TryCast(sender, Documents.Hyperlink).NavigateUri.ToString)
        Catch ex As Exception
            MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' ----------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' 「登録ページへ」ボタンが押されたかを返す
    ''' </summary>
    ''' <remarks></remarks>
    ''' ----------------------------------------------------------------------------------------------------
    Public Function IsRegistNow() As Boolean

        ' Only the button handlers change this, and both close the window right after, so the
        ' value is final once the window has closed.
        Return pv_bRegistNow

    End Function

End Class
