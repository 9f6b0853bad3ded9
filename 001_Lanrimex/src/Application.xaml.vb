' Acts as the program's entry point. Before any window exists it checks, through global named
' mutexes, that the database rebuild program and the web update are not running. It then holds a
' mutex named after the subject code for the whole run, so only one instance per subject starts.
' The partial Application class adds nothing in this file.
Imports System.Windows

Partial Public Class Application
    Inherits System.Windows.Application

    '本ソースは、clsBoot.vbに統合
End Class

Public Class clsBoot
    Private Shared mutexObject As System.Threading.Mutex

    <STAThread()> _
    Public Shared Sub main()
        'db再構築との競合を防止
        Dim mtx As System.Threading.Mutex
        Try
            mtx = New System.Threading.Mutex(False, "Global\Lanrimex2019RebuildDB2.exe")
        Catch ex As ApplicationException
            MessageBox.Show("データベース再構築プログラムの起動中はデータベース再構築を行うことができません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
            Return
        End Try
        ' Taking the mutex and releasing it at once is only a probe. WaitOne blocks for up to
        ' 10000 ms while another process owns the mutex, so startup continues only if that owner
        ' lets go within the wait.
        If mtx.WaitOne(10000, False) = True Then
            '10秒以内にMutexを取得できなければタイムアウト
            mtx.ReleaseMutex()
        Else
            MessageBox.Show("データベース再構築プログラムの起動中はデータベース再構築を行うことができません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
            Return
        End If
        mtx.Close()

        'Webアップデートとの競合を防止
        Try
            mtx = New System.Threading.Mutex(False, "Global\WebUpdate")
        Catch ex As ApplicationException
            MessageBox.Show("Webアップデートの起動中はデータベース再構築を行うことができません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
            Return
        End Try
        If mtx.WaitOne(10000, False) = True Then
            '10秒以内にMutexを取得できなければタイムアウト
            mtx.ReleaseMutex()
        Else
            MessageBox.Show("Webアップデートの起動中はデータベース再構築を行うことができません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
            Return
        End If
        mtx.Close()

        '教科コードを設定
        setSubjectCode()

        '本体xam2019を二重起動できないようにする
        Dim stMutexName As String
        ' setSubjectCode runs first so that the name is built after the subject code is set up;
        ' two different subject codes give two different mutex names and may run side by side.
        stMutexName = "Global\Lanrimex2019" & MY_SUBJECT_CODE

        Try
            mutexObject = New System.Threading.Mutex(False, stMutexName)
        Catch ex As ApplicationException
            MessageBox.Show("Lanrimex2019" & Lanrimex.LanrimexSettings.Instance.subjectNameJP & "は２つ同時には起動できません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
            Return
        End Try

        ' Unlike the probes above, this mutex stays owned through the whole app.Run message loop.
        ' A second launch with the same subject code therefore waits 10 seconds and then stops.
        If mutexObject.WaitOne(10000, False) = True Then
            'アプリケーションを作成する
            Dim app As New Application()
            Try
                '起動時にデータベース再構築を行う場合に備えて起動引数を保存
                pb_sArgOption = String.Join(" ", Environment.GetCommandLineArgs)

                'OnStartup処理（スプラッシュスクリーンを出す）
                app.StartupUri = New Uri("StartUpWindow.xaml", UriKind.Relative)
                'アプリケーションを実行する
                app.InitializeComponent()
                app.Run()
            Catch ex As Exception
                ' Errors from startup or the message loop are reported here, and the mutex is
                ' still released below.
                MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
            mutexObject.ReleaseMutex()
        Else
            '10秒以内にMutexを取得できなければタイムアウト
            MessageBox.Show("Lanrimex2019" & Lanrimex.LanrimexSettings.Instance.subjectNameJP & "は２つ同時には起動できません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
            Return
        End If
        mutexObject.Close()
    End Sub

End Class
