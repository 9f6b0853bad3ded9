' A notice that shows how many days of web updating remain without key registration and lets the
' user register info or dismiss it. On load it disables the close button and builds the message
' from pb_nWebUpdateInfo. Each button sets the close flag before Close so that the Closing handler
' allows it. Only the register button sets the result that IsRegistInfo returns.
Imports System.Windows

Partial Public Class AlertWebUpdateWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' インスタンス変数
    ''' </summary>
    Dim pv_bWindowClose As Boolean = False
    Dim pv_bRegistInfo As Boolean = False

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' WEB更新のお知らせウィンドウ ロードイベントハンドラ
    ''' </summary>
    Private Sub AlertWebUpdateWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Dim w As New WindowNotClose
        w.DisabledCloseButton(Me)
        ' The day count is read from pb_nWebUpdateInfo when the window loads and is joined into
        ' the text with &.
        tblkMessage.Text = "キー登録せずにWEBアップデートサービスをご利用いただける残り日数は " & pb_nWebUpdateInfo & " 日です。" & vbCrLf &
                            "WEBアップデートサービスを継続してご利用いただくにはキー登録が必要です。" & vbCrLf & vbCrLf &
                            "※キー登録をしなくても引き続きXamはご利用いただけます。"

    End Sub

    ''' <summary>
    ''' WEB更新のお知らせウィンドウ クローズイベントハンドラ
    ''' </summary>
    Private Sub AlertWebUpdateWindow_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
        If pv_bWindowClose Then
            e.Cancel = False
        Else
            ' A close not started by one of the buttons stays cancelled.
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
    ''' WEBアップデートしないイベントハンドラ
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click

        ' The result flag is left False here, so IsRegistInfo tells this choice apart from
        ' registering.
        pv_bWindowClose = True
        Me.Close()

    End Sub


    ''' <summary>
    ''' パブリックメソッド
    ''' </summary>
    Public Function IsRegistInfo() As Boolean
        IsRegistInfo = pv_bRegistInfo
    End Function

End Class
