' Acts as a startup window: on load it creates the main window and pumps messages until that
' window has loaded or an automatic web update runs, and in the update case it closes itself.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Class StartUpWindow
    Private fm As MainWindow = Nothing

    Private Sub StartUpWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        fm = New MainWindow()
        Try
            ' Any exception while waiting ends the loop silently.
            Do
                DoEvents()
            Loop Until (fm.IsLoaded Or IsAutoWebUpdateExecute)
        Catch ex As Exception

        End Try

        If IsAutoWebUpdateExecute Then
            Me.Close()
        End If
    End Sub

    Private Sub StartUpWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        fm = Nothing
    End Sub

    Private Sub btnMinimize_Click(sender As Object, e As RoutedEventArgs) Handles btnMinimize.Click
        Me.WindowState = WindowState.Minimized
    End Sub

    Public Sub New()

        ' この呼び出しは、デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub
End Class
