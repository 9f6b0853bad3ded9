' Shows a completion notice whose message depends on a mode flag, blocks every close attempt
' except through the OK button, and lets the caller read the checkbox state afterwards.
Option Strict On
Option Explicit On
Option Infer Off

''' <summary>
''' AlertDocOpenedWindow.xaml の相互作用ロジック
''' </summary>
Public Class AlertDocOpenedWindow
    Inherits System.Windows.Window

    Private pv_bWindowClose As Boolean = False     ' ウィンドウを閉じたい時、True
    ''' <summary>
    ''' Set it through SetModeMakeTest before the window is shown, because Loaded reads it only once
    ''' to choose the message.
    ''' </summary>
    Private pv_bModeMakeTest As Boolean = False ' テスト作成モードの時、True

    Public Sub New()
        ' この呼び出しは、XAML デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で、初期化を追加します。

    End Sub


    Private Sub AlertDocOpenedWindow_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Dim objWindowNotClose As New WindowNotClose
        objWindowNotClose.DisabledCloseButton(Me)

        ' チェックボックスを制御
        chkDontCare.IsChecked = False

        If (pv_bModeMakeTest = True) Then
            Me.lblMessage.Content = "テスト作成が完了しました"
        Else
            Me.lblMessage.Content = "ワープロファイルが表示されました"
        End If

    End Sub

    Private Sub AlertDocOpenedWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        ' Only btnOK_Click sets the flag, so closing from the title bar or keyboard is cancelled.
        If (pv_bWindowClose = True) Then
            e.Cancel = False
        Else
            e.Cancel = True
        End If

    End Sub

    Private Sub btnOK_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnOK.Click

        ' The flag must be set before Close so that the Closing handler lets it through.
        pv_bWindowClose = True
        Me.Close()

    End Sub

    Public Function IsDontCare() As Boolean

        ' Loaded resets the checkbox to False, so it is unchecked unless the user ticks it.
        Return chkDontCare.IsChecked.Value
    End Function

    Public Sub SetModeMakeTest(Optional ByVal bValue As Boolean = True)
        pv_bModeMakeTest = bValue
    End Sub

End Class
