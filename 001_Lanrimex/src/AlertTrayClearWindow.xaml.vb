' A yes/no dialog that asks whether to clear the tray and offers a checkbox the caller can read
' afterwards. On load it resets the answer and the checkbox and sets the message. Yes and No each
' set the answer and the close flag, then call Close; the Closing handler lets the close through
' only when that flag is set. IsClearYes and IsDontCare report the result after the window closes.
Imports System.Windows

Partial Public Class AlertTrayClearWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' インスタンス変数
    ''' </summary>
    Dim pv_bWindowClose As Boolean = False
    Dim pv_bYesNo As Boolean = False

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' トレイクリア確認ウィンドウ ロードイベントハンドラ
    ''' </summary>
    Private Sub AlertTrayClearWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Dim w As New WindowNotClose
        w.DisabledCloseButton(Me)
        ' The answer stays No unless the Yes button is pressed.
        pv_bYesNo = False
        chkDontCare.IsChecked = False

        lblMessage.Content = "トレイにある問題を削除しますか？"

    End Sub

    ''' <summary>
    ''' トレイクリア確認ウィンドウ クローズイベントハンドラ
    ''' </summary>
    Private Sub AlertTrayClearWindow_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
        If pv_bWindowClose Then
            e.Cancel = False
        Else
            ' Blocks any close that does not come from the Yes or No button.
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' 「はい」ボタンイベントハンドラ
    ''' </summary>
    Private Sub btnYes_Click(sender As Object, e As RoutedEventArgs) Handles btnYes.Click

        pv_bYesNo = True
        pv_bWindowClose = True
        Me.Close()

    End Sub

    ''' <summary>
    ''' 「いいえ」ボタンイベントハンドラ
    ''' </summary>
    Private Sub btnNo_Click(sender As Object, e As RoutedEventArgs) Handles btnNo.Click

        ' The answer is set to False explicitly, so IsClearYes returns False after No.
        pv_bYesNo = False
        pv_bWindowClose = True
        Me.Close()

    End Sub


    ''' <summary>
    ''' パブリックメソッド
    ''' </summary>

    Public Function IsClearYes() As Boolean
        IsClearYes = pv_bYesNo
    End Function
    Public Function IsDontCare() As Boolean
        ' Returns the checkbox state directly, so the caller reads it after the dialog returns.
        IsDontCare = chkDontCare.IsChecked
    End Function


End Class
