' Menu handlers for the main window's Tools and Help menus: resetting the result-grid column
' order, history and result CSV import/export, option settings, and launching helper programs or
' documents that sit next to the running executable. Most Click handlers forward to a matching
' PerformClick method, so the same action can run without a sender or event arguments. Actions
' that hand work to an external program start it first and close this window only if the start
' succeeds; a failed start leaves the window open and shows a message. Each handler catches its
' own exceptions and shows the method name, the VB error number and its description.
Option Explicit On
Option Strict On

Imports System.Data.SqlClient
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls

Imports C1.WPF
Imports C1.WPF.FlexGrid

Imports Microsoft.Win32

Partial Public Class MainWindow
    Inherits System.Windows.Window

    '-------------------------------------------------------------------------------
    '　機能：検索結果の表示項目を既定に戻す
    '　引数：なし
    '　戻値：なし
    '-------------------------------------------------------------------------------
    Private Sub MenuEResetColumnsResult_Click(sender As Object, e As RoutedEventArgs) Handles MenuEResetColumnsResult.Click

        ' Every failure below, including a missing column or a non-DataView ItemsSource, ends in
        ' the Catch and leaves the grid and the stored setting unchanged.
        Try

            Dim sMes As String

            sMes = "検索結果項目の並び順を規定値に戻しますか？"

            ' Nothing changes unless the user confirms with OK; Cancel or closing the box skips
            ' the whole reset.
            If MessageBoxResult.OK = MessageBox.Show(sMes, "確認", MessageBoxButton.OKCancel, MessageBoxImage.Question) Then
                ' Each character is the key of one result column, and its position in the string
                ' is that column's display position. The default is the 22 keys in ascending
                ' order, "0" to "9" and then "A" to "L".
                Const cDefaultOrder As String = "0123456789ABCDEFGHIJKL"

                ' Maps each single-character key to the grid column header it stands for. Add
                ' throws on a duplicate key, so each character in the order string must be
                ' distinct.
                Dim dicColumnName As New Dictionary(Of String, String)
                dicColumnName.Add(cDefaultOrder.Substring(0, 1), "新着")
                dicColumnName.Add(cDefaultOrder.Substring(1, 1), "編集")
                dicColumnName.Add(cDefaultOrder.Substring(2, 1), "解答")
                dicColumnName.Add(cDefaultOrder.Substring(3, 1), "年度")
                dicColumnName.Add(cDefaultOrder.Substring(4, 1), "校種")
                dicColumnName.Add(cDefaultOrder.Substring(5, 1), "県名")
                dicColumnName.Add(cDefaultOrder.Substring(6, 1), "大学")
                dicColumnName.Add(cDefaultOrder.Substring(7, 1), "学部学科")
                dicColumnName.Add(cDefaultOrder.Substring(8, 1), "日程")
                dicColumnName.Add(cDefaultOrder.Substring(9, 1), "大問")
                dicColumnName.Add(cDefaultOrder.Substring(10, 1), "分類１")
                dicColumnName.Add(cDefaultOrder.Substring(11, 1), "分類２")
                dicColumnName.Add(cDefaultOrder.Substring(12, 1), "分類３")
                dicColumnName.Add(cDefaultOrder.Substring(13, 1), "分類４")
                dicColumnName.Add(cDefaultOrder.Substring(14, 1), "分類５")
                dicColumnName.Add(cDefaultOrder.Substring(15, 1), "分類６")
                dicColumnName.Add(cDefaultOrder.Substring(16, 1), "分類７")
                dicColumnName.Add(cDefaultOrder.Substring(17, 1), "分類８")
                dicColumnName.Add(cDefaultOrder.Substring(18, 1), "難易度")
                dicColumnName.Add(cDefaultOrder.Substring(19, 1), "解答方式")
                dicColumnName.Add(cDefaultOrder.Substring(20, 1), "メモ")
                ' Key "L", the 22nd and last character, is the question-code column; a longer
                ' order string would need another entry here.
                dicColumnName.Add(cDefaultOrder.Substring(21, 1), "問題コード")

                '現在の表示項目名配列。
                Dim aryCurrentColumnsName As String() = { _
                        "チェック", _
                        dicColumnName(cDefaultOrder.Substring(0, 1)), _
                        dicColumnName(cDefaultOrder.Substring(1, 1)), _
                        dicColumnName(cDefaultOrder.Substring(2, 1)), _
                        dicColumnName(cDefaultOrder.Substring(3, 1)), _
                        dicColumnName(cDefaultOrder.Substring(4, 1)), _
                        dicColumnName(cDefaultOrder.Substring(5, 1)), _
                        dicColumnName(cDefaultOrder.Substring(6, 1)), _
                        dicColumnName(cDefaultOrder.Substring(7, 1)), _
                        dicColumnName(cDefaultOrder.Substring(8, 1)), _
                        dicColumnName(cDefaultOrder.Substring(9, 1)), _
                        dicColumnName(cDefaultOrder.Substring(10, 1)), _
                        dicColumnName(cDefaultOrder.Substring(11, 1)), _
                        dicColumnName(cDefaultOrder.Substring(12, 1)), _
                        dicColumnName(cDefaultOrder.Substring(13, 1)), _
                        dicColumnName(cDefaultOrder.Substring(14, 1)), _
                        dicColumnName(cDefaultOrder.Substring(15, 1)), _
                        dicColumnName(cDefaultOrder.Substring(16, 1)), _
                        dicColumnName(cDefaultOrder.Substring(17, 1)), _
                        dicColumnName(cDefaultOrder.Substring(18, 1)), _
                        dicColumnName(cDefaultOrder.Substring(19, 1)), _
                        dicColumnName(cDefaultOrder.Substring(20, 1)), _
                        dicColumnName(cDefaultOrder.Substring(21, 1)), _
                        "非_CommonNo", "非_NyushiInfo", "非_FileID", "非_検索条件" _
                        }

                'ビュー（と言う名の全く機能しない、データバインドされたFLEXGRID）を削除し、データ列を１から作り直して、それをデータソースに設定。
                Dim newDT As DataTable = CType(fgResult.ItemsSource, DataView).Table.Copy()
                ' The target order has 26 names: the check column first, then the 22 named columns
                ' in default order, then four columns prefixed with 非_. The bound table is copied
                ' so the grid gets a new source. Each SetOrdinal(i) moves the named column to
                ' position i, so after the loop positions 0 to 25 follow the array and any other
                ' columns come after them. A name not in the table makes Columns(name) return
                ' Nothing, and the call then throws.
                For i As Integer = aryCurrentColumnsName.GetLowerBound(0) To aryCurrentColumnsName.GetUpperBound(0)
                    newDT.Columns(aryCurrentColumnsName(i)).SetOrdinal(i)
                Next
                ' Assigning a new view makes the grid rebind to the reordered copy. The grid is
                ' then reinitialised with the default order string so its column layout matches
                ' the new column order.
                fgResult.ItemsSource = newDT.AsDataView

                'データバインドに付帯する副作用をぐるぐる巻きにする。
                InitializeResultGrid(cDefaultOrder)

                dicColumnName = Nothing

                ' The order is stored only after the grid has been rebuilt, so a failure above
                ' leaves the saved setting as it was.
                LanrimexUserSettings.Instance.columnsOrderResult = cDefaultOrder

                Call mdlCommon.RecordColumnsOrderResult()

                ' The reset item is enabled only while the stored order differs from the default,
                ' so it is normally disabled right after a reset.
                MenuEResetColumnsResult.IsEnabled = (LanrimexUserSettings.Instance.columnsOrderResult <> cDefaultOrder)

            End If

        Catch ex As Exception
            ' Err is filled in by VB when the exception is caught, so the message shows this
            ' method's name, the error number and the error description.
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & CStr(Err.Number) & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    Private Sub MenuTMakeTest_Click(sender As Object, e As RoutedEventArgs) Handles MenuTMakeTest.Click
        ' The real work lives in the PerformClick method, so it can be run without a sender or
        ' event arguments.
        Call MenuTMakeTest_PerformClick()
    End Sub
    Private Sub MenuTMakeTest_PerformClick()

        Call OpenMakeTest()

    End Sub

    Private Sub MenuTAddTest_Click(sender As Object, e As RoutedEventArgs) Handles MenuTAddTest.Click
        MenuTAddTest_PerformClick()
    End Sub
    Private Sub MenuTAddTest_PerformClick()

        Call CopyToWel()

    End Sub

    Private Sub MenuTInstData_Click(sender As Object, e As RoutedEventArgs) Handles MenuTInstData.Click
        MenuTInstData_PerformClick()
    End Sub
    Private Sub MenuTInstData_PerformClick()

        Try

            ' An OK/Cancel box returns only OK or Cancel, and closing it counts as Cancel, so the
            ' Cancel branch does nothing.
            Select Case MessageBox.Show("問題のインストールを行うためには一度プログラムを終了します。", "メッセージ", MessageBoxButton.OKCancel, MessageBoxImage.Information)
                Case Is = MessageBoxResult.OK
                    Try

                        ' Starts the copy tool in the same folder as the running assembly and
                        ' passes "/RESTART:" followed by this executable's full path as its
                        ' argument.
                        System.Diagnostics.Process.Start(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), "LanrimexCopyTool2.exe"), "/RESTART:" & System.Reflection.Assembly.GetExecutingAssembly().Location)

                        ' Close runs only when Process.Start did not throw. A missing tool is
                        ' reported by the inner Catch, and the window stays open.
                        Call Close()

                    Catch ex As Exception
                        MessageBox.Show("コピーツールが見つかりません", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                    End Try
                Case Is = MessageBoxResult.Cancel

            End Select


        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & CStr(Err.Number) & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    '-------------------------------------------------------------------------------
    '　機能：閲覧ソフトへの登録ファイルを取り込む処理
    '　引数：なし
    '　戻値：なし
    '-------------------------------------------------------------------------------
    Private Sub MenuTHistoryInp_Click(sender As Object, e As RoutedEventArgs) Handles MenuTHistoryInp.Click
        Call MenuTHistoryInp_PerformClick()
    End Sub
    Private Sub MenuTHistoryInp_PerformClick()

        Dim strErr As String
        Dim cdlg As OpenFileDialog

        Try

            strErr = ""

            ' The dialog comes from Microsoft.Win32, so ShowDialog returns a nullable Boolean
            ' instead of a DialogResult.
            cdlg = New OpenFileDialog With {
            .Title = Me.MenuTHistoryInp.Header.ToString(), ' ダイアログタイトル
            .CheckFileExists = True, ' ファイルが存在しないときにエラーメッセージを表示
            .RestoreDirectory = True, ' ダイアログを閉じる前に元のカレントディレクトリに戻す
            .ReadOnlyChecked = True, ' ダイアログに読み取り専用ファイルを表示
            .ShowReadOnly = True, ' 読み取り専用ファイルを開くかを選択するチェックボックスを表示
            .Filter = "CSVファイル(*.CSV)|*.CSV", ' フィルタリング条件
            .FilterIndex = 1 ' デフォルトで選択状態とするフィルタ条件
        }

            ' ダイアログボックスの表示
            Dim rValue As Boolean? = cdlg.ShowDialog()
            ' The nullable comparison is True only when the user pressed Open; cancelling yields
            ' False and skips the import.
            If rValue = True Then

                ' 選択したファイルのチェック
                If (Path.GetExtension(cdlg.FileName).ToLower() = ".csv") Then
                    ' InportHistory reports failure as message text, and an empty string means
                    ' success.
                    strErr = InportHistory(cdlg.FileName)
                    If strErr <> "" Then
                        MessageBox.Show(strErr, "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                        ' The history view is refreshed even after a failed import, so whatever
                        ' the import changed is shown.
                        Call ViewHistory()
                        Exit Sub
                    End If
                Else
                    MessageBox.Show("CSVファイルを指定してください", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                    ' A non-CSV choice leaves without refreshing the history view.
                    Exit Sub
                End If
            End If

            cdlg = Nothing

            ' Reached after a successful import and also when the dialog was cancelled, so the
            ' history view is refreshed in both cases.
            Call ViewHistory()

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & CStr(Err.Number) & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    '-------------------------------------------------------------------------------
    '　機能：閲覧ソフトへの登録ファイルを書き出す処理
    '　引数：なし
    '　戻値：なし
    '-------------------------------------------------------------------------------
    Private Sub MenuTHistoryExp_Click(sender As Object, e As RoutedEventArgs) Handles MenuTHistoryExp.Click
        Call MenuTHistoryExp_PerformClick()
    End Sub
    Private Sub MenuTHistoryExp_PerformClick()

        Dim strErr As String

        Try

            strErr = ""

            ' OverwritePrompt makes the dialog ask before an existing file is replaced. Unlike the
            ' import, an export does not refresh the history view.
            Dim cdlg As SaveFileDialog = New SaveFileDialog With {
            .Title = Me.MenuTHistoryExp.Header.ToString(), 'ダイアログタイトル
            .RestoreDirectory = True,
            .OverwritePrompt = True, ' 同じ名前を指定したときの警告
            .Filter = "CSVファイル(*.csv)|*.csv", ' フィルタリング条件
            .FilterIndex = 1 ' デフォルトで選択する方
        }

            ' ダイアログボックスの表示
            Dim rValue As Boolean? = cdlg.ShowDialog()
            If rValue = True Then
                ' 選択したファイルのチェック
                If (Path.GetExtension(cdlg.FileName).ToLower() = ".csv") Then
                    ' ExportHistory uses the same convention: an empty string means success, any
                    ' other text is shown as the error.
                    strErr = ExportHistory(cdlg.FileName)
                    If strErr <> "" Then
                        MessageBox.Show(strErr, "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                        Exit Sub
                    End If
                Else
                    MessageBox.Show("拡張子はCSVにしてください", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                    Exit Sub
                End If
            End If

            cdlg = Nothing

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & CStr(Err.Number) & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    '-------------------------------------------------------------------------------
    '　機能：検索結果を書き出す処理
    '　引数：なし
    '　戻値：なし
    '-------------------------------------------------------------------------------
    Private Sub MenuTResultExp_Click(sender As Object, e As RoutedEventArgs) Handles MenuTResultExp.Click
        Call MenuTResultExp_PerformClick()
    End Sub
    Private Sub MenuTResultExp_PerformClick()

        Dim strErr As String

        Try

            strErr = ""

            ' The limit is checked before any dialog opens. A grid with exactly 1000 rows is still
            ' exported, and 1001 rows are refused.
            If 1000 < fgResult.Rows.Count Then
                MessageBox.Show("エクスポート処理する行が多すぎます。" & vbCrLf &
                                "1000件以内に絞りこんでください。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            End If

            Dim cdlg As SaveFileDialog = New SaveFileDialog With {
            .Title = Me.MenuTResultExp.Header.ToString(), 'ダイアログタイトル
            .RestoreDirectory = True,
            .OverwritePrompt = True, ' 同じ名前を指定したときの警告
            .Filter = "CSVファイル(*.csv)|*.csv", ' フィルタリング条件
            .FilterIndex = 1 ' デフォルトで選択する方
        }

            ' ダイアログボックスの表示
            Dim rValue As Boolean? = cdlg.ShowDialog()
            If rValue = True Then
                ' 選択したファイルのチェック
                If (Path.GetExtension(cdlg.FileName).ToLower() = ".csv") Then
                    ' ExportResult writes the grid's result rows to the chosen path and returns an
                    ' empty string on success.
                    strErr = ExportResult(cdlg.FileName)
                    If strErr <> "" Then
                        MessageBox.Show(strErr, "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                        Exit Sub
                    End If
                Else
                    MessageBox.Show("拡張子はCSVにしてください", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                    Exit Sub
                End If
            End If

            cdlg = Nothing

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & CStr(Err.Number) & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    Private Sub MenuTWebUpdate_Click(sender As Object, e As RoutedEventArgs) Handles MenuTWebUpdate.Click
        Call MenuTWebUpdate_PerformClick()
    End Sub
    Private Sub MenuTWebUpdate_PerformClick()

        Try

            ' Unregistered users first have their registration info written, and then see one of
            ' two alert windows, chosen by pb_nWebUpdateInfo.
            If mdlCommon.IsUserRegistDone() = False Then
                Call mdlCommon.WriteRegistInfo("")
                ' In this branch, if the alert does not ask for registration, execution falls
                ' through to the update checks below. Otherwise it stops here, after the
                ' registration prompt.
                If 0 < pb_nWebUpdateInfo Then
                    Dim w As New AlertWebUpdateWindow() With {.Owner = Me}
                    Call w.ShowDialog()
                    If w.IsRegistInfo() Then
                        Dim wdlg As New ToDoRegistWindow
                        Call wdlg.ShowDialog()
                        If wdlg.IsRegistNow() Then
                            Call MenuHUserKey_PerformClick()
                        End If
                        Exit Sub
                    End If
                Else
                    ' The second alert is opened in manual mode, and every path through this
                    ' branch exits, so unregistered users with no update info never reach the
                    ' update.
                    Dim w As New AlertWebUpdate2Window() With {.Owner = Me}
                    Call w.SetManualOpen(True)
                    Call w.ShowDialog()
                    If w.IsRegistInfo() Then
                        Dim wdlg As New ToDoRegistWindow
                        Call wdlg.ShowDialog()
                        If wdlg.IsRegistNow() Then
                            Call MenuHUserKey_PerformClick()
                        End If
                        Exit Sub
                    End If
                    If w.IsRegistNow() Then
                        Call MenuHUserKey_PerformClick()
                    End If
                    Exit Sub
                End If
            End If

            ' The update is refused unless the question data has been copied to the hard disk, as
            ' the message says.
            If IsUpdateEnabled() = False Then
                MessageBox.Show("問題データがハードディスクにコピーされていませんので、アップデートできません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            End If

            Select Case MessageBox.Show("Webアップデートを行うため、Lanrimex2019を終了します。", "メッセージ", MessageBoxButton.OKCancel, MessageBoxImage.Information)
                Case Is = MessageBoxResult.OK
                    Try

                        ' The "?" in the updater's file name is replaced by the subject code. The
                        ' stored update file setting is passed in square brackets as the only
                        ' argument.
                        System.Diagnostics.Process.Start(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), "WebUpdate?.exe".Replace("?", mdlSubject_E.MY_SUBJECT_CODE)), "[" & LanrimexUserSettings.Instance.updateFile & "]")

                        ' As in the other launchers, the window closes only after the updater has
                        ' been started.
                        Call Close()

                    Catch ex As Exception
                        MessageBox.Show("Webアップデートプログラムが見つかりません", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                    End Try
                Case Is = MessageBoxResult.Cancel

            End Select

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & CStr(Err.Number) & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    Private Sub MenuTRebuildDB_Click(sender As Object, e As RoutedEventArgs) Handles MenuTRebuildDB.Click
        Call MenuTRebuildDB_PerformClick()
    End Sub
    ''' <summary>
    ''' Returns True once the user chose OK. The flag is set before the launch, so it stays True
    ''' even when the rebuild program cannot be started. The Click handler ignores the value.
    ''' </summary>
    Private Function MenuTRebuildDB_PerformClick() As Boolean

        Dim bRCode As Boolean

        Try

            bRCode = False

            ' Unlike the web update, an unregistered user is not stopped here; the registration
            ' info is only written.
            If mdlCommon.IsUserRegistDone() = False Then
                Call mdlCommon.WriteRegistInfo("")
            End If
            Select Case MessageBox.Show("データベース再構築を行うため、Lanrimex2019を終了します。", "メッセージ", MessageBoxButton.OKCancel, MessageBoxImage.Information)
                Case Is = MessageBoxResult.OK
                    Try

                        bRCode = True
                        ' The rebuild program gets one argument, a fixed prefix followed by the
                        ' subject code.
                        System.Diagnostics.Process.Start(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), "RebuildDB2.exe"), "<REBUILD_DB_KEY>" & mdlSubject_E.MY_SUBJECT_CODE)

                        Call Close()

                    Catch ex As Exception
                        MessageBox.Show("データベース再構築プログラムが見つかりません", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                    End Try
                Case Is = MessageBoxResult.Cancel

            End Select

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & CStr(Err.Number) & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Return bRCode
    End Function

    Private Sub MenuTChmod_Click(sender As Object, e As RoutedEventArgs) Handles MenuTChmod.Click

        Try

            Try

                ' Starts the access-rights helper with no arguments, and the window stays open.
                System.Diagnostics.Process.Start(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), "caclssdr.exe"))

            Catch ex As Exception
                MessageBox.Show("アクセス権の変更プログラムが見つかりません", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try


        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & CStr(Err.Number) & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    '-------------------------------------------------------------------------------
    '　機能：オプションの設定
    '　引数：なし
    '　戻値：なし
    '-------------------------------------------------------------------------------
    Private Sub MenuTOption_Click(sender As Object, e As RoutedEventArgs) Handles MenuTOption.Click
        Call MenuTOption_PerformClick()
    End Sub
    Private Sub MenuTOption_PerformClick()

        Try

            ' Owner keeps the options dialog above this window. ShowDialog blocks until it closes,
            ' so the flags read below reflect what it changed.
            Dim w As New OptionWindow With {.Owner = Me}
            Call w.ShowDialog()

            ' Brings the main window back to the front after the modal dialog closes.
            Activate()
            ' The year-range flag is checked first. Because of ElseIf, a data-folder change
            ' prompts only when the year-range flag is not set.
            If pb_bChangeConfigFlag Then
                ' The default button is No, so pressing Enter does not restart the program.
                If MessageBoxResult.Yes = MessageBox.Show("検索対象年度を反映するにはプログラムを一旦終了する必要があります。" & vbCrLf & "今すぐ終了してプログラムを再起動しますか？", "確認", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No) Then
                    Dim saParameter As String()
                    saParameter = Environment.GetCommandLineArgs()
                    Dim sAppParameter As String = "REBOOT"
                    ' Index 0 of the command-line args is the executable path, so an upper bound
                    ' above 0 means there are real arguments to carry over.
                    If 0 < saParameter.GetUpperBound(0) Then
                        For I As Integer = LBound(saParameter) + 1 To UBound(saParameter)
                            ' Existing REBOOT arguments are dropped, so repeated restarts do not
                            ' pile them up. For example, {exe, "/A", "REBOOT"} gives "REBOOT /A".
                            If "REBOOT" <> Trim(saParameter(I)) Then
                                sAppParameter &= " " & Trim(saParameter(I))
                            End If
                        Next
                    End If
                    ' Starts a new instance of this executable with the rebuilt argument line,
                    ' then closes the current one.
                    Process.Start(System.Reflection.Assembly.GetExecutingAssembly().Location, sAppParameter)


                    Call Close()
                    Exit Sub
                End If
            ElseIf pb_bChangeConfigFlag2 Then
                ' Same restart sequence as above, triggered by a data-folder change instead of a
                ' year-range change.
                If MessageBoxResult.Yes = MessageBox.Show("データフォルダの設定を反映するにはプログラムを一旦終了する必要があります。" & vbCrLf & "今すぐ終了してプログラムを再起動しますか？", "確認", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No) Then
                    Dim saParameter As String()
                    saParameter = Environment.GetCommandLineArgs()
                    Dim sAppParameter As String = "REBOOT"
                    If 0 < saParameter.GetUpperBound(0) Then
                        For I As Integer = LBound(saParameter) + 1 To UBound(saParameter)
                            If "REBOOT" <> Trim(saParameter(I)) Then
                                sAppParameter &= " " & Trim(saParameter(I))
                            End If
                        Next
                    End If
                    Process.Start(System.Reflection.Assembly.GetExecutingAssembly().Location, sAppParameter)


                    Call Close()
                    Exit Sub
                End If
            End If


        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & CStr(Err.Number) & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub


    Private Sub MenuHAtFirst_Click(sender As Object, e As RoutedEventArgs) Handles MenuHAtFirst.Click

        Try

            Try

                ' Process.Start on a document path opens it with the associated program; a missing
                ' file throws and is reported below.
                System.Diagnostics.Process.Start(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), "HtmlFiles", "first.html"))

            Catch ex As Exception
                MessageBox.Show("はじめにファイル(first.html)が見つかりません", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & CStr(Err.Number) & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    Private Sub MenuHTutorial_Click(sender As Object, e As RoutedEventArgs) Handles MenuHTutorial.Click

        Try

            Try

                ' The tutorial index page is in a subfolder of the HTML folder next to the
                ' executable.
                System.Diagnostics.Process.Start(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), "HtmlFiles", "tutorial", "index.html"))

            Catch ex As Exception
                MessageBox.Show("操作方法が見つかりません", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & CStr(Err.Number) & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    Private Sub MenuHPDFManual_Click(sender As Object, e As RoutedEventArgs) Handles MenuHPDFManual.Click

        Try

            Try
                ' Starts empty. If NENDO_NOW is below 2004, the loop never runs, Start is given an
                ' empty string and throws, and the not-found message is shown.
                Dim sAns As String
                sAns = ""
                ' Candidates are tried from newest to oldest: 2019 gives ManualLanrimex19.pdf and 2004
                ' gives ManualLanrimex04.pdf. The first file that exists wins.
                For I As Integer = CInt(NENDO_NOW) To 2004 Step -1
                    sAns = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), "ManualLanrimex?.pdf".Replace("?", (I - 2000).ToString("D2")))
                    ' Dir returns the file name when the path matches an existing file, and an
                    ' empty string when it does not.
                    If "" <> Dir(sAns) Then
                        Exit For
                    End If
                Next
                ' If no candidate exists, sAns is still ManualLanrimex04.pdf, Start throws, and the
                ' "not found" message is shown.
                System.Diagnostics.Process.Start(sAns)
            Catch ex As Exception
                MessageBox.Show("マニュアル(PDF)が見つかりません", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & CStr(Err.Number) & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

End Class
