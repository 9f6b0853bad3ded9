' Startup support for the main window. GetDBFilePath works out where the index database lives and,
' when a newer versioned copy sits beside it, swaps that copy in. Before the swap it asks
' GetDBFilePathSub about each earlier year, newest first, to find a prior installation in the
' registry. Both methods share the pb_sOld* and pb_sNewIndexFilePath fields, so GetDBFilePathSub
' must run before the migration branches read them. CopyMDB_UpdateLog moves rows from a versioned
' update-log database into the main one, and the remaining handlers fill placeholders and enable
' controls when the window loads, opens a menu or is activated.
Imports Lanrimex.Support.WPF
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Automation.Peers
Imports System.Windows.Automation.Provider
Imports System.Windows.Media.Animation
Imports System.Reflection.MethodBase
Imports LinqToXaml
Imports System.Windows.Threading
Imports System.IO
Imports System.Data.OleDb
Imports CommonModule.StockFunctions
Imports CommonModule
Partial Public Class MainWindow
    Inherits Window

    Private pv_nSTMouseDownCol As Integer = -1
    Private pv_nBeforePreviewRow As Integer = 0
    Private pv_bMultiRowAccessed As Boolean = False
    Private pv_nActiveGrid As Integer = 0
    Private pv_sDragDropSource As String = String.Empty
    Private pv_bClosingForm As Boolean = False

    Private pv_sJKOptionKEYWORD1 As String = ""
    Private pv_sJKOptionKEYWORD2 As String = ""
    Private pv_sJKOptionKEYWORD3 As String = ""
    Private pv_sJKOptionKEYWORD4 As String = ""
    Private pv_sBeforeEditNode As String = ""
    Private pv_tooltipItemHint As New ToolTip()

    ''' <summary>
    ''' Small, medium and large text sizes in WPF device-independent units.
    ''' </summary>
    Private pv_dTextSizeS As Double = 11.0#
    Private pv_dTextSizeM As Double = 13.0#
    Private pv_dTextSizeL As Double = 15.0#
    Private nDraggingColumnResult As Integer = -1
    Private nDraggingColumnWel As Integer = -1 '折り返しテストで項目名をドラッグした時の開始位置
    ''' <summary>
    ''' New String(4) makes five slots, indexes 0 to 4, one for each brush in COLOR_KEYWORD.
    ''' </summary>
    Private pv_sKeyword() As String = New String(4) {}
    Private pv_bHilightAgreementWord As Boolean = False
    ''' <summary>
    ''' Five highlight brushes; the index of a brush lines up with the keyword slot of the same
    ''' index in pv_sKeyword.
    ''' </summary>
    Private COLOR_KEYWORD() As Brush = {New SolidColorBrush(Color.FromRgb(255, 255, 102)), New SolidColorBrush(Color.FromRgb(160, 255, 255)), New SolidColorBrush(Color.FromRgb(153, 255, 153)), New SolidColorBrush(Color.FromRgb(255, 153, 153)), New SolidColorBrush(Color.FromRgb(255, 102, 255))}
    Private nSakuinBold As Integer = 0


    ''' <summary>
    ''' Does nothing when the user has turned the notice off. Otherwise it shows the alert modally,
    ''' and if the user chooses not to see it again, it turns the setting off and saves it to the
    ''' registry.
    ''' </summary>
    Private Sub ShowDialogDocOpened()
        If LanrimexUserSettings.Instance.showDialogDocOpened = False Then Return
        Dim alertDocOpenedWindow As New AlertDocOpenedWindow
        alertDocOpenedWindow.SetModeMakeTest(False)
        alertDocOpenedWindow.Owner = Me
        alertDocOpenedWindow.ShowDialog()
        If alertDocOpenedWindow.IsDontCare Then
            Try
                LanrimexUserSettings.Instance.showDialogDocOpened = False
                ' Boolean.ToString stores the text "False", not a number.
                SetRegValue("ShowDialogDocOpened", LanrimexUserSettings.Instance.showDialogDocOpened.ToString)
            Catch ex As Exception
                MessageBox.Show(GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Sets the current index path and the newer candidate path, then looks for an older year's
    ''' database. It chooses one of two migration branches, and on any failure it shows an error and
    ''' closes the window.
    ''' </summary>
    Private Sub GetDBFilePath()

        pb_sIndexFilePath = IO.Path.Combine(LanrimexCommonSettings.Instance.databaseDir, "IndexTbl_" & MY_SUBJECT_CODE & ".mdb")
        ' The ?? wildcard lets Dir match any _v2 file with two more characters, before the exact
        ' number is known.
        pb_sNewIndexFilePath = IO.Path.Combine(LanrimexCommonSettings.Instance.databaseDir, "IndexTbl_" & MY_SUBJECT_CODE & "_v2??.mdb")

        ' Dir returns an empty string when nothing matches the pattern.
        If "" <> Dir(pb_sNewIndexFilePath) Then '同時配布の場合
            ' Probes _v200 through _v299 in order and keeps the first file that exists;
            ' Format(205, "_v###") gives "_v205". If none exists, the path is left at _v299.
            For i As Integer = 200 To 299
                pb_sNewIndexFilePath = IO.Path.Combine(LanrimexCommonSettings.Instance.databaseDir, "IndexTbl_" & MY_SUBJECT_CODE & Format(i, "_v###") & ".mdb")
                Try
                    If File.Exists(pb_sNewIndexFilePath) = True Then Exit For
                Catch ex As Exception
                End Try
            Next
        Else '違うバージョンの場合
            ' Default name only; the File.Exists checks below will not find it, so the branches
            ' fall through to checking the current file.
            pb_sNewIndexFilePath = IO.Path.Combine(LanrimexCommonSettings.Instance.databaseDir, "IndexTbl_" & MY_SUBJECT_CODE & "_v200.mdb")
        End If

        pb_sOldIndexFileVersion = ""
        pb_sOldProgramName = "Lanrimex" & mdlVar.CURRENT_PROGRAM_YEAR

        ' Scans downward from the year before the current one, for example 2019, then 2018 and so
        ' on, and stops at the first year whose database was found. GetDBFilePathSub clears the
        ' pb_sOld* fields each time, so if no year matches they all end empty, including the
        ' program name set above.
        For nNendoItr As Integer = CInt(mdlVar.CURRENT_PROGRAM_YEAR - 1) To 2004 Step -1 '2019~2018~
            GetDBFilePathSub(nNendoItr)
            If pb_sOldIndexFilePath <> "" Then Exit For
        Next


        '■データベース移行処理

        Try


            'バージョンアップの場合
            If "" = pb_sOldIndexFilePath Then

                '新しいインデックスファイルが他のフォルダにある場合、新しいインデックスファイルとして利用
                If File.Exists(pb_sNewIndexFilePath) = True Then
                    ' Fills the Windows user level once, from group membership, when it has not
                    ' been stored yet.
                    If LanrimexSettings.Instance.userLevelWindows = "" Then LanrimexSettings.Instance.userLevelWindows = IIf(
                       IsAdministratorsMember = True, "admin", "normal")
                    ' A user who is not an administrator gets a warning on a hidden main window,
                    ' and End then stops the whole application before any file is touched.
                    If LanrimexSettings.Instance.userLevelWindows.ToLower <> "admin".ToLower Then
                        My.Application.MainWindow.Visibility = Visibility.Collapsed
                        MessageBox.Show("一度管理者としてXamを実行してください。" & vbCrLf & vbCrLf & "Xamのアイコンを右クリックし、「管理者として実行」を選択して、管理者のアカウントおよびパスワードを入力してXamを起動してください。", "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
                        End
                    End If
                    ' Reading Length on a file that does not exist throws, which lands in the
                    ' outer Catch and closes the window.
                    Dim fi As New FileInfo(pb_sIndexFilePath)
                    ' A file longer than one byte counts as holding data, so it becomes the old
                    ' database to carry over before it is replaced.
                    If 1 < fi.Length Then

                        pb_sOldIndexFilePath = pb_sIndexFilePath
                        Dim succeedDBWindow As New SucceedDBWindow(False)
                        succeedDBWindow.ShowDialog()
                    End If
                    Try
                        ' A failed delete is ignored; if the file is still there, Rename fails and
                        ' the outer Catch handles it.
                        Kill(pb_sIndexFilePath)
                    Catch ex As Exception
                    End Try
                    Rename(pb_sNewIndexFilePath, pb_sIndexFilePath)
                Else
                    '売り上げた時にもデータベースが見つからないので
                    If File.Exists(pb_sIndexFilePath) = False Then
                        ' Thrown only to reach the shared Catch below, which shows its own fixed
                        ' message.
                        Throw New Exception("データベースファイルが見つからないか、アクセスできません。：" & pb_sIndexFilePath)
                    End If
                End If

            Else


                '新しいインデックスファイルが他のフォルダにある場合、新しいインデックスファイルとして利用
                If File.Exists(pb_sNewIndexFilePath) = True Then
                    ' Same steps as the branch above, but here an earlier year's database was
                    ' found in the registry.
                    If LanrimexSettings.Instance.userLevelWindows = "" Then LanrimexSettings.Instance.userLevelWindows = IIf(
                       IsAdministratorsMember = True, "admin", "normal")
                    If LanrimexSettings.Instance.userLevelWindows.ToLower <> "admin".ToLower Then
                        My.Application.MainWindow.Visibility = Visibility.Collapsed
                        MessageBox.Show("一度管理者としてXamを実行してください。" & vbCrLf & vbCrLf & "Xamのアイコンを右クリックし、「管理者として実行」を選択して、管理者のアカウントおよびパスワードを入力してXamを起動してください。", "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
                        End
                    End If
                    Dim fi As New FileInfo(pb_sIndexFilePath)
                    If 1 < fi.Length Then
                        ' Overrides the older year's name from GetDBFilePathSub with the current
                        ' year, because the current file is the one being carried over.
                        pb_sOldProgramName = "Lanrimex" & mdlVar.CURRENT_PROGRAM_YEAR
                        pb_sOldIndexFilePath = pb_sIndexFilePath
                        Dim succeedDBWindow As New SucceedDBWindow(False)
                        succeedDBWindow.ShowDialog()
                    Else
                        '何年も更新していない場合
                        Dim succeedDBWindow As New SucceedDBWindow(True)
                        succeedDBWindow.ShowDialog()
                    End If
                    Try
                        Kill(pb_sIndexFilePath)
                    Catch ex As Exception
                    End Try
                    Rename(pb_sNewIndexFilePath, pb_sIndexFilePath)
                Else
                    '売り上げた時にもデータベースが見つからないので
                    If File.Exists(pb_sIndexFilePath) = False Then
                        Throw New Exception("データベースファイルが見つからないか、アクセスできません。：" & pb_sIndexFilePath)
                    End If
                End If

            End If

        Catch ex As Exception
            ' Any failure in locating or swapping the files ends here; Close shuts the main
            ' window.
            MessageBox.Show("データベースファイルが見つからないか、アクセスできません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
            Close()
        End Try

    End Sub

    ''' <summary>
    ''' Only an admin-level user reads the registry; for anyone else the three pb_sOld* fields stay
    ''' empty.
    ''' </summary>
    Private Sub GetDBFilePathSub(nNendo As Integer)

        'タイトル表示用に旧データベースファイルを調べる
        Try
            pb_sOldIndexFilePath = ""
            pb_sOldIndexFileVersion = ""
            If LanrimexUserSettings.Instance.userLevel.ToLower = "admin".ToLower Then
                Using objRegHKLM As Microsoft.Win32.RegistryKey =
                    Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32)
                    Using objRegData1 As Microsoft.Win32.RegistryKey =
                        objRegHKLM.OpenSubKey("SOFTWARE\LANRILOR\LANRIMEX" & nNendo.ToString("D4") & "\" & LanrimexSettings.Instance.subjectNameEN, Microsoft.Win32.RegistryKeyPermissionCheck.Default)
                        If objRegData1 IsNot Nothing Then
                            'レジストリがない場合のデフォルト値は「""」
                            pb_sOldIndexFilePath = IO.Path.Combine(objRegData1.GetValue("DatabaseDir", ""), "IndexTbl_" & MY_SUBJECT_CODE & ".mdb")
                            objRegData1.Close()
                        End If
                    End Using
                    ' A missing file, or a path left empty because the key was absent, throws so
                    ' that the Catch clears the path.
                    If File.Exists(pb_sOldIndexFilePath) = False Then
                        Throw New Exception("")
                    End If
                    Using objRegData1 As Microsoft.Win32.RegistryKey =
                        objRegHKLM.OpenSubKey("SOFTWARE\LANRILOR\LANRIMEX" & nNendo.ToString("D4") & "\" & LanrimexSettings.Instance.subjectNameEN & "\INFO", Microsoft.Win32.RegistryKeyPermissionCheck.Default)
                        If objRegData1 IsNot Nothing Then
                            'レジストリがない場合のデフォルト値は「""」
                            Dim sProductVersion As String = objRegData1.GetValue("ProductVersion", "")
                            Try
                                ' Keeps the first four characters of the product version as the
                                ' version tag.
                                pb_sOldIndexFileVersion = Strings.Left(sProductVersion, 4)
                            Catch ex As Exception
                                pb_sOldIndexFileVersion = ""
                            End Try
                            objRegData1.Close()
                        End If
                    End Using

                    pb_sOldProgramName = "Lanrimex" & nNendo
                    objRegHKLM.Close()
                End Using

            End If

        Catch ex As Exception
            pb_sOldIndexFilePath = ""
        End Try

        ' All or nothing: if any of the three values is empty, all three are cleared, so callers
        ' can test only the path.
        If pb_sOldProgramName = "" Or pb_sOldIndexFilePath = "" Or pb_sOldIndexFileVersion = "" Then
            pb_sOldProgramName = ""
            pb_sOldIndexFilePath = ""
            pb_sOldIndexFileVersion = ""
        End If

    End Sub

    ''' <summary>
    ''' Copies every WebUpdateLog row from the versioned update-log file into the unversioned one,
    ''' optionally with a progress window, and then deletes the versioned file.
    ''' </summary>
    Public Sub CopyMDB_UpdateLog(nVersion As Integer, Optional bViewProgress As Boolean = True)
        Dim cn As New OleDbConnection
        Dim cnIndex As New OleDbConnection
        Dim strIndexFilePath As String, strUpdateLogFilePath As String
        Dim ds As New DataSet
        Dim cmd As New OleDbCommand
        Dim sSql As String
        Dim bCnnectedIndex As Boolean = False
        Dim progressWindow As New ProgressWindow

        Try
            ' Only subject codes T and Z add their code to the name; for example, code T with
            ' version 205 gives UpdateLog_T_v205.mdb.
            strIndexFilePath = IO.Path.Combine(LanrimexCommonSettings.Instance.databaseDir, "UpdateLog" & IIf(MY_SUBJECT_CODE = "T", "_" & MY_SUBJECT_CODE, "") & IIf(MY_SUBJECT_CODE = "Z", "_" & MY_SUBJECT_CODE, "") & Format(nVersion, "_v###") & ".mdb")
            ' With no versioned file present there is nothing to import, so the method returns
            ' before any window is hidden.
            If "" = Dir(strIndexFilePath) Then Return
            If bViewProgress = True Then
                For Each item In My.Application.Windows
                    item.Visibility = Visibility.Collapsed
                Next
                progressWindow.Show()
                ' DoEvents lets WPF draw the progress window before the long copy starts.
                DoEvents()
            End If

            strUpdateLogFilePath = IO.Path.Combine(LanrimexCommonSettings.Instance.databaseDir, "UpdateLog" & IIf(MY_SUBJECT_CODE = "T", "_" & MY_SUBJECT_CODE, "") & IIf(MY_SUBJECT_CODE = "Z", "_" & MY_SUBJECT_CODE, "") & ".mdb")
            ' cn reads from the versioned source file; cnIndex, on the next line, writes to the
            ' unversioned target.
            cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;" & "Data Source=" & strIndexFilePath & ";Jet OLEDB:Database Password=" & mdlVar.CONST_DBPASSWORD & ";"
            cnIndex.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;" & "Data Source=" & strUpdateLogFilePath & ";Jet OLEDB:Database Password=" & mdlVar.CONST_DBPASSWORD & ";"
            sSql = "SELECT * FROM WebUpdateLog"
            Dim adp As New OleDbDataAdapter(sSql, cn)
            ' The adapter opens and closes cn by itself, so only cnIndex is opened by hand.
            adp.Fill(ds, "WebUpdateLog")
            ' The maximum is the row count minus one, matching one PerformStep for each row.
            If bViewProgress = True Then progressWindow.SetMaximum = ds.Tables("WebUpdateLog").Rows.Count - 1
            cnIndex.Open()
            bCnnectedIndex = True
            cmd.Connection = cnIndex
            With ds.Tables("WebUpdateLog")
                For lRow As Long = 0 To .Rows.Count - 1
                    If bViewProgress = True Then
                        progressWindow.PerformStep()
                        DoEvents()
                    End If
                    ' OleDb parameters are positional, so the order of the AddWithValue calls must
                    ' follow the target table's column order; the parameter names are not used for
                    ' matching.
                    sSql = "INSERT INTO " & "WebUpdateLog"
                    sSql &= " VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?)"
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("Nendo", .Rows(lRow).Item("Nendo"))
                    cmd.Parameters.AddWithValue("ID", .Rows(lRow).Item("ID"))
                    ' Both date columns are sent as formatted text rather than as DateTime values.
                    cmd.Parameters.AddWithValue("Date", Format(.Rows(lRow).Item("Date"), "yyyy/MM/dd"))
                    cmd.Parameters.AddWithValue("FileName", .Rows(lRow).Item("FileName"))
                    cmd.Parameters.AddWithValue("UpdDate", Format(.Rows(lRow).Item("UpdDate"), "yyyy/MM/dd HH:mm:ss"))
                    cmd.Parameters.AddWithValue("Text", Trim(.Rows(lRow).Item("Text")))
                    cmd.Parameters.AddWithValue("Priority", .Rows(lRow).Item("Priority"))
                    cmd.Parameters.AddWithValue("Ver", .Rows(lRow).Item("Ver"))
                    cmd.Parameters.AddWithValue("Release", .Rows(lRow).Item("Release"))
                    ' A row whose insert fails, for example on a duplicate key, is skipped, and
                    ' the loop goes on.
                    Try
                        cmd.CommandText = sSql
                        cmd.ExecuteNonQuery()

                    Catch ex As Exception
                    End Try
                Next
            End With
            If bViewProgress = True Then
                progressWindow.Complete()
                DoEvents()
            End If
            cnIndex.Close()

            'インデックスファイルを削除
            Try
                ' Deleting the source makes the next call return early at the Dir check.
                Kill(strIndexFilePath)
            Catch ex As Exception
            End Try

            bCnnectedIndex = False
            Return

        Catch ex As Exception

            ' cnIndex is closed only if Open succeeded.
            If bCnnectedIndex = True Then
                cnIndex.Close()
            End If

            If bViewProgress = True Then
                If progressWindow IsNot Nothing Then
                    progressWindow.Close()
                    progressWindow = Nothing

                End If
            End If

            MessageBox.Show(GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            ' Finally also runs after the normal Return, so the progress window is closed on both
            ' paths.
            If progressWindow IsNot Nothing Then
                progressWindow.Close()
                progressWindow = Nothing
            End If
        End Try
    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Fills the title placeholders defined in XAML with the program year and the subject's
        ' Japanese name.
        Title = Title.Replace("$$XAMYEAR$$", CURRENT_PROGRAM_YEAR)
        Title = Title.Replace("$$SUBJECT$$", MY_SUBJECT_JPN)

    End Sub

    Private Sub MenuItem_SubmenuOpened(sender As Object, e As RoutedEventArgs)
        ' Runs each time a submenu opens; only MenuItem children are changed, and Header is used
        ' late-bound as a string.
        For Each item In (CType(sender, Controls.MenuItem)).Items
            If TypeOf item Is Controls.MenuItem Then
                item.Header = item.Header.Replace("$$XAMYEAR$$", CURRENT_PROGRAM_YEAR)
            End If
        Next

    End Sub

    Public Sub New()
        InitializeComponent()
        ' Calling Show inside the constructor displays the window as soon as it is built.
        Show()
    End Sub

    Private Sub MainWindow_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Try
            ' Walks every CheckBox under the basic-mode content, on each activation.
            For Each chk As CheckBox In CType(modeKihon.Content, DependencyObject).DescendantsAndSelf().OfType(Of CheckBox)()
                ' A name such as chkJKNendo2019 gives 2019 − 2000 = 19, so support(19) decides
                ' whether it is enabled. A name shorter than ten characters makes Substring throw,
                ' which ends the loop and shows the error box.
                If chk.Name.Substring(0, 10).Equals("chkJKNendo") Then
                    chk.IsEnabled = LanrimexUserSettings.Instance.support(CInt(chk.Name.Substring(10) - 2000))
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
End Class
