' A confirmation dialog that can be closed only through its OK or Cancel button and then reports
' whether OK was chosen. Each button sets the close flag before calling Close, and the Closing
' handler checks that flag. The caller reads IsMakeTest after the window has closed.
Imports System.Windows

Partial Public Class AlertMakeTestWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' インスタンス変数
    ''' </summary>
    Dim pv_bWindowClose As Boolean = False
    Dim pv_bMakeTest As Boolean = False

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' ウィンドウロードイベントハンドラ
    ''' </summary>
    Private Sub AlertMakeTestWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        ' Passes this window to WindowNotClose.DisabledCloseButton when it loads.
        Dim w As New WindowNotClose
        w.DisabledCloseButton(Me)
    End Sub

    ''' <summary>
    ''' テスト作成確認ウィンドウ クローズイベントハンドラ
    ''' </summary>
    Private Sub AlertMakeTestWindow_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Any close not started by a button, such as Alt+F4, is cancelled because the flag is
        ' still False.
        If pv_bWindowClose Then
            e.Cancel = False
        Else
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' OKボタンイベントハンドラ
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click

        ' Both flags are set before Close so that the Closing handler lets the window close and
        ' IsMakeTest returns True.
        pv_bMakeTest = True
        pv_bWindowClose = True
        Me.Close()

    End Sub

    ''' <summary>
    ''' キャンセルボタンイベントハンドラ
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click

        pv_bWindowClose = True
        Me.Close()

    End Sub


    ''' <summary>
    ''' パブリックメソッド
    ''' </summary>
    Public Function IsMakeTest() As Boolean
        IsMakeTest = pv_bMakeTest
    End Function


End Class
